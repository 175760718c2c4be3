''' <summary>
''' Shows a dialog asking whether files are deleted from the database only, or from the database and
''' the PC. The constructor sets the file count or database name, and Load uses it to choose the
''' message text. Load also preselects an option from the stored "DeleteMode" setting. OK writes the
''' choice to DeleteResult and back to that setting.
''' </summary>
Public Class frmDeleteFiles

    ''' <summary>
    ''' Stays Undefined when the dialog is cancelled or closed without OK, so the caller should
    ''' check DialogResult before using it.
    ''' </summary>
    Public DeleteResult As DeleteModes = DeleteModes.Undefined
    Private iCount As Integer
    Private tDatabaseName As String = ""


    Private Sub frmFile_FormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Config.Windows(Me.Name).SavePos(Me)
    End Sub

    Private Sub frmFile_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        SetWindowPos(Me)
        TranslateForm(Me, True, False)
        ' An empty database name selects the file-count message.
        If tDatabaseName = "" Then
            lblMsg.Text = TranslateText("Anzahl der zu löschenden Dateien: ") & iCount.ToString
        Else
            lblMsg.Text = TranslateText("Datenbank: ") & tDatabaseName
        End If
        ' Only a stored value of 1 selects database-only deletion; any other value checks
        ' optDBandPC, so exactly one option starts checked.
        optDB.Checked = CInt(Config("DeleteMode").Value) = 1
        If optDB.Checked = False Then
            optDBandPC.Checked = True
        End If
    End Sub

    Public Sub New(ByVal DeleteCount As Integer, ByVal DatabaseName As String)

        ' Chains to the parameterless constructor so the controls exist before the fields that
        ' Load reads are set.
        Me.New()

        iCount = DeleteCount
        tDatabaseName = DatabaseName

    End Sub

    Public Sub New()

        MyBase.New()

        InitializeComponent()

    End Sub

    Private Sub cmdOK_Click(sender As Object, e As EventArgs) Handles cmdOK.Click
        If optDB.Checked = True Then
            DeleteResult = DeleteModes.DeleteFromDB
        Else
            DeleteResult = DeleteModes.DeleteFromDBandPC
        End If
        Config("DeleteMode").Value = CInt(DeleteResult).ToString
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub cmdCancel_Click(sender As Object, e As EventArgs) Handles cmdCancel.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub
End Class
