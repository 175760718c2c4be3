''' <summary>
''' Enumerations shared by the forms, the import and the lists. Values marked as fixed are stored
''' in the database or the configuration, or used as indexes.
''' </summary>
Public Enum Emutype
    OTHERS = 0
    VICE = 1
    CCS = 2
    HOXS = 3
    EMU = 4
    MICRO64 = 5
    DENISE = 6
    SIDPLAYER = 7
    VID = 8
    TED = 9
End Enum

''' <summary>
''' No member sets a value, so they count up from CCS_AUTORUN = 0 to OTHERS_DEFAULT = 16, and
''' inserting a member shifts every one after it.
''' </summary>
Public Enum ProfilType
    CCS_AUTORUN
    CCS_ATTACH
    VICE_AUTOSTART_ORIGINAL
    VICE_AUTOSTART_TEMP
    VICE_ATTACH_DISC
    VICE_ATTACH_TAPE
    VICE_CARTRIDGE
    VICE_ATTACH_FLIPLIST
    HOXS_AUTORUN
    HOXS_ATTACH
    EMU_AUTORUN
    EMU_ATTACH
    MICRO_ATTACH
    DENISE_AUTORUN
    DENISE_ATTACH_DISC
    DENISE_ATTACH_TAPE
    OTHERS_DEFAULT
End Enum

Public Enum Sidplayer
    Unknown
    Sidplay2
    Sidplay3
    Sidplayfp
    Vsid
    Tools_Sidplay3
End Enum

Public Enum ImportMessageTyp
    Msg_Text
    Msg_Error
    Msg_File
    Msg_File_Deleted
    Msg_File_NewPath
    Msg_File_NoChange
    Msg_File_NotFound
    Msg_File_UpdateInfo
    Msg_MsgBox_OK
    Msg_MsgBox_OKCancel
    Msg_MsgBox_YesNoCancel
    Msg_Path
    Msg_Prog_Start
    Msg_Prog_Value
    Msg_SetStatusBar
    Msg_Unzip_Start
    Msg_Unzip_Value
End Enum

''' <summary>
''' The unpack message of CreateImageAndFileInfo comes as a text message.
''' </summary>
Friend Enum MsgTyp
    ''' <summary>
    ''' Its value is 0, the same as Msg_Text, so after conversion the two cannot be told apart.
    ''' </summary>
    FileUnpackStart = ImportMessageTyp.Msg_Text
End Enum

''' <summary>
''' Each member is its own bit, so options combine with Or; CheckExtensions Or NoDateCheck gives 20.
''' </summary>
<Flags()> Public Enum ImportMods
    RefreshExistingFiles = 1
    RefreshExistingZIPFiles = 2
    CheckExtensions = 4
    NoDBCheck = 8
    NoDateCheck = 16
    AddAllFileTypes = 32
    DoNotImportAllByte00Units = 64
    FirstFileImport = 128
    LastFileImport = 256
End Enum

<Flags()> Public Enum ResultMods
    ''' <summary>
    ''' With the value 0 this member has no bit, so test it by equality: a result And
    ''' Result_NoChange is always 0.
    ''' </summary>
    Result_NoChange = 0
    Result_MainFilesImported = 1
    Result_C64FilesImported = 2
    Result_MainFileDeleted = 4
    Result_C64FileDeleted = 8
    Result_MainFileUpdated = 16
    Result_C64FileUpdated = 32
    Result_Error = 64
    Result_MainfilesUpdated = 128
    Result_C64FilesDeleted = 256
    Result_C64FilesSizeOnlyUpdated = 512
End Enum

<Flags()> Public Enum SelectedLists
    ''' <summary>
    ''' As with Result_NoChange, compare NoneSelected by equality, not with And.
    ''' </summary>
    NoneSelected = 0
    MainFiles = 1
    C64Files = 2
    ChronicFiles = 4
    PreviewList = 8
End Enum

''' <summary>
''' Numbering starts at 1, so an unset DeleteModes variable holds 0, which no member names.
''' </summary>
Public Enum DeleteModes
    DeleteFromDB = 1
    DeleteFromDBandPC = 2
    Undefined = 3
    CancelAll = 4
End Enum

Public Enum WelcomeOptions
    NewDB
    ImportFile
    ImportFolder
End Enum

Public Enum Options
    DB
    Emul
    Main
    Miscellaneous
    Lang
    Preview
    Filter
End Enum

''' <summary>
''' The values are neither consecutive nor bits, so loop over them by name, not by range.
''' </summary>
Public Enum TableStates
    CHANGED = -2
    START = 1
    LIMITEDLOADED = 2
    FULLLOADED = 8
End Enum

Public Enum HiddenMode
    None = 0
    Allways = 1
    Currently = 2
End Enum

''' <summary>
''' Index into FilterCompare.
''' </summary>
Friend Enum FilterCondition
    ''' <summary>
    ''' No member names indexes 2 and 3 of FilterCompare.
    ''' </summary>
    Gleich = 0
    Groesser = 1
    Kleiner = 4
    Nichtgleich = 5
    Enthalten = 6
End Enum

''' <summary>
''' The bits match MainFiles, C64Files and ChronicFiles in SelectedLists.
''' </summary>
<Flags()> Friend Enum Section
    MainList = 1
    C64List = 2
    ChronicList = 4
End Enum
