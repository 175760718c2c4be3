' Builds the C64 launcher's tables of known file types and of emulator definitions, and turns file
' sizes and split-disk names into display strings. FileExtension registers one FileProperty per
' file type, indexed both by type and by lower-case extension. Emulators are created with
' CreateEmul, given numbered profiles of numbered parameters by AddProfil and
' CreateDefaultProfile, and registered with AddEmulToCol, which takes its IDs from the "MaxEmuID"
' config entry. SearchProfil finds a profile as a "type\emulator\profile" key string, and
' SetProfilsToFileTyps and the start-program helpers store such keys in each
' FileProperty.StartProgram. ReadParams turns a stored parameter string back into a dictionary.
Imports System.IO

Partial Public Module modC64


    ''' <summary>
    ''' Semicolon-separated lists of upper-case extensions with their leading dot, grouped by kind
    ''' of file.
    ''' </summary>
    Public Const ARCHIVFILETYPES As String = ".ZIP;.7Z;.RAR;.GZ;.LHA;.ISO"
    Public Const GRAFICFILETYPES As String = ".BMP;.GIF;.JPG;.PNG;.TIFF"
    Public Const TEXTFILETYPES As String = ".TXT;.NFO;.DIZ"
    Public Const MEDIAFILETYPES As String = ".SID;.MP3;.MP4;.AVI"
    Public Const PDFTYPE As String = ".PDF"

    Public PROFIL_SYSTEM As String
    'MultiParams
    Public Const DELMITER = "@@@"
    ''' <summary>
    ''' Separates a stored parameter's text from its Boolean flag inside one entry, as in
    ''' "-window=@=True".
    ''' </summary>
    Public Const DELMITER_ParamAktiv = "=@="

    ''' <summary>
    ''' Describes one registered file type: its category, extension, icon key, whether it is
    ''' imported, and the start-program key used to open it.
    ''' </summary>
    Public Class FileProperty

        Private mCategory As FileCategory
        Private mExtension As String
        ''' <summary>
        ''' New file types count as imported unless this is cleared, which affects
        ''' FileExtension.ImportedFileTypes.
        ''' </summary>
        Private mImport As Boolean = True
        Private mIcon As String
        ''' <summary>
        ''' Starts empty; callers such as CreateDefaultSidplayer test for "" to decide whether a
        ''' start program still has to be assigned.
        ''' </summary>
        Private mStartProgram As String = ""
        Private mType As FileType


        Public Sub New(ByVal FileCategory As FileCategory, ByVal FileExtension As String, ByVal FileTyp As FileType)
            mCategory = FileCategory
            mExtension = FileExtension
            mType = FileTyp
        End Sub

        ''' <summary>
        ''' Chains to the three-argument constructor, then stores the icon key.
        ''' </summary>
        Public Sub New(ByVal FileCategory As FileCategory, ByVal FileExtension As String, ByVal FileTyp As FileType, ByVal Icon As String)
            Me.New(FileCategory, FileExtension, FileTyp)
            Me.mIcon = Icon
        End Sub

        Public ReadOnly Property Category() As FileCategory
            Get
                Return mCategory
            End Get
        End Property

        Public ReadOnly Property Extension() As String
            Get
                Return mExtension
            End Get
        End Property

        Public Property Icon() As String
            Get
                Return mIcon
            End Get
            Set(ByVal value As String)
                mIcon = value
            End Set
        End Property

        Public Property Import() As Boolean
            Get
                Return mImport
            End Get
            Set(ByVal value As Boolean)
                mImport = value
            End Set
        End Property

        Public Property StartProgram() As String
            Get
                Return mStartProgram
            End Get
            Set(ByVal value As String)
                mStartProgram = value
            End Set
        End Property

        Public Property Type() As FileType
            Get
                Return mType
            End Get
            Set(ByVal value As FileType)
                mType = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Registry of every known file type, built in the constructor and reachable both by FileType
    ''' and by extension.
    ''' </summary>
    Public Class FileExtension
        ''' <summary>
        ''' Keyed by FileType, so each type can be registered once; a second Add with the same type
        ''' throws.
        ''' </summary>
        Public Types As New Dictionary(Of FileType, FileProperty)
        ''' <summary>
        ''' Keyed by the extension exactly as passed to AddFileProperty, which is lower case and has
        ''' no dot, such as "d64".
        ''' </summary>
        Private mExtensions As New Dictionary(Of String, FileProperty)
        ''' <summary>
        ''' Cache for ImportedFileTypes; "" means it has not been built yet.
        ''' </summary>
        Private mImportFileTypes As String = ""

        ''' <summary>
        ''' Registers every built-in type. Because both dictionaries use Add, no type or extension
        ''' may appear twice in this list.
        ''' </summary>
        Public Sub New()

            AddFileProperty(FileType.D64, "d64", FileCategory.C64)
            AddFileProperty(FileType.D71, "d71", FileCategory.C64)
            AddFileProperty(FileType.T64, "t64", FileCategory.C64)
            AddFileProperty(FileType.PRG, "prg", FileCategory.C64)
            AddFileProperty(FileType.P00, "p00", FileCategory.C64)
            AddFileProperty(FileType.TAP, "tap", FileCategory.C64)

            ' These two get the icon key "saved" instead of one named after their extension.
            AddFileProperty(FileType.VSF, "vsf", FileCategory.C64, "saved")
            AddFileProperty(FileType.C64, "c64", FileCategory.C64, "saved")
            AddFileProperty(FileType.CRT, "crt", FileCategory.C64)
            AddFileProperty(FileType.G64, "g64", FileCategory.C64)
            AddFileProperty(FileType.D81, "d81", FileCategory.C64)
            AddFileProperty(FileType.VFL, "vfl", FileCategory.C64)
            AddFileProperty(FileType.LNX, "lnx", FileCategory.C64)
            AddFileProperty(FileType.Z64, "z64", FileCategory.C64)
            AddFileProperty(FileType.NIB, "nib", FileCategory.C64)
            AddFileProperty(FileType.SFX, "sfx", FileCategory.C64)
            AddFileProperty(FileType.SDA, "sda", FileCategory.C64)
            AddFileProperty(FileType.ARC, "arc", FileCategory.C64)

            'TEXT
            AddFileProperty(FileType.TXT, "txt", FileCategory.Text, "txt", "Notepad")
            AddFileProperty(FileType.NFO, "nfo", FileCategory.Text, "txt", "Notepad")
            AddFileProperty(FileType.DIZ, "diz", FileCategory.Text, "txt", "Notepad")
            'PDF
            AddFileProperty(FileType.PDF, "pdf", FileCategory.PDF, "txt")
            'ARCHIV 
            AddFileProperty(FileType.ZIP, "zip", FileCategory.Archiv, "archiv")
            AddFileProperty(FileType.RAR, "rar", FileCategory.Archiv, "archiv")
            AddFileProperty(FileType.Z7, "7z", FileCategory.Archiv, "archiv")
            AddFileProperty(FileType.GZ, "gz", FileCategory.Archiv, "archiv")
            AddFileProperty(FileType.LHA, "lha", FileCategory.Archiv, "archiv")
            AddFileProperty(FileType.ISO, "iso", FileCategory.Archiv, "archiv")

            'GRAFIK
            AddFileProperty(FileType.BMP, "bmp", FileCategory.Grafic, "gfx")
            AddFileProperty(FileType.GIF, "gif", FileCategory.Grafic, "gfx")
            AddFileProperty(FileType.JPG, "jpg", FileCategory.Grafic, "gfx")
            AddFileProperty(FileType.PNG, "png", FileCategory.Grafic, "gfx")
            AddFileProperty(FileType.TIFF, "tiff", FileCategory.Grafic, "gfx")

            'MEDIA
            AddFileProperty(FileType.SID, "sid", FileCategory.Media, "")
            AddFileProperty(FileType.MP3, "mp3", FileCategory.Media, "")
            AddFileProperty(FileType.MP4, "mp4", FileCategory.Media, "")
            AddFileProperty(FileType.AVI, "avi", FileCategory.Media, "")

        End Sub

        ''' <summary>
        ''' Uses the dictionary indexer, so a type that was never registered throws
        ''' KeyNotFoundException instead of returning Nothing.
        ''' </summary>
        Public Function GetFileProperty(ByVal FType As FileType) As FileProperty
            Return Types(FType)
        End Function

        ''' <summary>
        ''' Casts the integer to FileType before the lookup, so the number must equal an enum value
        ''' that was registered.
        ''' </summary>
        Public Function GetFileProperty(ByVal iIndex As Integer) As FileProperty
            Return Types(CType(iIndex, FileType))
        End Function

        ''' <summary>
        ''' Lower-cases the argument so "D64" and "d64" both match. The argument must not include
        ''' the dot. Unknown extensions give FileType 0 rather than an error.
        ''' </summary>
        Public Function GetFileTypeByExtension(ByVal tExtension As String) As FileType
            If mExtensions.ContainsKey(tExtension.ToLower) Then
                Return mExtensions.Item(tExtension.ToLower).Type
            Else
                Return 0
            End If
        End Function

        ''' <summary>
        ''' Uses the extension itself as the icon key, so "d64" gets the icon "d64".
        ''' </summary>
        Public Function AddFileProperty(ByVal File_Type As FileType, ByVal File_Extension As String, _
                                         ByVal File_Cat As FileCategory) As FileProperty
            Return AddFileProperty(File_Type, File_Extension, File_Cat, File_Extension)
        End Function

        Public Function AddFileProperty(ByVal File_Type As FileType, ByVal File_Extension As String, _
                                         ByVal File_Cat As FileCategory, ByVal tIcon As String) As FileProperty
            ' The constructor already sets the icon to the extension; the next line then replaces
            ' it with tIcon.
            Dim mNewItem As New FileProperty(File_Cat, File_Extension, File_Type, File_Extension)
            mNewItem.Icon = tIcon
            Types.Add(File_Type, mNewItem)
            mExtensions.Add(File_Extension, mNewItem)
            Return mNewItem
        End Function

        ''' <summary>
        ''' Same as the four-argument overload, but it also stores the start-program value, which is
        ''' the program text such as "Notepad" here.
        ''' </summary>
        Public Function AddFileProperty(ByVal File_Type As FileType, ByVal File_Extension As String, _
                                         ByVal File_Cat As FileCategory, ByVal tIcon As String, ByVal tStartProgram As String) As FileProperty
            Dim mNewItem As New FileProperty(File_Cat, File_Extension, File_Type, File_Extension)
            mNewItem.Icon = tIcon
            mNewItem.StartProgram = tStartProgram
            Types.Add(File_Type, mNewItem)
            mExtensions.Add(File_Extension, mNewItem)
            Return mNewItem
        End Function

        ''' <summary>
        ''' Built lazily on first read: the upper-case extensions of all types whose Import flag is
        ''' set, joined with "." and in the dictionary's enumeration order, such as "D64.D71.T64".
        ''' Once built, the value is reused, so later Import changes only show up after the setter
        ''' is given "".
        ''' </summary>
        Public Property ImportedFileTypes() As String
            Get
                If Me.mImportFileTypes = "" Then
                    For Each iType In Me.Types
                        If iType.Value.Import Then
                            If mImportFileTypes <> "" Then mImportFileTypes += "."
                            mImportFileTypes += iType.Value.Extension.ToUpper
                        End If
                    Next
                End If
                Return mImportFileTypes

            End Get
            Set(value As String)
                mImportFileTypes = value
            End Set
        End Property

    End Class


    ''' <summary>
    ''' Builds a new emulator with ID 0 and registers it, so it receives the next ID from the config
    ''' counter.
    ''' </summary>
    Public Function AddEmulToCol(ByVal EmulCol As Dictionary(Of Integer, strEmu), _
                                    ByVal iType As Emutype, _
                                    ByVal tName As String, ByVal tPath As String) As strEmu
        Dim NewEmul As strEmu = CreateEmul(iType, tName, tPath)
        Call AddEmulToCol(EmulCol, NewEmul)
        Return NewEmul
    End Function

    ''' <summary>
    ''' An ID of 0 means "unassigned": the "MaxEmuID" config value, stored as a string, is increased
    ''' and the new value becomes the ID. A preset ID is kept, and the counter is raised to it if
    ''' the ID is larger, so later new IDs cannot collide. For example, counter 4 plus a new
    ''' emulator gives ID 5, while loading an emulator with ID 9 sets the counter to 9.
    ''' </summary>
    Public Sub AddEmulToCol(ByVal EmulCol As Dictionary(Of Integer, strEmu), _
                                    ByVal NewEmul As strEmu)
        If NewEmul.ID = 0 Then
            Config.Item("MaxEmuID").Value = CStr(CInt(Config.Item("MaxEmuID").Value) + 1)
            NewEmul.ID = CInt(Config.Item("MaxEmuID").Value)
        Else
            If NewEmul.ID > CInt(Config.Item("MaxEmuID").Value) Then
                Config.Item("MaxEmuID").Value = NewEmul.ID.ToString
            End If
        End If
        ' Dictionary.Add throws if another emulator in this collection already has the same ID.
        EmulCol.Add(NewEmul.ID, NewEmul)
    End Sub

    ''' <summary>
    ''' Global emulator collection keyed by emulator ID; the start-program and sidplayer helpers
    ''' register into it.
    ''' </summary>
    Public gEmulList As New Dictionary(Of Integer, strEmu)

    Public EmuNames() As String = {"0", "Vice", "CCS64", "Hoxs64", "Emu64", "Micro64", "Denise", "SID-Player"}

    ''' <summary>
    ''' Creates an unregistered emulator with a default name and executable and adds the default
    ''' profiles of its type. The profiles are numbered 1, 2, and so on in the order listed. Callers
    ''' still have to pass the result to AddEmulToCol to give it an ID.
    ''' </summary>
    Public Function CreateDefaultEmu(ByVal EmulType As Emutype) As strEmu
        Dim NewEmul As strEmu

        Select Case EmulType
            Case Emutype.CCS
                NewEmul = CreateEmul(Emutype.CCS, "CCS64", "CCS64.exe")
                CreateDefaultProfile(NewEmul, ProfilType.CCS_AUTORUN)
                CreateDefaultProfile(NewEmul, ProfilType.CCS_ATTACH)
            Case Emutype.VICE
                NewEmul = CreateEmul(Emutype.VICE, "VICE", "X64.exe")
                CreateDefaultProfile(NewEmul, ProfilType.VICE_AUTOSTART_ORIGINAL)
                CreateDefaultProfile(NewEmul, ProfilType.VICE_AUTOSTART_TEMP)
                CreateDefaultProfile(NewEmul, ProfilType.VICE_ATTACH_DISC)
                CreateDefaultProfile(NewEmul, ProfilType.VICE_ATTACH_TAPE)
                CreateDefaultProfile(NewEmul, ProfilType.VICE_CARTRIDGE)
                CreateDefaultProfile(NewEmul, ProfilType.VICE_ATTACH_FLIPLIST)
            Case Emutype.HOXS
                NewEmul = CreateEmul(Emutype.HOXS, "HOXS64", "hoxs64.exe")
                CreateDefaultProfile(NewEmul, ProfilType.HOXS_AUTORUN)
                CreateDefaultProfile(NewEmul, ProfilType.HOXS_ATTACH)
            Case Emutype.EMU
                NewEmul = CreateEmul(Emutype.EMU, "EMU64", "emu64.exe")
                CreateDefaultProfile(NewEmul, ProfilType.EMU_AUTORUN)
                CreateDefaultProfile(NewEmul, ProfilType.EMU_ATTACH)
            Case Emutype.MICRO64
                NewEmul = CreateEmul(Emutype.MICRO64, "MICRO64", "micro64.exe")
                CreateDefaultProfile(NewEmul, ProfilType.MICRO_ATTACH)
            Case Emutype.DENISE
                NewEmul = CreateEmul(Emutype.DENISE, "DENISE", "Denise.exe")
                CreateDefaultProfile(NewEmul, ProfilType.DENISE_AUTORUN)
                CreateDefaultProfile(NewEmul, ProfilType.DENISE_ATTACH_DISC)
                CreateDefaultProfile(NewEmul, ProfilType.DENISE_ATTACH_TAPE)
            Case Emutype.OTHERS
                NewEmul = CreateEmul(Emutype.OTHERS, "Program", "Program.exe")
                CreateDefaultProfile(NewEmul, ProfilType.OTHERS_DEFAULT)
        End Select

        Return NewEmul
    End Function

    ''' <summary>
    ''' New emulators start enabled, with an empty profile dictionary and ID 0, which marks them for
    ''' an ID from AddEmulToCol.
    ''' </summary>
    Public Function CreateEmul(ByVal iType As Emutype, ByVal tName As String, ByVal tPath As String) As strEmu
        Dim NewEmul As New strEmu

        NewEmul.EmulType = iType
        NewEmul.Aktiv = True
        NewEmul.Name = tName
        NewEmul.Path = tPath
        NewEmul.Profils = New Dictionary(Of Integer, strProfile)

        Return NewEmul
    End Function

    ''' <summary>
    ''' The profile ID is one more than the highest existing ID, so an empty emulator gets 1, and
    ''' IDs 1, 2 and 5 lead to 6. Gaps left by deleted profiles are not reused.
    ''' </summary>
    Public Function AddProfil(ByRef Emul As strEmu, ByVal tProfil As String) As strProfile
        Dim NewProfil As New strProfile
        Dim ProfilID As Integer = 0

        'NextID
        For Each iProfil In Emul.Profils.Keys
            If Emul.Profils(iProfil).ID > ProfilID Then
                ProfilID = Emul.Profils(iProfil).ID
            End If
        Next
        ProfilID += 1


        With Emul
            NewProfil.Name = tProfil
            NewProfil.ID = ProfilID
            NewProfil.Aktiv = True
            NewProfil.Params = New Dictionary(Of Integer, strParam)

            .Profils.Add(ProfilID, NewProfil)


        End With

        Return NewProfil

    End Function

    ''' <summary>
    ''' Creates the profile and then adds each given parameter under its own ID. Two parameters with
    ''' the same ID would make Dictionary.Add throw.
    ''' </summary>
    Public Function AddProfil(ByRef Emul As strEmu, ByVal tProfil As String, ByVal Params() As strParam) As strProfile
        Dim NewProfil As strProfile
        Dim iPos As Integer

        NewProfil = AddProfil(Emul, tProfil)

        For iPos = 0 To Params.Length - 1
            NewProfil.Params.Add(Params(iPos).ID, Params(iPos))
        Next

        Return NewProfil

    End Function

    ''' <summary>
    ''' Maps each default profile kind to a display name and a fixed list of parameter strings, then
    ''' adds them to the emulator as a new profile. Doubled quotes in the literals become literal
    ''' quote characters. The &lt;$...$&gt; tokens stay in the parameter text as written. Each entry
    ''' carries its text, a Boolean and a sequential ID starting at 1.
    ''' </summary>
    Public Function CreateDefaultProfile(ByRef AktEmul As strEmu, ByVal DefaultID As ProfilType) As strProfile
        Dim NewProfil As strProfile
        Dim tProfilName As String
        Dim NewParams() As strParam

        Select Case DefaultID
            Case ProfilType.CCS_AUTORUN
                tProfilName = "Autorun"
                NewParams = {New strParam("""<$filepath$>,<$c64fileindex$>""", True, 1), _
                             New strParam("-autorun", True, 2), _
                             New strParam("-fastload", True, 3), _
                             New strParam("-manualrun", False, 4), _
                             New strParam("-normalload", False, 5), _
                             New strParam("-window", True, 6)}

            Case ProfilType.CCS_ATTACH
                tProfilName = "Attach"
                NewParams = {New strParam("""<$filepath$>""", True, 1), _
                             New strParam("-fastload", True, 2), _
                             New strParam("-manualrun", True, 3), _
                             New strParam("-window", True, 4)}

            Case ProfilType.VICE_AUTOSTART_ORIGINAL
                tProfilName = "Autostart (original file)"
                ' The file path and the C64 file name are joined by a colon inside one quoted
                ' argument.
                NewParams = {New strParam("-autostart ""<$filepath$>:<$c64filename$>""", True, 1), _
                                        New strParam("-fullscreen", False, 2), _
                                        New strParam("-VICIIdsize", True, 3)}

            Case ProfilType.VICE_AUTOSTART_TEMP
                tProfilName = "Autostart disc (temporary file)"
                NewParams = {New strParam("-autostart ""<$filepath$>""", True, 1), _
                                        New strParam("-fullscreen", False, 2), _
                                        New strParam("<$UseTempFile$>", True, 3), _
                                        New strParam("-VICIIdsize", True, 4)}

            Case ProfilType.VICE_ATTACH_DISC
                tProfilName = "Attach Disc"
                NewParams = {New strParam("-8 ""<$filepath$>""", True, 1), _
                             New strParam("-fullscreen", False, 2), _
                             New strParam("-VICIIdsize", True, 3)}

            Case ProfilType.VICE_ATTACH_TAPE
                tProfilName = "Attach Tape"
                NewParams = {New strParam("-1 ""<$filepath$>""", True, 1), _
                             New strParam("-fullscreen", False, 2), _
                             New strParam("-VICIIdsize", True, 3)}

            Case ProfilType.VICE_CARTRIDGE
                tProfilName = "Attach Cartridge"
                NewParams = {New strParam("-cartcrt ""<$filepath$>""", True, 1), _
                             New strParam("-fullscreen", False, 2), _
                             New strParam("-VICIIdsize", True, 3)}

            Case ProfilType.VICE_ATTACH_FLIPLIST
                tProfilName = "Attach Flip list"
                NewParams = {New strParam("-flipname ""<$filepath$>""", True, 1), _
                             New strParam("-fullscreen", False, 2), _
                             New strParam("-VICIIdsize", True, 3)}

            Case ProfilType.HOXS_AUTORUN
                tProfilName = "Autoload"
                ' The placeholder token in this string is spelled in mixed case. Matching in
                ' SearchProfil upper-cases both sides, so the case does not matter there.
                NewParams = {New strParam("-autoload ""<$filepath$>"" @<$C64FileIndex$>""", True, 1)}

            Case ProfilType.HOXS_ATTACH
                tProfilName = "Attach"
                NewParams = {New strParam("-mountdisk ""<$filepath$>""", True, 1)}

            Case ProfilType.EMU_AUTORUN
                tProfilName = "Autoload"
                NewParams = {New strParam("""<$filepath$>"" <$C64fileindex$>", True, 1), _
                             New strParam("-nokernal", False, 2)}


            Case ProfilType.EMU_ATTACH
                tProfilName = "Mount Disc"
                NewParams = {New strParam("""<$filepath$>""", True, 1), _
                            New strParam("-diskmount", True, 2)}


            Case ProfilType.MICRO_ATTACH
                tProfilName = "Link file"
                NewParams = {New strParam("+link ""<$filepath$>""", True, 1)}


            Case ProfilType.DENISE_AUTORUN
                tProfilName = "Autorun"
                NewParams = {New strParam("""<$filepath$>:<$C64FileIndex$>""", True, 1)}

            Case ProfilType.DENISE_ATTACH_DISC
                tProfilName = "Attach Disc"
                NewParams = {New strParam("-attach8 ""<$filepath$>""", True, 1)}

            Case ProfilType.DENISE_ATTACH_TAPE
                tProfilName = "Attach Tape"
                NewParams = {New strParam("-attach1 ""<$filepath$>""", True, 1)}

            Case ProfilType.OTHERS_DEFAULT
                tProfilName = "Open"
                NewParams = {New strParam("""<$filepath$>""", True, 1)}
        End Select

        NewProfil = AddProfil(AktEmul, tProfilName, NewParams)
        Return NewProfil

    End Function

    ''' <summary>
    ''' Sets up a default OTHERS emulator under the text-viewer name, registers it to get an ID, and
    ''' points the three text types at it. The start parameter uses profile 1 because the OTHERS
    ''' default has exactly one profile, which AddProfil numbers 1 in a fresh emulator.
    ''' </summary>
    Public Sub CreateNotepadAndSetProfil()
        Dim pParam As String
        Dim pEmul As strEmu = CreateDefaultEmu(Emutype.OTHERS)

        pEmul.Name = "Notepad"
        pEmul.Path = "Notepad.exe"

        AddEmulToCol(gEmulList, pEmul)
        pParam = CreateStartParam(Emutype.OTHERS, pEmul.ID, 1)

        With FileTypes
            .GetFileProperty(FileType.TXT).StartProgram = pParam
            .GetFileProperty(FileType.NFO).StartProgram = pParam
            .GetFileProperty(FileType.DIZ).StartProgram = pParam
        End With

    End Sub

    ''' <summary>
    ''' Creates a tune-player entry with a single "Play tune" profile. When tName is empty, the name
    ''' is taken from the executable's file name. When the name is "Sidplay3", an existing list
    ''' entry with that exact name is returned instead, so the bundled player is not added twice.
    ''' </summary>
    Public Function CreateDefaultSidplayer(ByVal tFilepath As String, ByVal tName As String, _
                                            ByVal fAddToCol As Boolean) As strEmu

        Dim NewSidplayer As strEmu = CreateEmul(Emutype.SIDPLAYER, tName, tFilepath)
        If tName = "" Then
            NewSidplayer.Name = GetOnlyFileName(GetFileName(tFilepath))
        End If

        If tName = "Sidplay3" Then
            For Each eEmu In gEmulList.Values
                If eEmu.Name = tName Then
                    Return eEmu
                End If
            Next
        End If


        Dim NewParams() As strParam

        ' The command line depends only on the executable's file name. Every type except Vsid
        ' takes the path first and the tune index after "-o"; Vsid takes the index after "-tune"
        ' and the path last.
        Select Case GetSidplayerTyp(tFilepath)
            Case Sidplayer.Sidplay2, Sidplayer.Sidplayfp, Sidplayer.Sidplay3, Sidplayer.Tools_Sidplay3, Sidplayer.Unknown
                NewParams = {New strParam("""<$filepath$>"" -o<$C64FileIndex$>", True, 1)}

            Case Sidplayer.Vsid
                NewParams = {New strParam("<$VSID_Console$> -tune <$C64FileIndex$> ""<$filepath$>""", True, 1)}
        End Select

        Dim NewProfil As strProfile = AddProfil(NewSidplayer, "Play tune", NewParams)
        ' Only registered players can become the SID start program, and an existing SID assignment
        ' is never replaced here.
        If fAddToCol Then
            AddEmulToCol(gEmulList, NewSidplayer)
            With FileTypes.GetFileProperty(FileType.SID)
                If .StartProgram = "" Then
                    .StartProgram = CreateStartParam(Emutype.SIDPLAYER, NewSidplayer.ID, NewProfil.ID)
                End If
            End With

        End If
        Return NewSidplayer

    End Function

    ''' <summary>
    ''' Classifies a tune player by its upper-cased file name. Most checks are prefix matches, so
    ''' "SIDPLAY2W.EXE" counts as Sidplay2. Sidplay3 needs the exact name "SIDPLAY3.EXE" and becomes
    ''' Tools_Sidplay3 when its folder equals the tool player's folder, compared without regard to
    ''' case.
    ''' </summary>
    Public Function GetSidplayerTyp(ByVal tPath As String) As Sidplayer
        Dim tFilename As String = modMain.GetFileName(tPath).ToUpper

        If tFilename.StartsWith("SIDPLAY2") Then Return Sidplayer.Sidplay2
        If tFilename = "SIDPLAY3.EXE" Then
            If modMain.ExtractDir(tPath).ToUpper = modMain.ExtractDir(modMain.ToolSidplayerPath).ToUpper Then Return Sidplayer.Tools_Sidplay3
            Return Sidplayer.Sidplay3
        End If
        If tFilename.StartsWith("SIDPLAYFP") Then Return Sidplayer.Sidplayfp
        If tFilename.StartsWith("VSID") Then Return Sidplayer.Vsid
        Return Sidplayer.Unknown
    End Function

    ''' <summary>
    ''' Registers the bundled tune player only when ExistSidplay3 reports it present. The "Sidplay3"
    ''' name lets CreateDefaultSidplayer return the existing entry on repeated calls.
    ''' </summary>
    Public Sub CheckExistToolSidplay3()

        If ExistSidplay3() Then
            CreateDefaultSidplayer(modMain.ToolSidplayerPath, "Sidplay3", True)
        End If

    End Sub

    ''' <summary>
    ''' Builds a parameter with the next free ID, which is the highest existing ID plus one, or 1
    ''' for an empty profile. It does not add the parameter to the profile; the caller has to do
    ''' that.
    ''' </summary>
    Public Function CreateParam(ByRef AktProfil As strProfile, ByVal Param As String) As strParam
        Dim NewParam As New strParam
        Dim ParamID As Integer = 0

        'Next-ID
        For Each iParam In AktProfil.Params.Keys
            If AktProfil.Params(iParam).ID > ParamID Then
                ParamID = AktProfil.Params(iParam).ID
            End If
        Next
        ParamID += 1

        NewParam.ID = ParamID
        NewParam.Param = Param
        NewParam.Aktiv = True

        Return NewParam

    End Function

    ''' <summary>
    ''' Compares the parameter text exactly and with case. It shows a message box on the first
    ''' duplicate found and then returns True.
    ''' </summary>
    Public Function ExistParam(ByVal AktProfil As strProfile, ByVal Param As String) As Boolean

        For Each iParam In AktProfil.Params.Keys()
            If AktProfil.Params(iParam).Param = Param Then
                MsgBox(modLanguage.TranslateText("Dieser Parameter besteht schon!"), MsgBoxStyle.Information)
                Return True

            End If
        Next
        Return False

    End Function

    ''' <summary>
    ''' Formats a size for display. 1048576 and more is shown in megabytes, with fewer decimals as
    ''' the number grows: 2,500,000 gives "2.38 MB" and 150,000,000 gives "143 MB". From 65536 up it
    ''' is shown in kilobytes, so 200,000 gives "195.3 KB". The backslashes make M and B literal
    ''' characters in the format string.
    ''' </summary>
    Public Function GetFileSize(ByVal Value As Long, ByVal ActType As FileType) As String
        Dim mRet As String
        Dim tMB As Double

        Select Case Value
            Case Is >= 1048576       'MB
                tMB = Value / 1048576
                If tMB < 10 Then
                    mRet = Format(tMB, "0.00 \MB")
                ElseIf tMB < 100 Then
                    mRet = Format(tMB, "0.0 \MB")
                Else
                    mRet = Format(Fix(tMB), "0 \MB")
                End If

            Case Is >= 65536         'KB
                mRet = Format(Value / 1024, "0.0 \KB")
            Case Else
                ' Below 65536, a value for one of these disk or archive types is treated as a
                ' block count and returned straight away: 1 gives "1 Block" and 664 gives "664
                ' Blocks".
                Select Case ActType
                    Case FileType.D64, FileType.D71, FileType.T64, FileType.PRG, FileType.P00, _
                         FileType.G64, FileType.CRT, FileType.D81, FileType.LNX, FileType.Z64, _
                         FileType.NIB, FileType.SFX, FileType.SDA, FileType.ARC
                        If Value = 1 Then
                            Return Value & " Block"
                        Else
                            Return Value & " Blocks"
                        End If
                    Case FileType.TAP, FileType.TXT, FileType.PDF, FileType.GZ, FileType.LHA
                        'No Info
                End Select
                ' Every other type under 65536 is shown as kilobytes from 32768 up, so 40,000
                ' gives "39.1 KB", and as bytes below that.
                If Value >= 32768 Then
                    mRet = Format(Value / 1024, "0.0 \KB")
                Else
                    mRet = Format(Value, "0") & " Byte"
                End If
        End Select

        Return mRet

    End Function

    ''' <summary>
    ''' Replaces the first two characters of the file name, the part number and "!", with the given
    ''' number, so "1!game" with 3 becomes "3!game". The file name needs at least two characters, or
    ''' Substring throws.
    ''' </summary>
    Public Function MakeZ64FileName(ByVal Z64FullPath As String, ByVal iZ64Number As Integer) As String
        Return iZ64Number.ToString & "!" & modMain.GetFileName(Z64FullPath).Substring(2)
    End Function

    Public Function IsDiscTyp(ByVal iType As FileType) As Boolean
        Return (iType = FileType.D64 OrElse _
           iType = FileType.D71 OrElse _
           iType = FileType.D81 OrElse _
           iType = FileType.G64 OrElse _
           iType = FileType.T64 OrElse _
           iType = FileType.LNX OrElse _
           iType = FileType.Z64 OrElse _
           iType = FileType.NIB OrElse _
           iType = FileType.SFX OrElse _
           iType = FileType.SDA OrElse _
           iType = FileType.ARC)
    End Function

    ''' <summary>
    ''' Reads the part number from the first character of the file name and checks that the other
    ''' three of parts 1 to 4 exist next to tPath. When the first character is not a digit, no check
    ''' runs and the result stays True. The message is shown only when a part is missing and
    ''' ShowErrorMsg is set.
    ''' </summary>
    Public Function CheckExistZ64Files(ByVal tPath As String, ByVal tZ64Filename As String, _
                                        ByVal ShowErrorMsg As Boolean) As Boolean
        Dim iRet As Boolean = True

        Dim tZ64Nr As Integer
        If Integer.TryParse(tZ64Filename.Substring(0, 1), tZ64Nr) Then
            Dim tOrgDir As String = ExtractDir(tPath)
            ' Drops the digit and the "!" to get the name that all four parts share.
            Dim tRumpfname As String = tZ64Filename.Substring(2)

            For i = 1 To 4
                If i <> tZ64Nr Then
                    Dim tDestFile As String = tOrgDir & i.ToString & "!" & tRumpfname
                    If Not File.Exists(tDestFile) Then
                        iRet = False
                        Exit For
                    End If
                End If
            Next
        End If

        If Not iRet Then
            If ShowErrorMsg Then
                MessageBox.Show("No 4 files: " & tPath, "DiskPacked ZipCode (4 file version)", _
                                MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If
        End If

        Return iRet
    End Function

    ''' <summary>
    ''' Builds the full path of part iZ64Number in the same folder as UnpackPath. QualifyPath is
    ''' applied only when there is a folder, so a bare file name gives a bare part name.
    ''' </summary>
    Public Function GetZ64FileNameInArchiv(ByVal UnpackPath As String, ByVal iZ64Number As Integer) As String
        Dim tOutput As String = modMain.ExtractDir(UnpackPath)
        If tOutput <> "" Then
            tOutput = QualifyPath(tOutput)
        End If
        Return tOutput & MakeZ64FileName(UnpackPath, iZ64Number)
    End Function

    ''' <summary>
    ''' Finds a profile of the given emulator type in which every ";"-separated search term,
    ''' upper-cased, appears inside some parameter, comparing without regard to case. The result is
    ''' "&lt;type number&gt;\&lt;emulator ID&gt;\&lt;profile ID&gt;"; for emulator 3 and profile 2
    ''' that is "&lt;type&gt;\3\2". It returns "" when no match is left.
    ''' </summary>
    Public Function SearchProfil(ByVal EmulCol As Dictionary(Of Integer, strEmu), _
                   ByVal iType As Emutype, ByVal tSearchParams As String) As String
        Dim EmuList() As String = Split(tSearchParams.ToUpper, ";")
        Dim tFounded As String = ""
        Dim iSucceed As Integer

        For Each iEmu In EmulCol.Keys
            If EmulCol(iEmu).EmulType = iType Then
                For Each iProfil In EmulCol(iEmu).Profils.Keys()
                    iSucceed = 0
                    For i = 0 To EmuList.Length - 1
                        tSearchParams = EmuList(i)

                        For Each iParam In EmulCol(iEmu).Profils(iProfil).Params.Keys()

                            If EmulCol(iEmu).Profils(iProfil).Params(iParam).Param.ToUpper.Contains(tSearchParams) Then
                                'Only one profil
                                If tFounded <> "" Then
                                    If tFounded <> CInt(iType).ToString & "\" & iEmu.ToString & "\" & iProfil.ToString Then
                                        Continue For
                                    End If
                                End If

                                iSucceed += 1
                                tFounded = CInt(iType).ToString & "\" & iEmu.ToString & "\" & iProfil.ToString
                                If iSucceed = EmuList.Length Then Return tFounded
                            End If
                        Next
                        ' A term that no parameter contains ends the check of this profile early.
                        If iSucceed = 0 Then Exit For
                    Next
                    'Next Profil
                Next
                'Next Emul
            End If
        Next
        ' iSucceed belongs to the last profile examined, so a final profile with no matches clears
        ' the result.
        If iSucceed = 0 Then
            tFounded = ""
        End If

        Return tFounded

    End Function

    ''' <summary>
    ''' Picks a default profile for the emulator type and writes profile keys into the StartProgram
    ''' of the C64 file types. Choose selects the search term by the numeric value of iType,
    ''' counting from 1. The lower-case "link" still matches "+link" because SearchProfil
    ''' upper-cases its terms. Types not listed below are left unchanged, while listed ones are
    ''' overwritten even with "" when nothing matches.
    ''' </summary>
    Public Sub SetProfilsToFileTyps(ByVal EmulCol As Dictionary(Of Integer, strEmu), ByVal iType As Emutype)

        Dim tVSTypProfil As String = SearchProfil(EmulCol, iType, CStr(Choose(iType, "AUTOSTART", "AUTORUN", "AUTOLOAD", "<$C64FILEINDEX$>", "link", "<$C64FILEINDEX$>")))

        For Each myFileTyp In FileTypes.Types
            Dim tType As FileType = myFileTyp.Value.Type

            Select Case tType
                ' These two disk types go to the VICE autostart profile when the chosen type is
                ' CCS, HOXS or EMU. For MICRO64 or OTHERS they are not changed.
                Case FileType.D71, FileType.D81
                    Select Case iType
                        Case Emutype.CCS, Emutype.HOXS, Emutype.EMU
                            myFileTyp.Value.StartProgram = SearchProfil(EmulCol, Emutype.VICE, "AUTOSTART")
                        Case Emutype.VICE, Emutype.DENISE
                            myFileTyp.Value.StartProgram = tVSTypProfil
                    End Select
                    'Attach Disc or Archiv
                Case FileType.D64, FileType.T64, FileType.PRG, FileType.P00, _
                                    FileType.TAP, FileType.G64, FileType.LNX, FileType.Z64, FileType.NIB, _
                                    FileType.SFX, FileType.SDA, FileType.ARC
                    myFileTyp.Value.StartProgram = tVSTypProfil
                ' Snapshot, state and flip-list types always point at one fixed emulator type's
                ' profile, whatever iType is.
                Case FileType.C64
                    myFileTyp.Value.StartProgram = SearchProfil(EmulCol, Emutype.CCS, "AUTORUN")
                Case FileType.CRT
                    Select Case iType
                        Case Emutype.VICE
                            myFileTyp.Value.StartProgram = SearchProfil(EmulCol, Emutype.VICE, "CARTCRT")
                        Case Else
                            myFileTyp.Value.StartProgram = tVSTypProfil
                    End Select
                Case FileType.VSF
                    myFileTyp.Value.StartProgram = SearchProfil(EmulCol, Emutype.VICE, "AUTOSTART")
                Case FileType.VFL
                    myFileTyp.Value.StartProgram = SearchProfil(EmulCol, Emutype.VICE, "FLIPNAME")
            End Select
        Next

    End Sub

    ''' <summary>
    ''' Parses a string such as "-window=@=True@@@-fastload=@=False" into parameters. The IDs come
    ''' from the position in the string, counting from 1. Entries without exactly one "=@=" are
    ''' skipped and leave a gap in the IDs. An empty string gives an empty dictionary.
    ''' </summary>
    Public Function ReadParams(ByVal tOptions As String) As Dictionary(Of Integer, strParam)

        Dim ParamList() As String = Split(tOptions, modC64.DELMITER)
        Dim iRet As New Dictionary(Of Integer, strParam)


        If ParamList.Length > 0 Then
            For i = 0 To ParamList.Length - 1
                ' CBool below accepts "True" or "False" and numeric text; any other flag text
                ' throws InvalidCastException.
                Dim subParams() As String = Split(ParamList(i), modC64.DELMITER_ParamAktiv)
                If subParams.Length = 2 Then
                    'PackParams
                    Dim tParam As New strParam

                    '0: ID
                    tParam.ID = i + 1


                    '1: Param
                    tParam.Param = subParams(0)

                    '2: Aktiv
                    tParam.Aktiv = CBool(subParams(1))

                    'Zuweisen
                    iRet.Add(tParam.ID, tParam)
                End If
            Next

        End If
        Return iRet

    End Function

End Module
