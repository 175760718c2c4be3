' Declares the main window's controls and its private state as a designer-generated partial form
' class, and releases its component container when the form is disposed. The controls are menus, a
' toolbar, a sidebar, split containers, gradient labels, filter combo boxes, a preview list and
' two timers. Because the control fields are declared WithEvents, handlers that use Handles
' clauses in other parts of this class bind to whatever instance each field holds. The other
' fields hold flags, counters, IDs and strings with their language defaults until something
' assigns them, plus fixed column positions.
Imports System.Threading
Imports System.ComponentModel
Imports C64Archiv.LabelGradient
Imports C64Archiv.CheckComboBox

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Friend Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Holds non-visual components that are registered with it; Dispose releases them only when
    ''' disposing is True and the container exists, because a form with no such components can leave
    ''' it as Nothing.
    ''' </summary>
    Private components As System.ComponentModel.IContainer

#Region "Declaration"
    ''' <summary>
    ''' Assigning a new control to any WithEvents field detaches Handles-bound handlers from the old
    ''' instance and attaches them to the new one, so swapping a control at runtime keeps its
    ''' handlers wired.
    ''' </summary>
    Friend WithEvents mnuHead As System.Windows.Forms.MenuStrip
    Friend WithEvents mnuFile As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuNewDB As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuOpenDB As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuEdit As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tlbMain As System.Windows.Forms.ToolStrip
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tbStart As System.Windows.Forms.ToolStripButton
    Friend WithEvents tbDetails As System.Windows.Forms.ToolStripButton
    Friend WithEvents tbOptions As System.Windows.Forms.ToolStripButton
    Friend WithEvents mnuExit As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents splitSidebar As SplitContainer
    Friend WithEvents splitFilesPreview As SplitContainer
    Friend WithEvents splitMainLists As SplitContainer
    Friend WithEvents SideBar As SideBar
    Friend WithEvents grView As SideGroup
    Friend WithEvents sbMainList As SideButton
    Friend WithEvents sbC64FileList As SideButton
    Friend WithEvents grFilter As SideGroup
    Friend WithEvents grDatabase As SideGroup
    Friend WithEvents sbPreview As SideButton
    Friend WithEvents sbChronic As SideButton
    Friend WithEvents sbNoFilter As SideButton
    Friend WithEvents lblMainList As C64Archiv.LabelGradient.LabelGradient
    Friend WithEvents sbAddFilter As SideButton
    Friend WithEvents mnuView As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuMainList As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuC64FileList As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuPreview As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuChronic As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuCategory As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuNewFiles As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents lblSearch As C64Archiv.LabelGradient.LabelGradient
    Friend WithEvents cmdStopSearch As System.Windows.Forms.Button
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents lblFilter As C64Archiv.LabelGradient.LabelGradient
    Friend WithEvents lblFileTypes As C64Archiv.LabelGradient.LabelGradient
    Friend WithEvents lblC64 As C64Archiv.LabelGradient.LabelGradient
    Friend WithEvents lblMainFile As C64Archiv.LabelGradient.LabelGradient
    Friend WithEvents lblPath As C64Archiv.LabelGradient.LabelGradient
    Friend WithEvents cboFileTypes As C64Archiv.CheckComboBox.CheckedComboBox
    Friend WithEvents cboFilter As C64Archiv.ImageComboBox
    Friend WithEvents cboPath As System.Windows.Forms.ComboBox
    Friend WithEvents cboMainFile As System.Windows.Forms.ComboBox
    Friend WithEvents cboC64 As System.Windows.Forms.ComboBox
    ''' <summary>
    ''' A Windows Forms Timer raises Tick on the UI thread, so its handlers can read and change
    ''' controls directly without Invoke.
    ''' </summary>
    Friend WithEvents SearchTimer As System.Windows.Forms.Timer
    Friend WithEvents sbNewFiles As SideButton
    Friend WithEvents sbCategory As SideButton
    Friend WithEvents mnuEmulatoren As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents splitPreview As System.Windows.Forms.SplitContainer
    Friend WithEvents lblPreview As C64Archiv.LabelGradient.LabelGradient
    Friend WithEvents lblEmulatoren As C64Archiv.LabelGradient.LabelGradient
    Friend WithEvents lvPreview As System.Windows.Forms.ListView
    Friend WithEvents cboImage As ComboBox
    Friend WithEvents lblImage As C64Archiv.LabelGradient.LabelGradient
    Friend WithEvents mnuClipboard As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator12 As ToolStripSeparator
    Friend WithEvents ToolStripSeparator14 As ToolStripSeparator
    Friend WithEvents ToolStripSeparator13 As ToolStripSeparator
    Friend WithEvents btnC64 As Button
    Friend WithEvents btnImage As Button
    Friend WithEvents btnPath As Button
    Friend WithEvents btnMainFile As Button
    Friend WithEvents mnuSearchPRG As ToolStripMenuItem
    Friend WithEvents mnuCompare As ToolStripMenuItem
    Friend WithEvents mnuImportLanguage As ToolStripMenuItem
    Friend WithEvents chkNewFiles As CheckBox
    Friend WithEvents tbStopSid As ToolStripButton
    Friend WithEvents tbPrevious As ToolStripButton
    Friend WithEvents tbPlay As ToolStripButton
    Friend WithEvents tbNext As ToolStripButton
    Friend WithEvents tbSong As ToolStripLabel
    Friend WithEvents ToolStripSeparator15 As ToolStripSeparator
    ''' <summary>
    ''' Like SearchTimer, this timer ticks on the UI thread and only while it is enabled.
    ''' </summary>
    Friend WithEvents TimerSidLabel As System.Windows.Forms.Timer

    ''' <summary>
    ''' These Boolean flags start as False and the Integer fields start at 0, so code that tests
    ''' them before assignment sees those defaults.
    ''' </summary>
    Private mfLoad As Boolean
    Private mfStart As Boolean
    Private mfNoRequery As Boolean
    Private mfPlayerWindowModeChanged As Boolean
    Private miChronikCount As Integer
    Private miLastFilterID As Integer
    Private miStartNewMainFileID As Integer
    Private miStartNewC64FileID As Integer
    ''' <summary>
    ''' String fields start as Nothing rather than an empty string; VB's = operator treats the two
    ''' as equal, but String methods called on Nothing throw.
    ''' </summary>
    Private mtLastSearch As String
    Private mtDBPathToDelete As String

    Private SelectedItem As ItemStructure
    Private StartToolTip As ToolTipForm
    ''' <summary>
    ''' Positions in the preview list; values 0, 2 and 4 leave positions 1 and 3 unnamed, so
    ''' inserting or reordering columns means updating each constant that follows.
    ''' </summary>
    Private Const PreviewList_ID As Integer = 0
    Private Const PreviewList_File As Integer = 2
    Private Const PreviewList_OrgFilename As Integer = 4
    ''' <summary>
    ''' Adjacent positions 1 and 2 with position 0 unnamed; moving a column shifts both.
    ''' </summary>
    Private Const ListColIndex_Emul As Integer = 1
    Private Const ListColIndex_Profil As Integer = 2

#End Region

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Try/Finally makes the base Dispose run even when disposing the components throws.
        Try
            ' When disposing is False the call comes from the finalizer, where other managed
            ' objects may already be finalized, so they are touched only on an explicit Dispose.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            ' Form.Dispose releases the window handle and disposes the child controls, so it must
            ' always run last.
            MyBase.Dispose(disposing)
        End Try
    End Sub

End Class
