' Shows one file in a form in one of three views: a virtual hex grid, a BASIC listing that expands
' token bytes through a token table from the resources, or a plain text view for SEQ/REL data.
' Load reads the file length, picks the header offset and the starting view, then clears mLoad and
' calls InitView, which swaps the visible control and builds the chosen view's content. BASView
' and SEQView work on VBuf, which ReadFileToBuffer fills once with the whole file. The hex grid
' instead pulls single bytes through GetByte, which loads 64 KiB chunks into mCache on demand. The
' grid's text column is built through the shared mText field.
Imports System.IO
Imports System.Text
Imports System.ComponentModel

Public Class frmViewer
  ''' <summary>
  ''' NoView is the starting value of mView, so the first InitView call never returns early on the
  ''' "same view" check.
  ''' </summary>
  Private Enum ViewCol
    NoView = -1
    Basic = 0
    Hex = 1
    Seq = 2
  End Enum

  ''' <summary>
  ''' Load may overwrite C64ImageName and C64Extension of this object for PRG and P00 files.
  ''' </summary>
  Private ActFile     As FileSearchInfo
  ''' <summary>
  ''' True while txtBasic holds SEQ output. InitView uses it to decide whether txtBasic must be
  ''' rebuilt when switching between Basic and Seq.
  ''' </summary>
  Private ListBoxSeqView As Boolean = False

  ''' <summary>
  ''' Read little-endian from the two bytes just before mStartPos. It is the base for grid addresses
  ''' and the address label, and stays 0 when no header is read.
  ''' </summary>
  Private StartAdress As Integer     'Startadresse des Programms
  ''' <summary>
  ''' File length, capped at 16 MiB in Load. All three views stop at this length.
  ''' </summary>
  Private ViewFileLen As Long
  Private ViewFilePath  As String

  ''' <summary>
  ''' Bytes per cache chunk and per file read in GetByte, set to 65536 in Load.
  ''' </summary>
  Private mChunkSize As Integer
  ''' <summary>
  ''' Hex cells per grid row. It is 16 once the file info was read, and stays 8 if that failed.
  ''' </summary>
  Private mColsPerRow As Integer
  Private mCache As Dictionary(Of Integer, Byte())'Cache in dem alle gelesen Chunks with Offset gspeichert werden

  ''' <summary>
  ''' InitView does nothing while this is true. Load clears it just before its own InitView call.
  ''' </summary>
  Private mLoad As Boolean = True                       'Flag das angibt, dass wir im Ladezustand sind
  ''' <summary>
  ''' 28 for P00, 2 for other image and PRG files, 0 for hex-only files. The grid, the BASIC decoder
  ''' and the size label skip this many leading bytes.
  ''' </summary>
  Private mStartPos    As Integer     'Startadresse in der Datei ab der gelsen wird (bei Basic 2 ab Adresse 0)
  ''' <summary>
  ''' Accumulates the characters of one grid row for the ASCII column.
  ''' </summary>
  Private mText          As String
  Private mView As ViewCol = ViewCol.NoView


  ''' <summary>
  ''' Whole file read once by ReadFileToBuffer. Indexes are file offsets, so it can also serve as
  ''' cache chunk 0.
  ''' </summary>
  Private VBuf()         As Byte                   'Readbuffer für Dateien (History)
  ''' <summary>
  ''' Lines of the tokens resource that don't start with ";". BASView indexes it by fixed offsets
  ''' per byte range.
  ''' </summary>
  Private Token          As List(Of String)


  Private Function GetByte(ByVal RowIndex As Integer, ByVal XPosIndex As Integer) As Byte
    'Liest ein Byte aus der Datei und nutzt dabei den internen Cache
    Dim vChunkId As Integer
    Dim vChunkRef() As Byte
    Dim vChunkPos As Integer
    'ChunkID berechnen: Um wieviele chunks ist dieses byte vom Anfang des Streams entfernt
    vChunkId = CInt((RowIndex * mColsPerRow + XPosIndex) \ mChunkSize)
    If Not mCache.ContainsKey(vChunkId) Then
      Me.Cursor = Cursors.WaitCursor
      Try
        ' FileShare.ReadWrite lets the file be read while it is open elsewhere. ReadBytes returns
        ' fewer bytes at end of file, so the last chunk can be shorter.
        Using _
            vFileStream As New FileStream(ViewFilePath, FileMode.Open, FileAccess.Read,
              FileShare.ReadWrite),
            vReader As New BinaryReader(vFileStream)
          vFileStream.Position = vChunkId * mChunkSize
          vChunkRef = vReader.ReadBytes(mChunkSize)
          mCache.Add(vChunkId, vChunkRef)
        End Using
      Catch ex As Exception
        MsgBox("Error (Load Cache): " & ex.Message)
        ' A failed read still caches a zero-filled chunk, so later cells in that chunk show 00
        ' instead of retrying and showing the message again.
        ReDim vChunkRef(mChunkSize) 'Leerpuffer bereitstellen
        mCache.Add(vChunkId, vChunkRef)
      End Try
      Me.Cursor = Cursors.Default
    End If
    ' The byte's offset in the file, taken modulo the chunk size, gives its place inside its
    ' chunk. With 65536 and 16, row 5000 column 2 is in chunk 1 at 80002 - 65536 = 14466.
    vChunkPos = (RowIndex * mColsPerRow + XPosIndex) Mod mChunkSize
    Return mCache(vChunkId)(vChunkPos)
  End Function

  ''' <summary>
  ''' Stores the file info and path that Load needs. Me.New runs InitializeComponent first.
  ''' </summary>
  Public Sub New(ByVal SelectedFile As FileSearchInfo, ByVal FilePath As String)
    Me.New()
    ActFile = SelectedFile
    ViewFilePath = FilePath
  End Sub

  Public Sub New()
    InitializeComponent()
  End Sub

  Private Sub frmViewer_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
    Dim vPreal As Boolean = False 'Flag für eigebettetes Preal
    Dim ViewFileStart As ViewCol = ViewCol.Hex
    Dim vFileName As String = ActFile.FileName   'Angezeigter Titel
    Dim vCaption As String = vFileName
    SetWindowPos(Me,False)
    TranslateForm(Me, False,False)
    ' 4 * 16 * 1024 = 65536 bytes per chunk.
    mChunkSize = 4 * 16 * 1024
    mColsPerRow = 8
    Try
      Dim vFinfo As IO.FileInfo
      vFinfo = FileIO.FileSystem.GetFileInfo(ViewFilePath)
      ViewFileLen = vFinfo.Length
      vFinfo = Nothing
      mColsPerRow = 16
      ' Only the first 16 MiB are shown. Row count, BASIC and SEQ loops all use the capped length.
      If ViewFileLen > (16 * 1024 * 1024) Then
        ViewFileLen = 16 * 1024 * 1024
      End If
    Catch ex As Exception
      MsgBox("Error Start Viewer: " & ex.Message)
    End Try
    'Dateinamen setzen
    If ActFile.FileTyp = FileType.PRG Or ActFile.FileTyp = FileType.P00 Then
      'eigebettete PRG-Preale sind nicht im Image studiert, daher wird der Dateiname aus der Datei-Info genommen
      vPreal = True 'Flag setzen, dass es ein eingebettetes Preal ist
      ' PRG and P00 files take their own file name as image name with a PRG extension. vPreal
      ' keeps the caption below from being replaced.
      ActFile.C64ImageName = ActFile.FileName
      ActFile.C64Extension = "PRG"
    End If
    ' Files without an image name, and VFL, VSF or CRT files, get the hex view only, with the
    ' Basic option hidden. mStartPos stays 0, so the grid starts at file byte 0.
    If ActFile.C64ImageName = "" Or ActFile.FileTyp = FileType.VFL Or ActFile.FileTyp = FileType.VSF Or ActFile.FileTyp = FileType.CRT _
    Or ActFile.FileTyp = FileType.CRT Then
      vCaption = vFileName
      optHex.Checked = True  'Bei FLI und VFL immer Hex anzeigen!!!
      optBas.Visible = False
    Else
      If Not vPreal Then
        vCaption = ActFile.C64ImageName & "." & ActFile.C64Extension
        vFileName = ActFile.FileName & " - " & vCaption
      End If
      ' P00 files carry a longer header before the two address bytes, so decoding starts at 28
      ' instead of 2.
      Select Case ActFile.FileTyp
        Case FileType.P00
          mStartPos = 28
        Case Else
          mStartPos = 2
      End Select
      ' A SEQ or REL extension picks the text view. Otherwise the buffer is read now so that
      ' StartAdress can pick between Basic and Hex.
      If ActFile.C64Extension.StartsWith("SEQ") OrElse ActFile.C64Extension.StartsWith("REL") Then
        ViewFileStart = ViewCol.Seq
        optSeq.Visible = True
        optSeq.Checked = True
      ElseIf ReadFileToBuffer() Then
        ' A load address of 2049 picks the BASIC listing; any other value picks hex.
        If StartAdress = 2049 Then
          ViewFileStart = ViewCol.Basic
          optBas.Checked = True
        Else
          optHex.Checked = True 'default to hexeditor
        End If
      End If
    End If
    Text = vFileName
    lblFile.Text = vCaption
    ' The shown size leaves out the header bytes skipped by mStartPos.
    lblSize.Text = GetFileSize(ViewFileLen - mStartPos, FileType.AVI)
    mLoad = False
    InitView(ViewFileStart)
    Me.Cursor = Cursors.Default
    ' Files smaller than one chunk show a 4-digit hex address, others an 8-digit one, like the
    ' grid's address column.
    If ViewFileLen < mChunkSize Then
      lblAdress.Text = "$" & StartAdress.ToString("X4")
    Else
      lblAdress.Text = "$" & StartAdress.ToString("X8")
    End If
  End Sub

  Private Sub frmViewer_Closing(sender As Object, e As CancelEventArgs) Handles Me.Closing
    ' Saves the window position under the form's name.
    Config.Windows(Name).SavePos(Me)
  End Sub

  Private Sub InitView(ByVal NewView As ViewCol)
    'mühselige Init-Versuche s/w funzen nicht so wie es soll!!!
    If mLoad Then Exit Sub 'Verhindert, dass Parameter ohne Objekte aufgerufen werden
    ' Clicking the option of the current view does nothing.
    If mView = NewView Then Exit Sub
    mView = NewView
    Select Case mView
      Case ViewCol.Seq
        txtBasic.Visible = True
        dView.Visible = False
        ' txtBasic is rebuilt only when it is empty or when it last held BASIC output. Otherwise
        ' the existing SEQ text is kept.
        If txtBasic.Text = "" OrElse Not ListBoxSeqView Then
          txtBasic.Text = ""
          SEQView()
          ListBoxSeqView = True
          Exit Select
        End If
      Case ViewCol.Hex
        dView.Columns("ASCII").DefaultCellStyle.Font = New Font(Config("C64Font").Value, 8)
        txtBasic.Visible = False
        dView.Visible = True
        ' The cache and row count are set up once. For a file smaller than one chunk, an already
        ' loaded VBuf becomes chunk 0, so GetByte never opens the file.
        If IsNothing(mCache) Then
          mCache = New Dictionary(Of Integer, Byte())
          If mChunkSize > ViewFileLen Then
            If Not IsNothing(VBuf) Then
              mCache.Add(0, VBuf)
            End If
          End If
          ' Rounds up to whole rows. Example: 1000 bytes with mStartPos 2 and 16 columns gives 998
          ' \ 16 = 62, remainder 6, so 63 rows.
          Dim RowCount As Integer = CInt((ViewFileLen - mStartPos) \ mColsPerRow)
          If (ViewFileLen - mStartPos) Mod mColsPerRow <> 0 Then RowCount += 1
          ' Setting the count to 0 first makes the grid drop the rows it had and ask for the
          ' values again.
          dView.RowCount = 0
          dView.RowCount = RowCount
        End If
        ' Columns C9 to C16 are shown only in 16-column mode.
        For i = 9 To 16
          dView.Columns("C" & i.ToString).Visible = (mColsPerRow = 16)
        Next
        dView.Columns("ASCII").Width = 180
        If ViewFileLen < mChunkSize Then dView.Columns("Adress").Width = 45
      Case ViewCol.Basic
        txtBasic.Visible = True
        dView.Visible = False
        If IsNothing(Token) Then
          Token = New List(Of String)
          Using sr As New StringReader(My.Resources.tokens)
            Do Until sr.Peek < 0
              Dim nextline As String = sr.ReadLine()
              If Not nextline.StartsWith(";") Then
                Token.Add(nextline)
              End If
            Loop
          End Using
        End If
        ' Keeps an existing BASIC listing instead of rebuilding it, which would reset the text
        ' box.
        If txtBasic.Text <> "" AndAlso Not ListBoxSeqView Then
          Exit Sub 'Sonst geht Cursortaste down nicht manchmal
        End If
        txtBasic.Text = ""
        BASView()
        ListBoxSeqView = False
    End Select
  End Sub


  ''' <summary>
  ''' Walks VBuf from mStartPos as a chain of lines: two link bytes that must not both be zero, a
  ''' little-endian line number, then content bytes up to a 0. Characters and control codes are
  ''' turned into text; other bytes are looked up in Token through a table chosen by StartAdress.
  ''' </summary>
  Private Sub BASView()  'Basicviewer
    Dim c       As Integer
    Dim Adress  As Long
    Dim Ofs     As Integer
    Dim ShowToken As Boolean
    Dim prevSpc As Boolean
    Dim RevCase As Boolean
    Dim RemFlag As Boolean
    Dim NoToken As String = "{unknown}"
    Dim Line    As String
    Dim Suffix  As String = ""
    Dim Zeile   As String

    Dim wrkStr  As New StringBuilder
    Dim QuoteFlag As Boolean
    Dim C64Cmd  As Integer
    Dim skipchar As Integer
    Dim Ende As Integer

    ' prevSpc is not changed later in this method, so control-code and 129–159 token names are
    ' always uppercased.
    prevSpc = True            '22.08.13 #140 Fehler bei der Anzeige von Basicprogrammen Symbole werden als spc eingefügt 
    ShowToken = True
    skipchar = 1


    Ende = CInt(ViewFileLen) - 1
    If ViewFileLen < 2 Then
    ElseIf ReadFileToBuffer() Then
      ' skipchar picks the token decoding table for the load address. Any address not listed uses
      ' table 1.
      Select Case StartAdress
        Case 3
          skipchar = 2
        Case 1024
          skipchar = 1
        Case 1025
          skipchar = 1
        Case 2049
          skipchar = 1
        Case 4096
          skipchar = 3
        Case 4097
          skipchar = 1
        Case 4609
          skipchar = 1
        Case 8192
          skipchar = 3
        Case 7169
          skipchar = 4
        Case Else
          skipchar = 1
      End Select
      Ofs = mStartPos
      Do While Ofs <= Ende
        'LineLen berechnen
        c = VBuf(Ofs)
        ' Bytes are never negative, so a sum of 0 means both link bytes are 0, which ends the
        ' program. Example: 01 08 0A 00 has a nonzero link and line number 10.
        If ((Ofs + 1) <= Ende) AndAlso ((VBuf(Ofs + 1) + c) <> 0) AndAlso (Ofs + 3 <= Ende) Then
          c = VBuf(Ofs + 2)
          ' The low byte comes first: bytes 0A 00 give 0 * 256 + 10 = 10.
          Adress = VBuf(Ofs + 3) * 256 + c      'Line-Number errechnen
          Zeile = Format(Adress, "") & " "
          Ofs += 4
          QuoteFlag = False
          Do
            C64Cmd = VBuf(Ofs)
            Ofs += 1
            Line = ""
            ' Reaching the last byte ends the line without appending Zeile. Only the check after
            ' the loop can still show it.
            If Ofs >= Ende Then Exit Do
            ' A 0 byte ends the line. Lines are separated by CRLF, with none before the first.
            If C64Cmd = 0 Then
              If wrkStr.Length <> 0 Then wrkStr.Append(vbCrLf)
              wrkStr.Append(Zeile)
              Exit Do
            Else
              ' Inside quotes, bytes of 128 and above are shown as characters or codes, not as
              ' keywords.
              If QuoteFlag Or C64Cmd < 128 Then
                Select Case C64Cmd
                  Case 1 To 31
                    If ShowToken Then
                      ' Control codes 1 to 31 map to Token entries starting at index 297.
                      Line = Token(297 + C64Cmd - 1)
                      '22.08.13 #140 Fehler bei der Anzeige von Basicprogrammen
                      If prevSpc Then Line = UCase(Line)
                    End If

                  Case 32, 160 'Spaces
                    Line = " "

                  Case 34     'quotes
                    Line = """"
                    QuoteFlag = Not QuoteFlag

                  Case 33 To 64
                    Line = Chr(C64Cmd)
                    If Line = ":" AndAlso RemFlag Then    'Decode :REM as '
                      Line = ""                                'we found REM
                      wrkStr.Append(Zeile)                        'Output line
                      Zeile = Space(Len(Format(Adress, "")) + 1) '14.05.14 Pos der nächsten Token nach dem : berechnen & anpassen       'Prepare next output line
                    End If


                  Case 65 To 90
                    If RevCase Then C64Cmd = Reverse(C64Cmd)
                    Line = Chr(C64Cmd)

                  Case 97 To 122
                    If RevCase Then C64Cmd = Reverse(C64Cmd)
                    Line = Chr(C64Cmd)

                  Case 129 To 159
                    If ShowToken Then
                      Line = Token(328 + C64Cmd - 129)
                      If prevSpc Then Line = UCase(Line)
                    End If

                  ' Shifts 193–218 down to 97–122. Example: 193 becomes 97, "a".
                  Case 193 To 218
                    'C64 Symbole
                    C64Cmd -= &H60
                    If RevCase Then C64Cmd = Reverse(C64Cmd)
                    Line = Chr(C64Cmd)

                  Case Else
                    ' Anything else is shown as its hex value in braces. Example: 200 becomes
                    ' "{C8}".
                    Line = "{" & Hex(C64Cmd) & "}"
                End Select
                Zeile &= Line
              Else
                'BASIC-TOKEN(S) CONVERSION
                Select Case skipchar
                  ' In table 1, byte 128 maps to Token(0) and so on up to 203, plus 255. An FE
                  ' prefix consumes the next byte and maps 128–158 from index 266.
                  Case 1
                    Select Case C64Cmd
                      Case 128 To 203, 255
                        Line = Token(C64Cmd - 128)
                      Case &HFE   'Extended Commands
                        ' The prefix's second byte is consumed even when it has no token, in which
                        ' case "{unknown}" is shown.
                        c = VBuf(Ofs)
                        Ofs += 1
                        If c > 127 And c < &H9F Then
                          Line = Token(266 + c - 128)
                        End If
                    End Select
                  Case 2
                    Select Case C64Cmd
                      Case 128 To 203, 255
                        Line = Token(C64Cmd - 128)
                      ' Bytes 204–232 map to Token entries from index 128.
                      Case 204 To 232 'TSB Cbm V8 AnyCodes
                        Line = Token(128 + C64Cmd - 204)
                    End Select
                  Case 3
                    ' Table 3 indexes every byte of 128 and above directly, with no prefixes.
                    Line = Token(C64Cmd - 128)
                  Case 4
                    Select Case C64Cmd
                      Case 128 To 205, 207 To 253, 255
                        Line = Token(C64Cmd - 128)
                      ' CE followed by 2 to 10 maps to Token(194) through Token(202).
                      Case &HCE   'Extended Commands CE 02  CE 09
                        c = VBuf(Ofs)
                        Ofs += 1
                        If c > 1 And c < &HB Then
                          Line = Token(194 + c - 2)
                        End If
                      ' FE followed by 2 to 38 maps to Token(157) through Token(193).
                      Case &HFE   'Extended Commands
                        c = VBuf(Ofs)
                        Ofs += 1
                        If c > 1 And c < &H27 Then
                          Line = Token(157 + c - 2)
                        End If
                    End Select
                  Case 5
                    Select Case C64Cmd
                      Case 128 To 205, 207 To 253, 255
                        Line = Token(C64Cmd - 128)
                      Case &HCE   'Extended Commands CE 02  CE 09
                        c = VBuf(Ofs)
                        Ofs += 1
                        If c > 1 And c < &HB Then
                          Line = Token(194 + c - 2)
                        End If
                      Case &HFE   'Extended Commands
                        c = VBuf(Ofs)
                        Ofs += 1
                        If c > 1 And c < &H40 Then
                          Line = Token(206 + c - 2)
                        End If
                    End Select
                End Select
                If Line = "" Then
                  Line = NoToken
                End If
                Zeile &= Line & Suffix
              End If
            End If
          Loop
        Else
          Exit Do
        End If
      Loop
      If Ofs < (Ende - 1) Then wrkStr.Append(" ")
      ' When no line was finished, the partial line is still shown.
      If Zeile <> "" AndAlso wrkStr.Length = 0 Then
        wrkStr.Append(Zeile)
      End If
      txtBasic.Text = wrkStr.ToString
    End If
  End Sub

  ''' <summary>
  ''' Reads the whole file and builds text lines from offset 0. Bytes 20–7F are copied, C0–DA are
  ''' masked with 7F down to 40–5A (C1 gives "A"), and CR or LF start a new line. Other bytes are
  ''' dropped.
  ''' </summary>
  Private Sub SEQView()
    Dim cOffset As Integer = 0
    Dim cH As String = ""
    Dim c As Integer
    Dim cS As String = ""
    Dim wrkStr As New StringBuilder
    If ReadFileToBuffer() Then
      Do
        ' The length is checked before the next character is added, so wrapped lines can be 81
        ' characters long.
        If cS.Length > 80 Then
          If wrkStr.Length <> 0 Then wrkStr.Append(Environment.NewLine)
          wrkStr.Append(cS)
          cS = ""
        End If
        cH = Chr(VBuf(cOffset))
        c = VBuf(cOffset)
        If c >= &H20 And c <= &H7F Then
          'Zeichen 1:1 anzeigen
          cS &= cH
        ElseIf c >= &HC0 And c <= &HDA Then
          'shift Pi sign & shift A-Z
          cS &= Chr(c And &H7F)
        ElseIf c = &HA Then      'Newline
          wrkStr.Append(cS & Environment.NewLine)
          cS = ""
        ElseIf c = &HD Then      'Newline
          wrkStr.Append(cS & Environment.NewLine)
          cS = ""
        End If
        cOffset += 1
      Loop Until cOffset >= ViewFileLen OrElse (cOffset >= 32767)
      If cS <> "" Then wrkStr.Append(cS)
      txtBasic.Text = wrkStr.ToString
    End If
  End Sub
  ''' <summary>
  ''' Swaps the case of ASCII letters: 65 becomes 97 and 97 becomes 65. Other values are returned
  ''' unchanged.
  ''' </summary>
  Public Function Reverse(ByVal n As Integer) As Integer
    'Tauscht Groß und Kleinbuchstaben
    Select Case n
      Case 65 To 90
        n += 32
      Case 97 To 122
        n -= 32
    End Select
    Return n
  End Function


  Private Function ReadFileToBuffer() As Boolean
    Dim vErr As Exception
    ReadFileToBuffer = False
    Try
      ' The file is read only on the first call. Later calls return True at once, and the text box
      ' styling is also set only that once.
      If IsNothing(VBuf) Then
        txtBasic.BackColor = Color.FromArgb(CInt(Config("PreviewBackColor").Value))
        txtBasic.ForeColor = Color.FromArgb(CInt(Config("PreviewForeColor").Value))
        txtBasic.Font = New Font(Config("C64Font").Value, CInt(Config("PreviewFontSize").Value), FontStyle.Regular)
        Using vFileStream As FileStream = File.Open(ViewFilePath, IO.FileMode.Open, FileAccess.Read)
          ReDim VBuf(CInt(ViewFileLen))
          Dim vOfs As Integer = 0
          Dim vLen As Integer = CInt(ViewFileLen)
          ' One Read call of the whole capped length.
          vFileStream.Read(VBuf, vOfs, vLen)
        End Using
        ' Example: with mStartPos 2 and leading bytes 01 08, StartAdress = 8 * 256 + 1 = 2049.
        If ViewFileLen > 1 AndAlso mStartPos > 1 Then StartAdress = VBuf(mStartPos - 1) * 256 + VBuf(mStartPos - 2)
      End If
      ' False comes back only when an exception was caught.
      ReadFileToBuffer = True
    Catch vErr
      MessageBox.Show("Error: " & vErr.Message, Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Try
  End Function

  ''' <summary>
  ''' Each hex cell appends one character to mText. The text cell clears mText and asks for the hex
  ''' cells of its row once each, in order (the grid may ask for cells more than once, in any order).
  ''' </summary>
  Private Sub dView_CellValueNeeded(sender As Object, e As DataGridViewCellValueEventArgs) Handles dView.CellValueNeeded
    ' The address is StartAdress plus the row's byte count. Example: StartAdress 2049, row 3, 16
    ' columns gives 2097, shown as "0831:".
    If dView.Columns(e.ColumnIndex).Name = "Adress" Then
      If ViewFileLen < 65536 Then
        e.Value = (StartAdress + e.RowIndex * mColsPerRow).ToString("X4") & ":"
      Else
        e.Value = (StartAdress + e.RowIndex * mColsPerRow).ToString("X8") & ":"
      End If
      mText = ""
    ElseIf dView.Columns(e.ColumnIndex).Name = "ASCII" Then
      mText = ""
      ' Reading each hex cell's Value raises CellValueNeeded for it, which appends that cell's
      ' character to mText.
      For i = 1 To mColsPerRow : Dim vCell As Object = dView(i, e.RowIndex).Value : Next
      e.Value = mText
    Else
      'bei Dateilängen über 64k Puffer einsetzen und LoadSteam
      If e.RowIndex * mColsPerRow + (e.ColumnIndex - 1 + mStartPos) < ViewFileLen Then
        'anzeigen
        Dim vBuffer As Byte() = New Byte(0) {}
        ' Column 0 holds the address, hence the minus 1. mStartPos skips the header, so cell C1 of
        ' row 0 shows file byte mStartPos.
        vBuffer(0) = GetByte(e.RowIndex, e.ColumnIndex - 1 + mStartPos)
        e.Value = vBuffer(0).ToString("X2")
        Dim c As Integer = vBuffer(0) And &HFF
        ' Bytes below 20, from 80 to 90, and from AD to B3 show as "."; the others go through the
        ' ASCII encoding, which shows bytes above 7F as "?".
        Select Case c
          Case Is < &H20                  '32 Steuerzeichen
            mText = mText & "." & vbTab
          Case Is < &H80                  '128
            mText = mText & System.Text.Encoding.ASCII.GetString(vBuffer) & vbTab
          Case Is <= &H90                 '144
            mText = mText & "." & vbTab
          Case Is <= &HAC                 '172
            mText = mText & System.Text.Encoding.ASCII.GetString(vBuffer) & vbTab
          Case Is < &HB4                  '180
            mText = mText & "." & vbTab
          Case Else
            mText = mText & System.Text.Encoding.ASCII.GetString(vBuffer) & vbTab
        End Select
      End If
    End If
  End Sub

  Private Sub optHex_Click(sender As Object, e As EventArgs) Handles optHex.Click
    ' The three option buttons only forward to InitView, which ignores repeats and calls made
    ' during loading.
    InitView(ViewCol.Hex)
  End Sub

  Private Sub optSeq_Click(sender As Object, e As EventArgs) Handles optSeq.Click
    InitView(ViewCol.Seq)
  End Sub

  Private Sub optBas_Click(sender As Object, e As EventArgs) Handles optBas.Click
    InitView(ViewCol.Basic)
  End Sub

End Class
