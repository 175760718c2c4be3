' Lays out the sidebar's search controls in the order given by the "SearchControls" setting, and
' builds the SQL query that fills the C64 file grid. ArrangeSearchControls places each configured
' entry's label, optional button and combo box left to right at a shared width, then hides the
' entries that are not configured. BuildC64List combines the last search condition with the
' new-files and favourites filters. It then either reads the files of one main file directly or
' joins them through a temporary table.
Imports Microsoft.Win32
Imports System.Threading
Imports System.Data.SQLite
Imports System.Text
Imports C64Archiv.LabelGradient

Partial Friend Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Each grid is declared WithEvents, so event handlers in the form can bind to it with Handles
    ''' clauses.
    ''' </summary>
    Private WithEvents C64FileList As New SQLDataGrid
    Private WithEvents ChronicList As New SQLDataGrid
    Private WithEvents MainFileList As New SQLDataGrid

    Private WithEvents OptionsForm As frmOptions

    Private WithEvents frmWizard As frmWelcome

#Region "Sub Form Functions"

    Private Sub ArrangeSearchControls()
        Dim i As Integer
        Dim m As Integer
        Dim l As Integer
        Dim SearchControlList As String
        Dim NewLeft As Integer
        Dim MatchIndex As Integer
        Dim NewWidth As Integer
        Dim fLabel As Control
        Dim fText As Control
        Dim fButton As Control

        NewLeft = lblSearch.Location.X + lblSearch.Size.Width
        SearchControlList = Config("SearchControls").Value
        Dim procs() As String = Split(SearchControlList, ";")
        With splitSidebar.Panel2.Controls
            If procs.Length > 0 Then
                ' Splits the panel width beyond the search label evenly among the configured
                ' entries, for example (800 - 80) \ 4 = 180.
                NewWidth = (splitSidebar.Panel2.Size.Width - lblSearch.Width) \ procs.Length
            End If
            ' The width is clamped to 90..170, so 180 becomes 170; if procs were empty, NewWidth
            ' would stay 0 and become 90.
            If NewWidth < 90 Then
                NewWidth = 90
            ElseIf NewWidth > 170 Then
                NewWidth = 170
            End If

            For i = 0 To procs.Length - 1
                ' --- Anordnen in bestimmter Reihenfolge und auf konstante Breite
                MatchIndex = -1
                ' Entries are matched against SearchDefControls by exact name, and names not found
                ' there are skipped without moving NewLeft.
                For l = 0 To SearchDefControls.Count - 1
                    If procs(i) = SearchDefControls(l) Then
                        MatchIndex = l
                        Exit For
                    End If
                Next l
                If MatchIndex >= 0 Then
                    NewLeft += 4
                    fLabel = .Item("lbl" & SearchDefControls(MatchIndex))
                    fLabel.Location = New Point(NewLeft, fLabel.Location.Y)
                    fLabel.Size = New Size(NewWidth, fLabel.Size.Height)
                    fLabel.Visible = True
                    fLabel = Nothing

                    ' l is reused here as the width taken by the button: 21 when a button is
                    ' shown, otherwise 0, and it is subtracted from the combo width below.
                    l = 0
                    ' Only the first four defined entries have a "btn" control, and each applies
                    ' its saved "<name>Search" condition as it is shown.
                    If MatchIndex < 4 Then
                        l = 21
                        fButton = .Item("btn" & SearchDefControls(MatchIndex))
                        fButton.Location = New Point(NewLeft, fButton.Location.Y)
                        fButton.Visible = True
                        NewLeft += fButton.Size.Width
                        fButton = Nothing
                        SetSearchCondition(SearchDefControls(MatchIndex), CInt(Config(SearchDefControls(MatchIndex) & "Search").Value))
                    End If


                    ' --------------------- Combo / Droplist
                    If MatchIndex = 6 Then
                        ' Entry 6 has a check box instead of a combo, aligned with its label, and
                        ' advances NewLeft by the wider of the two.
                        chkNewFiles.Left = lblFavorites.Left
                        chkNewFiles.Visible = True
                        NewLeft += Math.Max(lblFavorites.Width, chkNewFiles.Width)
                    Else
                        fText = .Item("cbo" & SearchDefControls(MatchIndex))
                        fText.Location = New Point(NewLeft, fText.Location.Y)
                        fText.Size = New Size(NewWidth - l, fText.Size.Height)
                        fText.Visible = True
                        NewLeft += fText.Size.Width
                        fText = Nothing
                    End If


                End If
            Next i
            For i = 0 To SearchDefControls.Count - 1
                ' Visibility here is decided by whether the name occurs anywhere in the raw
                ' setting string, not by the split entries.
                If Not Config("SearchControls").Value.Contains(SearchDefControls(i)) Then
                    .Item("lbl" & SearchDefControls(i)).Visible = False
                    If i = 6 Then
                        chkNewFiles.Visible = False
                    Else
                        .Item("cbo" & SearchDefControls(i)).Visible = False
                    End If
                    If i < 4 Then
                        .Item("btn" & SearchDefControls(i)).Visible = False
                    End If
                End If
            Next i
        End With

    End Sub

#End Region


#Region "C64 - Dateiliste"

    ''' <summary>
    ''' MainFileID &gt;= 0 lists the files of that one main file, while a negative value lists all
    ''' files matching the current search.
    ''' </summary>
    Private Sub BuildC64List(MainFileID As Integer)
        ' --- C64 - List filtern oder Image-Dateiliste - initialisieren 

        Dim sSQL As String = ""
        Dim sWhere As New StringBuilder

        ' The list timer is restarted only when idle, so a timing already in progress keeps
        ' running across this call.
        If Not ListTimer.IsRunning Then
            ListTimer.Reset()
            ListTimer.Start()
        End If
        If MainFileID >= 0 Then
            sWhere.Append(" Mainfiles_ID=" & MainFileID)
            ' A non-zero length acts as True, so the previous search condition is appended only
            ' when it exists.
            If mtLastWhere.Length Then
                sWhere.Append(" And " & mtLastWhere.ToString)
            End If
        Else
            ' --- 1. Bedingungen für C64-Programme
            sWhere.Append(mtLastWhere.ToString)
        End If
        If mnuNewFiles.Checked Then
            ' New files are those whose ID is above the stored starting ID.
            AddWhere(sWhere, "C.ID>" & miStartNewC64FileID, "and")
        End If
        ' The favourites filter applies only to the all-files view (ID -1), not to a single main
        ' file's list.
        If MainFileID = -1 AndAlso lblFavorites.Checked Then
            AddWhere(sWhere, "C.iFavorite=-1", "and")
        End If

        ' " where " is prefixed only when some condition was collected, so an unfiltered list gets
        ' no WHERE clause.
        If sWhere.Length Then
            sWhere.Insert(0, " where ")
        End If

        ' Each MakeFieldName pairs a column with its display caption; the icon columns come first,
        ' after the two IDs.
        sSQL = "Select C.ID,F.ID,iFileType as FIcon," & ICON_C64.ToString & " As CIcon," _
             & MakeFieldName("tProgram", "C64-Datei", True) & "," _
             & MakeFieldName("tExtension", "C64-Dateityp", True) & "," _
             & MakeFieldName("iSize", "Größe", True) & "," _
             & MakeFieldName("tImage", "Image", True) & "," _
             & MakeFieldName("tFilename", "Disk, Tape,...", True) & "," _
             & MakeFieldName("tPath", "Dateipfad", True) & "," _
             & MakeFieldName("tMemo", "Bemerkung", True) & "," _
             & MakeFieldName("iStartCount", "Zähler", True) & "," _
             & MakeFieldName("C.iFavorite", "Favoriten", True)

        ' --- Von welchem C64-Datei?
        If MainFileID >= 0 Then
            ' With a main file given, the C64 files are joined directly to Mainfiles and the grid
            ' is told not to use a temporary table.
            sSQL &= " From C64Files as C Inner Join Mainfiles as F on C.Mainfiles_ID=F.ID"

            C64FileList.UseTempTable = False

        Else
            ' --- 2. Bedingungen für Filedateien
            ' --- für MainFileID = -1, d.h. "Alle Dateien mit Searchbedingungen"
            ' --- und es gibt Search-Bedingungen
            sSQL &= " From (@TempTable Inner Join C64Files as C on @TempTable.C64id = C.ID) Inner Join Mainfiles as F on C.MainFiles_ID=F.ID"

            ' The @TempTable placeholder in this FROM clause is only used when UseTempTable is
            ' True.
            C64FileList.UseTempTable = True

        End If

        ' mfNoRequery is set only while the grid is being initialised and is cleared right
        ' afterwards.
        mfNoRequery = True
        C64FileList.InitDataGrid(sSQL, sWhere.ToString, 4)
        mfNoRequery = False

        ' --- C64-Spalte?
        spltC64ButtonLabel.Panel1Collapsed = (MainFileID = -1)

    End Sub


#End Region

End Class
