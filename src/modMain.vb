' Starts the program and holds its settings model and file helpers. Main runs in a fixed order. It
' registers every setting with a default through AddDefault, then loads the XML config file; if
' that file is missing, it loads an older ini file found next to the program or through the
' install folder in the registry. It then upgrades file-type import flags by stored version,
' clamps out-of-range values, checks file-type start programs against the emulator list, picks a
' font and language, seeds default filters and runs frmMain. Defaults must exist before reading,
' because the Main section reader only fills keys already registered. SaveXMlFile writes the
' sections in the same order that ReadXMlFile walks them.
Imports System.IO
Imports System.Xml
Imports System.Windows.Forms
Imports System.Globalization
Imports Microsoft.Win32

Module modMain

#Region "Constant Values "

    ''' <summary>
    ''' Fallback for the C64Font setting when no installed font family carries the configured name;
    ''' CBMFont below is that setting's default.
    ''' </summary>
    Public Const DefFont As String = "Microsoft Sans Serif"
    Public Const CBMFont As String = "CBM"
    Public Const EXE_7z As String = "7z.exe"
    Public Const NOTEPAD As String = "Notepad.exe"
    ''' <summary>
    ''' Put in front of a GetViewText name, this makes a second config key per view, e.g.
    ''' "Active_Mainlist" beside "Mainlist".
    ''' </summary>
    Public Const ACTIVE_Text As String = "Active_"
    Public Const TEMP_DIR As String = "Archiv-Temp"

    ''' <summary>
    ''' Set in Main from the ToolPath setting; ExistSidplay3 tests whether this file exists, and
    ''' Main passes it to CreateDefaultSidplayer.
    ''' </summary>
    Public ToolSidplayerPath As String
    Public Const FONT_MINSIZE As Integer = 6 'min FontSize
    ''' <summary>
    ''' These icon indexes are assigned in Main right after the file types are known, so they follow
    ''' the file-type icons in sequence.
    ''' </summary>
    Public ICON_C64 As Integer
    Public ICON_Error As Integer
    Public ICON_Time As Integer

    Public Const NOFILTER As String = "NoFilter"
    ''' <summary>
    ''' Same strings as the entries of FilterJoins; ReadXMlFile checks a loaded condition's Join
    ''' against that array and ReadIniFile assigns these constants directly.
    ''' </summary>
    Public Const JOIN_OR As String = "or"
    Public Const JOIN_AND As String = "and"
    ''' <summary>
    ''' Matches the last entry of FilterCompare.
    ''' </summary>
    Public Const COMPARE_LIKE As String = "()"
    Public Const FILTERFIELD_FILETYPE As String = "iFiletype"

    Public Const TYPE_Z64 As String = "DiskPacked ZipCode (4 file version)"
    '0  int;  1str;   2date;  3 Parameter list , 4 Parameter string,  5 filter,  6 ImageLink,  7 Favorites/days  8 excludortdirCount 9  excludevorD64count  10 minimum fieldcount
    Public ParamsList As Dictionary(Of String, SortedList)

    Public Const INDEX_FAVORITES_NEWFILES As Integer = 6

    Public FilterJoins() As String = {"and", "or"}
    ''' <summary>
    ''' ReadIniFile picks the comparison by using a FilterCondition value as an index into this
    ''' array, so reordering it changes how converted ini filters compare.
    ''' </summary>
    Public FilterCompare() As String = {"=", ">", ">=", "<=", "<", "<>", "()"}
    ''' <summary>
    ''' FilterFieldsText and FilterFieldsDBFields are parallel by index, so the display text at
    ''' position i belongs to the database field at the same position; keep both the same length and
    ''' order.
    ''' </summary>
    Public FilterFieldsText() As String = {"Filetyp", "Disk, Tape,...", "Dateipfad", "Archivpfad", "C64-Datei", "Größe", "Image", "C64-Dateityp"}
    ''' <summary>
    ''' ReadXMlFile drops any loaded condition whose Field is not one of these names.
    ''' </summary>
    Public FilterFieldsDBFields() As String = {"iFiletype", "tFilename", "tPath", "tUnpackpath", "tProgram", "iSize", "tImage", "tExtension"}
    Public FileTypes As New modC64.FileExtension
    ''' <summary>
    ''' Index 0, 1 and 2 stand for MainList, C64FileList and ChronicList in both ReadXMlFile and
    ''' SaveXMlFile, and this is also the order ReadXMlFile expects the lists in the Lists section.
    ''' </summary>
    Public ListNames() As String = {"MainList", "C64List", "ChronicList"}
    ''' <summary>
    ''' Main builds the default SearchControls value from this array, moving the entry at index 6 to
    ''' the front.
    ''' </summary>
    Public SearchDefControls() As String = {"C64", "MainFile", "Image", "Path", "FileTypes", "Filter", "Favorites"}

#End Region

#Region "Configuration read and save "
    ''' <summary>
    ''' Resolved against the AppPath setting for both reading and saving, so the config lives beside
    ''' the executable.
    ''' </summary>
    Private Const ConfigFilename As String = "C64-Archiv.cfg"
    ''' <summary>
    ''' Used as the caption of the message shown when the configured language file is missing.
    ''' </summary>
    Public AppName As String = "C64-Archiv " & Application.ProductVersion
    ''' <summary>
    ''' Holds all settings of the program
    ''' </summary>
    ''' <remarks></remarks>

    Public Config As New ProgConfig() 'Contains all Settings and program Options
    ''' <summary>
    ''' Set in Main just before ReadIniFile runs; GetString reads every ini value from this path.
    ''' </summary>
    Private tOldIniPath As String           'Path to the old ini file

#End Region

    Public Const MaxZipStreamSize As Integer = 1500000000

    ''' <summary>
    ''' Settings live in a case-insensitive dictionary of SaveItem, alongside collections that the
    ''' readers fill and SaveXMlFile writes. Enumerating a ProgConfig yields the SaveItem values,
    ''' which is how SaveXMlFile finds the entries of the Main section.
    ''' </summary>
    Public Class ProgConfig
        Implements IEnumerable
        Public Databases As New SortedList
        Public Filters As New SortedList    'Contains Conditions for filtering data
        ''' <summary>
        ''' Folder paths in the order they were read; the first ini Dialog entry is also copied to
        ''' ImportFolder.
        ''' </summary>
        Public Folders As New ArrayList

        Public MainList As New Dictionary(Of String, SQLDataGrid.SqlField)    'contains fields and visibility of Mainlist
        Public C64FileList As New Dictionary(Of String, SQLDataGrid.SqlField)  'contains fields and visibility of C64-FileList
        Public ChronicList As New Dictionary(Of String, SQLDataGrid.SqlField)    'contains fields and visibility of Chronic-List
        ''' <summary>
        ''' Keyed by the Name attribute of each Window element; ReadXMlFile adds with Add, so a
        ''' repeated name raises and ends the read.
        ''' </summary>
        Public Windows As New Dictionary(Of String, WindowPos)  'Holds information about position and size of forms
        Private mColConfig As New ConfigValues
        Private mfInRead As Boolean
        Private mfChanged As Boolean = False

        Private Class ConfigValues
            Inherits Dictionary(Of String, SaveItem)
            Public Sub New()
                ' OrdinalIgnoreCase is why Main can use "C64FONT" for the key registered as
                ' "C64Font".
                MyBase.New(StringComparer.OrdinalIgnoreCase)
            End Sub

        End Class

        ''' <summary>
        ''' The getter has no other return, so an unregistered key yields Nothing and a chained
        ''' .Value fails; ReadXMlFile checks ExistKey before assigning for that reason.
        ''' </summary>
        Default Public ReadOnly Property Item(ByVal Key As String) As SaveItem
            Get
                If mColConfig.ContainsKey(Key) Then Return mColConfig.Item(Key)
            End Get
        End Property

        ''' <summary>
        ''' The starting text is DefaultValue.ToString, e.g. False becomes "False" and 500 becomes
        ''' "500". The original object is kept so SaveXMlFile can tell booleans apart.
        ''' Dictionary.Add raises on a key already registered, so each key is added once. With
        ''' SaveValue False, the entry stays in memory but is not written.
        ''' </summary>
        Public Function AddDefault(ByVal Key As String, ByVal DefaultValue As Object, Optional ByVal SaveValue As Boolean = True) As SaveItem
            Dim oCI As New SaveItem
            With oCI
                .Key = Key
                .Value = DefaultValue.ToString
                .DefaultValue = DefaultValue
                .SaveValue = SaveValue
                ' Assigning .Value above sets the changed flag, so it is cleared last; a fresh
                ' default then counts as unchanged.
                .Changed = False
            End With
            mColConfig.Add(Key, oCI)
            Return oCI
        End Function

        Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
            Return mColConfig.Values.GetEnumerator
        End Function

        Public Function ExistKey(ByVal Key As String) As Boolean
            Return mColConfig.ContainsKey(Key)
        End Function

        Public Sub Dispose()
            mColConfig = Nothing
        End Sub

    End Class

    ''' <summary>
    ''' One named setting, kept as text plus the typed default it started from; Value is the text
    ''' that ReadXMlFile and SaveXMlFile exchange.
    ''' </summary>
    <System.ComponentModel.DefaultProperty("Value")> _
    Public Class SaveItem
        Public Section As ConfigSections
        Public Key As String
        Public SaveValue As Boolean
        Private mfChanged As Boolean
        Private mvDefaultValue As Object
        Private mValue As String

        Public Sub New()

        End Sub
        ''' <summary>
        ''' Value arrives as Object and is converted to text when assigned to the String property;
        ''' because it goes through the setter, an item built this way starts as changed.
        ''' </summary>
        Public Sub New(ByVal Section As ConfigSections, ByVal Key As String, ByVal Value As Object)
            Me.Section = Section
            Me.Key = Key
            Me.Value = Value
        End Sub

        Public Property DefaultValue() As Object
            Get
                Return mvDefaultValue
            End Get
            Set(ByVal Value As Object)
                mvDefaultValue = Value
            End Set
        End Property
        Friend Property Changed() As Boolean
            Get
                Return mfChanged
            End Get
            Set(ByVal Value As Boolean)
                mfChanged = Value
            End Set
        End Property

        ''' <summary>
        ''' Any assignment marks the item changed, even when the text is the same.
        ''' </summary>
        Public Property Value() As String
            Get
                Return mValue
            End Get
            Set(ByVal newValue As String)
                mfChanged = True
                mValue = newValue
            End Set
        End Property

    End Class

    ''' <summary>
    ''' Each member's number is its index in XMLSections. SaveXMlFile compares its loop index with
    ''' these members, and ReadXMlFile indexes XMLSections with them, so both lists must stay in
    ''' step.
    ''' </summary>
    Public Enum ConfigSections
        SECTION_DATABASES = 0
        SECTION_FILETYPES = 1
        SECTION_FOLDERS = 2
        SECTION_MAIN = 3
        SECTION_LISTS = 4
        SECTION_PROGRAMS = 5
        SECTION_FILTER = 6
        SECTION_WINDOWS = 7
    End Enum
    ''' <summary>
    ''' Both the order SaveXMlFile writes sections in and the order ReadXMlFile looks for them.
    ''' </summary>
    Public XMLSections() As String = {"Databases", "Filetypes", "Folders", "Main", "Lists", "Programs", "Filters", "Windows"}

    ''' <summary>
    ''' Size and place of a form, kept for saving and restoring. Bounds is a field, so the X, Y,
    ''' Width and Height setters change that Rectangle in place rather than a copy.
    ''' </summary>
    Public Class WindowPos
        Public State As FormWindowState = FormWindowState.Normal
        Public Bounds As Rectangle = Rectangle.Empty
        Public Property X() As Integer
            Get
                Return Bounds.X
            End Get
            Set(ByVal Value As Integer)
                Bounds.X = Value
            End Set
        End Property
        Public Property Y() As Integer
            Get
                Return Bounds.Y
            End Get
            Set(ByVal Value As Integer)
                Bounds.Y = Value
            End Set
        End Property
        Public Property Width() As Integer
            Get
                Return Bounds.Width
            End Get
            Set(ByVal Value As Integer)
                Bounds.Width = Value
            End Set
        End Property
        Public Property Height() As Integer
            Get
                Return Bounds.Height
            End Get
            Set(ByVal Value As Integer)
                Bounds.Height = Value
            End Set
        End Property
        Public Property Location() As Point
            Get
                Return Bounds.Location
            End Get
            Set(ByVal Value As Point)
                Bounds.Location = Value
            End Set
        End Property
        Public Property Size() As Size
            Get
                Return Bounds.Size
            End Get
            Set(ByVal Value As Size)
                Bounds.Size = Value
            End Set
        End Property

        Public Sub New()
        End Sub
        Public Sub New(ByVal ActForm As Form)
            Me.New(ActForm, True)
        End Sub

        ''' <summary>
        ''' Captures the form's current state first, then optionally enlarges sizable forms to
        ''' nearly fill the screen, centres the result and applies it at once.
        ''' </summary>
        Public Sub New(ByVal ActForm As Form, ByVal Maximize As Boolean)
            SavePos(ActForm)
            Dim rcScreen As Rectangle
            ' With no active form, or one without a name, the primary screen is used; otherwise
            ' the screen showing the active form.
            If Form.ActiveForm Is Nothing OrElse Form.ActiveForm.Name = "" Then
                rcScreen = Screen.PrimaryScreen.Bounds
            Else
                rcScreen = Screen.FromControl(Form.ActiveForm).Bounds
            End If
            If Maximize Then
                Select Case ActForm.FormBorderStyle
                    Case FormBorderStyle.Sizable, FormBorderStyle.SizableToolWindow
                        ' On a 1920x1080 screen this gives 1900x1020.
                        Width = CInt(rcScreen.Width) - 20
                        Height = CInt(rcScreen.Height) - 60
                End Select
            End If
            ' Centring on the chosen screen: with a 1920x1080 screen at 0,0 and a 1900x1020
            ' window, X = (1920-1900)/2 = 10 and Y = (1080-1020)/2 = 30.
            X = CInt(rcScreen.X + (rcScreen.Width - Width) / 2)
            Y = CInt(rcScreen.Y + (rcScreen.Height - Height) / 2)
            SetPos(ActForm)
        End Sub
        ''' <summary>
        ''' For a minimized or maximized form RestoreBounds is stored, so the saved rectangle is
        ''' always the normal-state size and position.
        ''' </summary>
        Public Sub SavePos(ByVal Form As System.Windows.Forms.Form)
            State = Form.WindowState
            If State = FormWindowState.Normal Then
                Bounds = Form.Bounds
            Else
                Bounds = Form.RestoreBounds
            End If
        End Sub
        ''' <summary>
        ''' Applies the stored bounds after fitting them into the available area: the MDI parent's
        ''' client area for an MDI child, else the whole virtual screen across all monitors.
        ''' </summary>
        Public Sub SetPos(ByVal F As Form)
            ' Restore bounds stored in location property.
            Dim rc As Rectangle = Bounds
            Dim clientRect As Rectangle
            ' Limit the size of the form to the desktop working area.
            If F.IsMdiChild Then
                ' The MdiClient control of the parent supplies the area. If none is found,
                ' clientRect stays empty and the clamping block below is skipped.
                For Each Ctl As Control In F.MdiParent.Controls
                    If TypeOf Ctl Is MdiClient Then
                        clientRect = Ctl.ClientRectangle
                        Exit For
                    End If
                Next
            Else
                clientRect = SystemInformation.VirtualScreen
            End If
            If Not clientRect.IsEmpty Then
                ' Only sizable forms take the stored size, capped at the area's size; fixed-size
                ' forms keep their own size and only their position is fitted.
                Select Case F.FormBorderStyle
                    Case FormBorderStyle.Sizable, FormBorderStyle.SizableToolWindow
                        If rc.Width > clientRect.Width Then rc.Width = CInt(clientRect.Width)
                        If rc.Height > clientRect.Height Then rc.Height = CInt(clientRect.Height)
                    Case Else
                        rc.Size = F.Size
                End Select
                ' Right and bottom are fitted first, then left and top, so a window larger than
                ' the area keeps its top-left corner visible. Example: area 0,0 1000x800, window
                ' at 900,100 sized 300x200: its right edge is 1200, so X becomes 1000-300 = 700.
                If rc.Right > clientRect.Right Then rc.X = CInt(clientRect.Right) - rc.Width
                If rc.Bottom > clientRect.Bottom Then rc.Y = CInt(clientRect.Bottom) - rc.Height
                If rc.X < clientRect.X Then rc.X = CInt(clientRect.X)
                If rc.Y < clientRect.Y Then rc.Y = CInt(clientRect.Y)
            End If
            ' Fixed-size forms only get a new Location, so their design size is kept.
            Select Case F.FormBorderStyle
                Case FormBorderStyle.Sizable, FormBorderStyle.SizableToolWindow
                    F.Bounds = rc
                Case Else
                    F.Location = rc.Location
            End Select
            ' The window state comes last, so a maximized form restores to the bounds just set.
            F.WindowState = State
        End Sub


    End Class

    ''' <summary>
    ''' Main routine:  read config - check them - open main
    ''' </summary>
    ''' <remarks></remarks>
    <STAThread()> _
    Sub Main()
        ' Set when an installed font family has exactly the configured C64 font name.
        Dim bExist As Boolean
        Application.EnableVisualStyles()
        ' Any exception in setup shows one "Read-Config" message and skips the remaining steps;
        ' the Finally block still positions and runs frmMain.
        Try
            'Configure default setting
            Config.AddDefault("AppPath", QualifyPath(Application.StartupPath), False)
            Config.AddDefault("Version", "", True)
            ' Derived from AppPath, which QualifyPath ended with a separator, e.g. "C:\App\" gives
            ' "C:\App\Tools\".
            Config.AddDefault("ToolPath", Config.Item("AppPath").Value & "Tools\", False)
            ToolSidplayerPath = Config.Item("ToolPath").Value & "Sidplay3\Sidplay3.exe"
            Config.AddDefault("LanguagePath", Config.Item("AppPath").Value & "Lang\", False)
            ' "0" is a marker that the language was never chosen; it is replaced further down by a
            ' file picked from the system culture. An empty value means the built-in German texts.
            Config.AddDefault("LanguageFile", "0", True)
            Config.AddDefault("TempPath", "", True)
            Config.AddDefault("C64Font", CBMFont, True)
            Config.AddDefault("PreviewFontSize", "8", True)
            Config.AddDefault("PreviewForeColor", "-1", True)
            Config.AddDefault("PreviewBackColor", "-16776984", True)
            Config.AddDefault("FontButtonVisible", False, True)
            Config.AddDefault("FontMode", "0", True)
            Config.AddDefault("UseC64FontInList", True, True)



            Config.AddDefault("DBPath", "", True)
            Config.AddDefault("ImportFolder", Config.Item("AppPath").Value, True)
            Config.AddDefault("CopyExtractMoveFolder", Config.Item("AppPath").Value, True)

            Config.AddDefault("SearchCaseSensitive", False, True)
            Config.AddDefault("UseCacheLimit", True, True)
            Config.AddDefault("CacheLimit", "500", True)
            Config.AddDefault("DaysToRemember", "-100", True)
            ' Entries registered with SaveValue False, like this one, are not written by
            ' SaveXMlFile, so they start from the default on each run unless the XML file still
            ' holds them.
            Config.AddDefault("LastDBCompressed", "", False)
            Config.AddDefault("MaxEmuID", 0, True)
            Config.AddDefault("RefreshExistingFiles", False, True)
            Config.AddDefault("RefreshZipFiles", False, True)
            Config.AddDefault("MaxZipSize", "500", True)
            Config.AddDefault("UseSeven7zWrapper", True, True)
            Config.AddDefault("TransactionCount", 500, True)

            Config.AddDefault("AfterActionCloseForm", False, True)
            Config.AddDefault("DoppelClickStart", True, True)
            Config.AddDefault("DeleteMode", 1, False)
            Config.AddDefault("HideSideplayer", True, True)

            Config.AddDefault("GameBaseDB", "", True)
            Config.AddDefault("GBScreenshotPath", "", True)

            ' View settings are keyed by the text from GetViewText, so renaming a view text
            ' orphans its saved value.
            Config.AddDefault(GetViewText(View.Toolbar), 1, True)
            Config.AddDefault(GetViewText(View.Sidebar), 1, True)

            ' The visibility of the main list itself is not saved; its "Active_" key is.
            Config.AddDefault(GetViewText(View.Mainlist), 1, False)
            Config.AddDefault(ACTIVE_Text & GetViewText(View.Mainlist), 1, True)
            Config.AddDefault("MainListSort", "tFilename", True)
            Config.AddDefault("MainListSortOrder", "0", True)
            Config.AddDefault(GetViewText(View.C64list), 1, False)
            Config.AddDefault(ACTIVE_Text & GetViewText(View.C64list), 1, True)
            Config.AddDefault("C64FileListSort", "tProgram", True)
            Config.AddDefault("C64FileListSortOrder", "0", True)

            Config.AddDefault(GetViewText(View.Preview), 1, True)
            Config.AddDefault(ACTIVE_Text & GetViewText(View.Preview), 1, True)
            Config.AddDefault(GetViewText(View.Emulators), 1, True)
            Config.AddDefault(ACTIVE_Text & GetViewText(View.Emulators), 1, True)
            Config.AddDefault(GetViewText(View.Chronic), 1, True)
            Config.AddDefault(ACTIVE_Text & GetViewText(View.Chronic), 0, True)
            Config.AddDefault("ChronicListSort", "tsStarted", False)
            Config.AddDefault("ChronicListSortOrder", "1", False)

            Config.AddDefault(GetViewText(View.Category), 0, True)
            Config.AddDefault(ACTIVE_Text & GetViewText(View.Category), 0, False)

            Config.AddDefault(GetViewText(View.Filter), 1, True)
            Config.AddDefault(GetViewText(View.Filter) & "_Opened", 0, True)
            Config.AddDefault(GetViewText(View.Folder), 0, True)
            Config.AddDefault(GetViewText(View.Database), 1, True)

            Config.AddDefault("SplitPosSidebar", 135, True)
            Config.AddDefault("SplitPosMainLists", 200, True)
            Config.AddDefault("SplitOrientMainLists", CInt(Orientation.Horizontal), True)
            Config.AddDefault("SplitPosListsPreview", 900, True)
            Config.AddDefault("SplitPosPreview", 350, True)

            ' Puts the entry at index 6 first: the join gives
            ' "C64;MainFile;Image;Path;FileTypes;Filter;Favorites", removing ";Favorites" and
            ' prefixing "Favorites;" gives "Favorites;C64;MainFile;Image;Path;FileTypes;Filter".
            Config.AddDefault("SearchControls", SearchDefControls(6) & ";" & String.Join(";", SearchDefControls).Replace(";" & SearchDefControls(6), ""), True)
            Config.AddDefault("C64Search", "0", True)
            Config.AddDefault("MainFileSearch", "0", True)
            Config.AddDefault("ImageSearch", "0", True)
            Config.AddDefault("PathSearch", "0", True)

            Config.AddDefault("ParamColWidth", 600, True)
            'Read configuration file
            If FileExists(Config.Item("AppPath").Value & ConfigFilename) Then
                ' When the XML config exists, it is the only source and the ini fallback below is
                ' not tried.
                ReadXMlFile()
            Else
                ' The old ini file is looked for next to the program first.
                tOldIniPath = Config.Item("AppPath").Value & "C64-Archiv.ini"
                Dim bIniExist As Boolean = FileExists(tOldIniPath)
                Try

                    If bIniExist = False Then
                        ' Reads the install folder from the 32-bit view of the machine-wide
                        ' uninstall entry. A missing key or value raises inside this Try and is
                        ' ignored, which leaves bIniExist False.
                        Using baseclass = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry32)
                            Using uninstallKey = baseclass.OpenSubKey("SOFTWARE\Microsoft\Windows\CurrentVersion\Uninstall\{FFFC29C0-4D26-484E-A38C-B866BF9CDE0A}_is1", False)
                                Dim strData As String = uninstallKey.GetValue("Inno Setup: App Path").ToString
                                If strData <> "" Then
                                    tOldIniPath = QualifyPath(strData) & "C64-Archiv.ini"
                                    bIniExist = FileExists(tOldIniPath)
                                End If
                            End Using
                        End Using
                    End If
                Catch ex As Exception

                End Try
                If bIniExist Then
                    ' ReadIniFile fills gEmulList; only when it found emulators does
                    ' CreateNotepadAndSetProfil run.
                    ReadIniFile()
                    If gEmulList.Count > 0 Then CreateNotepadAndSetProfil()
                End If
            End If


            ' An empty Version skips all upgrades. That holds after a first start and after an ini
            ' import, since ReadIniFile does not store the version it reads.
            If Config.Item("Version").Value <> "" Then
                ' A plain string comparison, character by character: a stored "4.2.1" is below
                ' "4.3", "4.4" and "4.5", so all three upgrade blocks run for it.
                If Config.Item("Version").Value < "4.3" Then
                    FileTypes.GetFileProperty(modC64.FileType.GZ).Import = True
                    FileTypes.GetFileProperty(modC64.FileType.NIB).Import = True
                    FileTypes.GetFileProperty(modC64.FileType.LHA).Import = True
                End If

                If Config.Item("Version").Value < "4.4" Then
                    FileTypes.GetFileProperty(modC64.FileType.SFX).Import = True
                    FileTypes.GetFileProperty(modC64.FileType.SDA).Import = True
                    FileTypes.GetFileProperty(modC64.FileType.ARC).Import = True
                End If
                If Config.Item("Version").Value < "4.5" Then
                    FileTypes.GetFileProperty(modC64.FileType.ISO).Import = True
                    FileTypes.GetFileProperty(modC64.FileType.SID).Import = True
                    CheckExistToolSidplay3()
                End If


            End If

            ' Overwritten with the running version after the upgrades, so once the config is
            ' saved, each upgrade block runs only for configs from older versions.
            Config.Item("Version").Value = GetVersion()

            ' A font size outside 6 to 20 is reset to FONT_MINSIZE, i.e. "6", not to the
            ' registered default "8"; non-numeric text makes CInt raise and ends setup through the
            ' outer Catch.
            If CInt(Config.Item("PreviewFontSize").Value) < 6 OrElse CInt(Config.Item("PreviewFontSize").Value) > 20 Then Config.Item("PreviewFontSize").Value = FONT_MINSIZE.ToString
            ' A cache limit outside 200 to 5000 is reset to "500".
            If CInt(Config.Item("CacheLimit").Value) < 200 OrElse CInt(Config.Item("CacheLimit").Value) > 5000 Then Config.Item("CacheLimit").Value = "500"


            'Check if all programms exist in start-property
            For Each tItem As KeyValuePair(Of modC64.FileType, FileProperty) In FileTypes.Types
                ' A start program is stored as "type\emulator ID\profile ID" (see
                ' CreateStartParam). For "1\3\2", emulator 3 must be in gEmulList and have profile
                ' 2; otherwise the entry is cleared.
                Dim tStart() As String = Split(tItem.Value.StartProgram, "\")
                If tStart.Length = 3 Then
                    Dim iType As Integer = CInt(tStart(1))
                    If gEmulList.ContainsKey(iType) = False Then
                        tItem.Value.StartProgram = ""
                        'Emulator is missing
                    Else
                        Dim iProfil As Integer = CInt(tStart(2))
                        If gEmulList(iType).Profils.ContainsKey(iProfil) = False Then
                            'Profil is missing
                            tItem.Value.StartProgram = ""
                        End If
                    End If
                Else
                    Select Case tItem.Value.Type
                        ' Types without their own valid entry inherit the start program of D64,
                        ' and GZ and ISO inherit ZIP's, taking whatever value that type holds at
                        ' this point of the loop.
                        Case FileType.LNX, FileType.Z64, FileType.NIB, FileType.LHA, FileType.SFX, FileType.SDA, FileType.ARC
                            tItem.Value.StartProgram = FileTypes.GetFileProperty(FileType.D64).StartProgram

                        Case FileType.GZ, FileType.ISO
                            tItem.Value.StartProgram = FileTypes.GetFileProperty(FileType.ZIP).StartProgram
                        Case FileType.SID
                            ' SID gets no value here; a default player is created only when
                            ' emulators exist and the file at ToolSidplayerPath is present.
                            If gEmulList.Count > 0 AndAlso ExistSidplay3() Then CreateDefaultSidplayer(ToolSidplayerPath, "Sidplay3", True)
                        Case Else
                            tItem.Value.StartProgram = ""
                    End Select

                End If
            Next

            ' The extra icons follow the file-type icons: with 40 types, ICON_Error is 41,
            ' ICON_Time 42 and ICON_C64 43.
            ICON_Error = FileTypes.Types.Count + 1
            ICON_Time = ICON_Error + 1
            ICON_C64 = ICON_Time + 1

            If Config.Item("C64FONT").Value = "" Then Config.Item("C64FONT").Value = CBMFont
            ' Compares the setting with every installed family name; with no match, the setting
            ' falls back to DefFont.
            For Each FF As FontFamily In FontFamily.Families
                If FF.Name = Config.Item("C64FONT").Value Then bExist = True
            Next
            If bExist = False Then Config.Item("C64FONT").Value = DefFont

            ' A new language is picked when the marker "0" is still set, or when a named file is
            ' missing, in which case FileExistsMsg also shows a message; an empty value is kept as
            ' the built-in language.
            If Config.Item("LanguageFile").Value = "0" OrElse (Config.Item("LanguageFile").Value <> "" AndAlso FileExistsMsg(Config.Item("LanguagePath").Value & Config.Item("LanguageFile").Value, AppName) = False) Then
                Dim strLangFile As String
                ' The first two letters of the culture name decide, e.g. "fr-CA" gives "fr" and so
                ' "French.lng"; any culture not listed gets "English.lng".
                Select Case CultureInfo.CurrentCulture.Name.Substring(0, 2)
                    Case "de"
                        strLangFile = "" 'German is build in
                    Case "fr"
                        strLangFile = "French.lng" 'filetyp C64.exe,... sind nicht übersetzt
                    Case "it"
                        strLangFile = "Italian.lng" 'Language-Files must be in the Folder 'lang' 
                        'and named by the culture used in windows (not the language-files Info)
                    Case "es"
                        strLangFile = "Spanish.lng" 'filetyp C64.exe,... sind nicht übersetzt
                    Case "pl"
                        strLangFile = "Polish.lng" 'filetyp C64.exe,... sind nicht übersetzt
                    Case Else
                        strLangFile = "English.lng" 'C64files.inf is not translated
                End Select
                Config.Item("LanguageFile").Value = strLangFile

            End If
            ' Default filters are created only when no filter was loaded from either config
            ' source, with fixed IDs 1 to 4.
            If Config.Filters.Count = 0 Then
                Dim newFilter As clsFilter
                Dim newItem As clsFilterItem

                newFilter = New clsFilter("Disketten", 1)
                newItem = New clsFilterItem("", FILTERFIELD_FILETYPE, "=", FileType.D64.ToString)
                AddItemToFilter(newFilter, newItem)

                AddFilterToCol(Config.Filters, newFilter)

                newFilter = New clsFilter("Kassetten", 2)
                newItem = New clsFilterItem("", FILTERFIELD_FILETYPE, "=", FileType.TAP.ToString)
                AddItemToFilter(newFilter, newItem)

                AddFilterToCol(Config.Filters, newFilter)

                newFilter = New clsFilter("PRG + P00", 3)
                newItem = New clsFilterItem("", FILTERFIELD_FILETYPE, "=", FileType.PRG.ToString)
                AddItemToFilter(newFilter, newItem)
                ' The first condition of a filter has an empty join, and each later one is joined
                ' with "or", the form ReadXMlFile also expects.
                newItem = New clsFilterItem(JOIN_OR, FILTERFIELD_FILETYPE, "=", FileType.P00.ToString)
                AddItemToFilter(newFilter, newItem)

                AddFilterToCol(Config.Filters, newFilter)

                newFilter = New clsFilter("Bilder", 4)
                newItem = New clsFilterItem("", FILTERFIELD_FILETYPE, "=", FileType.BMP.ToString)
                AddItemToFilter(newFilter, newItem)
                newItem = New clsFilterItem(JOIN_OR, FILTERFIELD_FILETYPE, "=", FileType.GIF.ToString)
                AddItemToFilter(newFilter, newItem)
                newItem = New clsFilterItem(JOIN_OR, FILTERFIELD_FILETYPE, "=", FileType.JPG.ToString)
                AddItemToFilter(newFilter, newItem)
                newItem = New clsFilterItem(JOIN_OR, FILTERFIELD_FILETYPE, "=", FileType.PNG.ToString)
                AddItemToFilter(newFilter, newItem)
                newItem = New clsFilterItem(JOIN_OR, FILTERFIELD_FILETYPE, "=", FileType.TIFF.ToString)
                AddItemToFilter(newFilter, newItem)

                AddFilterToCol(Config.Filters, newFilter)

            End If

        Catch ex As Exception
            MsgBox("Read-Config: " & ex.Message)
        Finally
            ' Runs whether setup succeeded or not, so the main form always opens, with defaults
            ' for whatever could not be loaded.
            SetWindowPos(frmMain)
            Application.Run(frmMain)
        End Try

    End Sub

    ''' <summary>
    ''' Adds a filter keyed by its ID. An ID of 0 is replaced by the highest existing ID plus one,
    ''' e.g. with filters 1, 2 and 4 the new filter gets 5; an empty collection gives 1.
    ''' </summary>
    Public Sub AddFilterToCol(ByVal FilterCol As SortedList, ByVal NewEmul As clsFilter)
        If NewEmul.ID = 0 Then
            Dim i As Integer = 0
            For Each eKey As Integer In FilterCol.Keys
                If CType(FilterCol(eKey), clsFilter).ID > i Then i = CType(FilterCol(eKey), clsFilter).ID
            Next
            i += 1
            NewEmul.ID = i
        End If
        ' SortedList.Add raises if a filter with this ID is already present.
        FilterCol.Add(NewEmul.ID, NewEmul)

    End Sub

    ''' <summary>
    ''' Always renumbers the item to one more than the highest item ID in the filter, whatever ID it
    ''' carried, e.g. items 1 and 3 give 4 and an empty filter gives 1.
    ''' </summary>
    Public Sub AddItemToFilter(ByRef Filter As clsFilter, ByRef FilterItem As clsFilterItem)
        Dim iId As Integer = 0
        For Each tItem As KeyValuePair(Of Integer, clsFilterItem) In Filter.Items
            If tItem.Value.ID > iId Then iId = tItem.Value.ID
        Next
        iId += 1
        FilterItem.ID = iId
        Filter.Items.Add(iId, FilterItem)
    End Sub

#Region "Funktion von Global-Informations"
    ''' <summary>
    ''' CBool accepts "True"/"False" as well as numeric text, so settings stored as "1" or "0" read
    ''' as True or False; the key must be registered.
    ''' </summary>
    Public Function GetBoolConfig(ByVal ConfigName As String) As Boolean
        Return CBool(Config.Item(ConfigName).Value)
    End Function

    Public Function GetIntConfig(ByVal ConfigName As String) As Integer
        Return CInt(Config.Item(ConfigName).Value)
    End Function
    ''' <summary>
    ''' Creates string for execute programs with parameters
    ''' </summary>
    ''' <param name="sEmuType">Usually the programm is saved as string with the id & Emulname</param>
    ''' <param name="EmuID"></param>
    ''' <param name="ProfilID"></param>
    ''' <returns>String-value</returns>
    ''' <remarks></remarks>
    Public Function CreateStartParam(ByVal sEmuType As Emutype, ByVal EmuID As Integer, ByVal ProfilID As Integer) As String
        ' The enum joins the text as its number, so type 2, emulator 5 and profile 3 give "2\5\3",
        ' the form Main splits on "\" and checks.
        Return sEmuType & "\" & EmuID.ToString & "\" & ProfilID.ToString
    End Function

#End Region
    ''' <summary>
    ''' Tests for the file at ToolSidplayerPath, which Main derives from the ToolPath setting.
    ''' </summary>
    Friend Function ExistSidplay3() As Boolean
        Dim bRet As Boolean = FileExists(ToolSidplayerPath)
        Return bRet
    End Function
    Public Sub MakeDoubleBuffer(ByVal dgv As ScrollBar)
        ' DoubleBuffered is not public on controls, so it is set through reflection with NonPublic
        ' binding.
        dgv.GetType.GetProperty("DoubleBuffered", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).SetValue(dgv, True, Nothing)
    End Sub


#Region "Read and write ConfigFiles"
    ''' <summary>
    ''' Reads the XML config into Config, FileTypes and gEmulList. Sections are searched forward in
    ''' XMLSections order, and each is read through a subtree reader limited to that section.
    ''' Returns False after showing a message on any error; Main ignores the result and keeps
    ''' whatever was loaded up to the failure.
    ''' </summary>
    Private Function ReadXMlFile() As Boolean
        Dim iFolderCount As Integer
        Dim i As Integer = -1
        Dim sMsg As String = ""
        Dim settings As New XmlReaderSettings()
        Dim tEmul As strEmu
        Dim tProfil As strProfile
        Dim tParam As strParam
        Dim NewFilterItem As clsFilterItem
        Dim NewFilter As clsFilter

        settings.IgnoreWhitespace = True
        Try
            Using MyXmlReader As XmlReader = XmlReader.Create(Config.Item("AppPath").Value & ConfigFilename, settings)

                If Not MyXmlReader.EOF Then
                    For i = 0 To XMLSections.GetLength(0) - 1
                        ' ReadToFollowing only moves forward. If a section is missing, the reader
                        ' ends at EOF with an empty Name, Case Else leaves the loop, and every
                        ' later section is skipped too.
                        MyXmlReader.ReadToFollowing(XMLSections(i))
                        Select Case MyXmlReader.Name
                            Case XMLSections(ConfigSections.SECTION_DATABASES)
                                Dim reader As XmlReader = MyXmlReader.ReadSubtree
                                ' Consumes the Databases start element so the loop begins on the
                                ' first Database child; ReadElementString moves to the next
                                ' sibling each time.
                                reader.ReadStartElement()
                                While reader.Name = "Database"
                                    sMsg = reader.ReadElementString()
                                    If sMsg <> "" Then
                                        ' For "C:\DB\games.mdb" the key is
                                        ' "games@@C:\DB\games.mdb", so the list sorts by file
                                        ' name. A path listed twice makes Add raise and ends the
                                        ' whole read.
                                        Config.Databases.Add(GetOnlyFileName(GetFileName(sMsg)) & "@@" & sMsg, sMsg)
                                    End If
                                End While
                            Case XMLSections(ConfigSections.SECTION_FILETYPES)
                                Dim reader As XmlReader = MyXmlReader.ReadSubtree
                                While reader.EOF = False
                                    reader.ReadToFollowing("Type")
                                    If reader.Name <> "Type" Then
                                        Exit While
                                    Else
                                        Dim sExtension As modC64.FileType = FileTypes.GetFileTypeByExtension(reader.GetAttribute("Name"))
                                        ' An extension that GetFileTypeByExtension does not know
                                        ' gives 0 and is ignored.
                                        If sExtension <> 0 Then
                                            FileTypes.GetFileProperty(sExtension).Import = CBool(reader.GetAttribute("Import"))
                                            FileTypes.GetFileProperty(sExtension).StartProgram = CStr(reader.GetAttribute("Program"))
                                        End If
                                    End If
                                End While
                            Case XMLSections(ConfigSections.SECTION_FOLDERS)
                                Dim reader As XmlReader = MyXmlReader.ReadSubtree
                                reader.ReadStartElement()
                                While reader.Name = "Folder"
                                    sMsg = reader.ReadElementString()
                                    If sMsg <> "" Then
                                        iFolderCount += 1
                                        Config.Folders.Add(sMsg)
                                    End If
                                End While
                            Case XMLSections(ConfigSections.SECTION_MAIN)
                                Dim reader As XmlReader = MyXmlReader.ReadSubtree
                                Dim tName As String
                                reader.ReadStartElement()
                                While reader.EOF = False
                                    ' The first node that is not a start element is the end of the
                                    ' Main section.
                                    If reader.IsStartElement = False Then Exit While
                                    tName = reader.Name
                                    sMsg = reader.ReadElementString()
                                    ' Only settings registered through AddDefault are taken;
                                    ' unknown element names are skipped.
                                    If Config.ExistKey(tName) Then
                                        Config.Item(tName).Value = sMsg
                                    End If
                                End While
                            Case XMLSections(ConfigSections.SECTION_LISTS)
                                Dim reader As XmlReader = MyXmlReader.ReadSubtree
                                Dim ListID As Integer = 0

                                While reader.EOF = False
                                    ' Three lists are read at most, one per ListNames entry.
                                    If ListID = 3 Then Exit While
                                    ' Lists must appear in ListNames order. A missing list moves
                                    ' the reader to the end of the section, so the lists after it
                                    ' are not read either.
                                    reader.ReadToFollowing(ListNames(ListID))
                                    If reader.Name = ListNames(ListID) Then
                                        Dim reader2 As XmlReader = reader.ReadSubtree
                                        While reader2.EOF = False
                                            reader2.ReadToFollowing("Column")

                                            If reader2.Name <> "Column" Then
                                                Exit While
                                            Else
                                                Dim ColumnProp As New SQLDataGrid.SqlField
                                                ColumnProp.Key = reader2.GetAttribute("Key")
                                                ColumnProp.Order = CInt(reader2.GetAttribute("Order"))
                                                ' Hidden is stored as the number of the HiddenMode
                                                ' value, as SaveXMlFile writes it.
                                                ColumnProp.Hidden = CType(reader2.GetAttribute("Hidden"), HiddenMode)
                                                ColumnProp.Width = CInt(reader2.GetAttribute("Width"))
                                                Select Case ListID
                                                    Case 0
                                                        ' Columns are keyed by their Key attribute; a
                                                        ' repeated key makes Add raise and ends the read.
                                                        Config.MainList.Add(ColumnProp.Key, ColumnProp)
                                                    Case 1
                                                        Config.C64FileList.Add(ColumnProp.Key, ColumnProp)
                                                    Case 2
                                                        Config.ChronicList.Add(ColumnProp.Key, ColumnProp)
                                                End Select
                                            End If
                                        End While
                                    End If
                                    ListID += 1
                                End While

                            Case XMLSections(ConfigSections.SECTION_PROGRAMS)
                                Dim reader As XmlReader = MyXmlReader.ReadSubtree

                                While reader.EOF = False
                                    reader.ReadToFollowing("Program")
                                    If reader.Name <> "Program" Then
                                        Exit While
                                    Else
                                        tEmul = New strEmu
                                        With tEmul
                                            .ID = CInt(reader.GetAttribute("ID"))
                                            .Name = reader.GetAttribute("Name")
                                            .Path = reader.GetAttribute("Path")
                                            .Aktiv = CBool(reader.GetAttribute("Aktiv"))
                                            .EmulType = CInt(reader.GetAttribute("Type"))
                                            ' A negative stored type is mapped to Emutype.OTHERS.
                                            If CInt(.EmulType) < 0 Then .EmulType = Emutype.OTHERS
                                            ' Program, Profil and Param are nested; each level
                                            ' reads through its own subtree reader, so a search
                                            ' for the next child stops at the parent's end.
                                            .Profils = New Dictionary(Of Integer, strProfile)
                                            Dim reader2 As XmlReader = reader.ReadSubtree
                                            While reader2.EOF = False
                                                reader2.ReadToFollowing("Profil")
                                                If reader2.Name <> "Profil" Then
                                                    Exit While
                                                Else
                                                    tProfil = New strProfile
                                                    tProfil.ID = CInt(reader2.GetAttribute("ID"))
                                                    tProfil.Name = reader2.GetAttribute("Name")
                                                    tProfil.Aktiv = CBool(reader2.GetAttribute("Aktiv"))
                                                    tProfil.Params = New Dictionary(Of Integer, strParam)
                                                    Dim reader3 As XmlReader = reader2.ReadSubtree
                                                    While reader3.EOF = False
                                                        reader3.ReadToFollowing("Param")
                                                        If reader3.Name <> "Param" Then
                                                            Exit While
                                                        Else
                                                            tParam = New strParam
                                                            tParam.ID = CInt(reader3.GetAttribute("ID"))
                                                            tParam.Param = reader3.GetAttribute("Name")
                                                            tParam.Aktiv = CBool(reader3.GetAttribute("Aktiv"))
                                                            tProfil.Params.Add(tParam.ID, tParam)
                                                        End If
                                                    End While
                                                    tEmul.Profils.Add(tProfil.ID, tProfil)
                                                End If
                                            End While
                                            ' Emulators are keyed by their stored ID, the ID that
                                            ' start programs and CreateStartParam refer to.
                                            gEmulList.Add(tEmul.ID, tEmul)
                                        End With
                                    End If
                                End While
                            Case XMLSections(ConfigSections.SECTION_FILTER)
                                Dim reader As XmlReader = MyXmlReader.ReadSubtree
                                While reader.EOF = False
                                    reader.ReadToFollowing("Filter")
                                    If reader.Name <> "Filter" Then
                                        Exit While
                                    Else
                                        NewFilter = New clsFilter
                                        With NewFilter

                                            .Name = reader.GetAttribute("Name")
                                            ' A filter without a Name attribute ends reading of
                                            ' the whole Filters section.
                                            If IsNothing(.Name) Then Exit While
                                            Dim reader2 As XmlReader = reader.ReadSubtree
                                            Dim JD As Integer = 0
                                            While reader2.EOF = False
                                                reader2.ReadToFollowing("Condition")
                                                If reader2.Name <> "Condition" Then
                                                    Exit While
                                                Else
                                                    JD = JD + 1
                                                    NewFilterItem = New clsFilterItem

                                                    NewFilterItem.Join = CStr(reader2.GetAttribute("Join"))
                                                    ' An unknown join is normalised: empty for the first
                                                    ' condition, "or" for any later one.
                                                    If Array.IndexOf(modMain.FilterJoins, NewFilterItem.Join) = -1 Then
                                                        If JD = 1 Then
                                                            NewFilterItem.Join = ""
                                                        Else
                                                            NewFilterItem.Join = JOIN_OR
                                                        End If
                                                    End If
                                                    NewFilterItem.Field = CStr(reader2.GetAttribute("Field"))

                                                    ' Conditions on fields outside FilterFieldsDBFields
                                                    ' are dropped without notice.
                                                    If Array.IndexOf(FilterFieldsDBFields, NewFilterItem.Field) <> -1 Then
                                                        NewFilterItem.Compare = CStr(reader2.GetAttribute("Comparison"))
                                                        If Array.IndexOf(FilterCompare, NewFilterItem.Compare) = -1 OrElse (NewFilterItem.Field = "Filetyp" AndAlso (NewFilterItem.Compare <> "=" OrElse NewFilterItem.Compare <> "<>")) Then
                                                            NewFilterItem.Compare = "="
                                                        End If
                                                        NewFilterItem.Value = CStr(reader2.GetAttribute("Value"))
                                                        ' A size condition with non-numeric text is reset to
                                                        ' "0".
                                                        If NewFilterItem.Field = "iSize" AndAlso IsNumeric(NewFilterItem.Value) = False Then NewFilterItem.Value = "0"
                                                        AddItemToFilter(NewFilter, NewFilterItem)

                                                    End If

                                                End If
                                            End While

                                            ' The ID attribute written by SaveXMlFile is not read;
                                            ' the filter's ID comes from clsFilter and
                                            ' AddFilterToCol, and items are renumbered by
                                            ' AddItemToFilter.
                                            AddFilterToCol(Config.Filters, NewFilter)

                                        End With
                                    End If
                                End While
                            Case XMLSections(ConfigSections.SECTION_WINDOWS)
                                Dim reader As XmlReader = MyXmlReader.ReadSubtree
                                Dim tPos As WindowPos
                                While reader.EOF = False
                                    reader.ReadToFollowing("Window")
                                    If reader.Name <> "Window" Then
                                        Exit While
                                    Else
                                        tPos = New WindowPos
                                        Dim tName As String = reader.GetAttribute("Name")
                                        tPos.X = CInt(reader.GetAttribute("X"))
                                        tPos.Y = CInt(reader.GetAttribute("Y"))
                                        tPos.Width = CInt(reader.GetAttribute("Width"))
                                        tPos.Height = CInt(reader.GetAttribute("Height"))
                                        ' State is the number of a FormWindowState value, as
                                        ' SaveXMlFile writes it.
                                        tPos.State = CType(CInt(reader.GetAttribute("State")), FormWindowState)
                                        Config.Windows.Add(tName, tPos)
                                    End If
                                End While
                            Case Else
                                Exit For

                        End Select
                    Next

                End If
            End Using
            Return True
        Catch ex As Exception
            MsgBox("Error-ReadXMlFile: " & ex.Message)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Rewrites the whole config file: one element per XMLSections entry under a Configuration
    ''' root, in XMLSections order, each filled by the matching Select Case branch. Returns False
    ''' after showing a message on any error.
    ''' </summary>
    Public Function SaveXMlFile() As Boolean
        Dim tColumn As KeyValuePair(Of String, SQLDataGrid.SqlField)
        Dim sFile As String
        Dim i As Integer
        Dim settings As New XmlWriterSettings()
        settings.Indent = True
        ' Indents nested elements by four spaces.
        settings.IndentChars = ("    ")

        Try
            Using writer As System.Xml.XmlWriter = System.Xml.XmlWriter.Create(Config.Item("AppPath").Value & ConfigFilename, settings)
                With writer
                    .WriteStartDocument()
                    .WriteStartElement("Configuration")

                    For i = 0 To XMLSections.GetLength(0) - 1
                        .WriteStartElement(XMLSections(i))
                        Select Case i
                            Case ConfigSections.SECTION_MAIN
                                For Each eKey As SaveItem In Config
                                    If eKey.SaveValue Then
                                        If TypeOf eKey.DefaultValue Is Boolean Then
                                            ' Boolean settings are written as "True"/"False" even
                                            ' when held as "1" or "0", since CBool turns numeric
                                            ' text into a boolean first.
                                            .WriteElementString(eKey.Key, CBool(eKey.Value).ToString)
                                        Else
                                            .WriteElementString(eKey.Key, eKey.Value.ToString)
                                        End If
                                    End If
                                Next

                            Case ConfigSections.SECTION_DATABASES
                                ' Only the paths are written; ReadXMlFile rebuilds the sort keys
                                ' when loading.
                                For Each sFile In Config.Databases.Values
                                    .WriteElementString("Database", sFile)
                                Next
                            Case ConfigSections.SECTION_FILETYPES
                                For Each tItem As KeyValuePair(Of FileType, modC64.FileProperty) In FileTypes.Types
                                    .WriteStartElement("Type")
                                    .WriteAttributeString("Name", tItem.Value.Extension)
                                    .WriteAttributeString("Import", tItem.Value.Import.ToString)
                                    .WriteAttributeString("Program", tItem.Value.StartProgram)
                                    .WriteEndElement()
                                Next

                            Case ConfigSections.SECTION_FOLDERS
                                For iFolder As Integer = 0 To Config.Folders.Count - 1
                                    .WriteElementString("Folder", Config.Folders(iFolder).ToString)
                                Next
                            Case ConfigSections.SECTION_LISTS
                                Dim li As Integer
                                Dim tCol As Dictionary(Of String, SQLDataGrid.SqlField)
                                ' Writes the three lists in ListNames order, the order ReadXMlFile
                                ' expects.
                                For li = 0 To 2
                                    If li = 0 Then
                                        tCol = Config.MainList
                                    ElseIf li = 1 Then
                                        tCol = Config.C64FileList
                                    Else
                                        tCol = Config.ChronicList
                                    End If
                                    .WriteStartElement(ListNames(li))
                                    For Each tColumn In tCol
                                        .WriteStartElement("Column")
                                        .WriteAttributeString("Key", tColumn.Key.ToString)
                                        .WriteAttributeString("Order", tColumn.Value.Order.ToString)
                                        .WriteAttributeString("Hidden", CInt(tColumn.Value.Hidden).ToString)
                                        .WriteAttributeString("Width", tColumn.Value.Width.ToString)
                                        .WriteEndElement()
                                    Next
                                    .WriteEndElement()
                                Next
                            Case ConfigSections.SECTION_PROGRAMS
                                For Each eKey As Integer In gEmulList.Keys
                                    .WriteStartElement("Program")
                                    .WriteAttributeString("ID", gEmulList(eKey).ID.ToString)
                                    .WriteAttributeString("Name", gEmulList(eKey).Name)
                                    .WriteAttributeString("Path", gEmulList(eKey).Path)
                                    .WriteAttributeString("Aktiv", gEmulList(eKey).Aktiv.ToString)
                                    .WriteAttributeString("Type", CInt(gEmulList(eKey).EmulType).ToString)
                                    For Each sProfil As Integer In gEmulList(eKey).Profils.Keys
                                        .WriteStartElement("Profil")
                                        .WriteAttributeString("ID", gEmulList(eKey).Profils(sProfil).ID.ToString)
                                        .WriteAttributeString("Name", gEmulList(eKey).Profils(sProfil).Name)
                                        .WriteAttributeString("Aktiv", gEmulList(eKey).Profils(sProfil).Aktiv.ToString)

                                        ' A profile may carry no parameter collection; then its
                                        ' Profil element has no Param children.
                                        If IsNothing(gEmulList(eKey).Profils(sProfil).Params) = False Then
                                            'optional params
                                            For Each eParam As Integer In gEmulList(eKey).Profils(sProfil).Params.Keys
                                                .WriteStartElement("Param")
                                                .WriteAttributeString("ID", gEmulList(eKey).Profils(sProfil).Params(eParam).ID.ToString)
                                                .WriteAttributeString("Name", gEmulList(eKey).Profils(sProfil).Params(eParam).Param)
                                                .WriteAttributeString("Aktiv", gEmulList(eKey).Profils(sProfil).Params(eParam).Aktiv.ToString)
                                                .WriteEndElement()
                                            Next
                                        End If
                                        .WriteEndElement()
                                    Next
                                    .WriteEndElement()
                                Next
                            Case ConfigSections.SECTION_FILTER
                                For Each eKey As clsFilter In Config.Filters.Values

                                    .WriteStartElement("Filter")
                                    ' Each condition is written with its Join, Field, Comparison
                                    ' and Value, which ReadXMlFile validates again on load.
                                    .WriteAttributeString("ID", eKey.ID.ToString)
                                    .WriteAttributeString("Name", eKey.Name)
                                    For Each tItem As KeyValuePair(Of Integer, clsFilterItem) In eKey.Items
                                        .WriteStartElement("Condition")
                                        .WriteAttributeString("ID", tItem.Value.ID.ToString)
                                        .WriteAttributeString("Join", tItem.Value.Join)
                                        .WriteAttributeString("Field", tItem.Value.Field)
                                        .WriteAttributeString("Comparison", tItem.Value.Compare)
                                        .WriteAttributeString("Value", tItem.Value.Value)

                                        .WriteEndElement()
                                    Next
                                    .WriteEndElement()
                                Next

                            Case ConfigSections.SECTION_WINDOWS
                                For Each Tpair As KeyValuePair(Of String, WindowPos) In Config.Windows
                                    .WriteStartElement("Window")
                                    .WriteAttributeString("Name", Tpair.Key.ToString)
                                    .WriteAttributeString("X", Tpair.Value.X.ToString)
                                    .WriteAttributeString("Y", Tpair.Value.Y.ToString)
                                    .WriteAttributeString("Width", Tpair.Value.Width.ToString)
                                    .WriteAttributeString("Height", Tpair.Value.Height.ToString)
                                    .WriteAttributeString("State", CInt(Tpair.Value.State).ToString)
                                    .WriteEndElement()
                                Next

                        End Select
                        .WriteEndElement()
                    Next
                    .WriteEndElement()          '<!-- End "Configuration" -->
                    .WriteEndDocument()
                End With

            End Using
            Return True
        Catch ex As Exception
            MsgBox("Error-SaveXMlFile: " & ex.Message)
            Return False

        End Try
    End Function
#End Region


    ''' <summary>
    ''' Reads one value from the old ini file at tOldIniPath through GetPrivateProfileString into a
    ''' 1024-character buffer; the call returns how many characters it copied.
    ''' </summary>
    Private Function GetString(ByVal tSection As String, ByVal tEntry As String, ByVal tDefault As String) As String
        Dim tBuffer As String
        Dim nLength As Integer
        tBuffer = Space(1024)
        nLength = GetPrivateProfileString(tSection, tEntry, tDefault, tBuffer, tBuffer.Length, tOldIniPath)
        ' A count of 0 (missing or empty entry) returns tDefault.
        If nLength > 0 Then
            Return tBuffer.Substring(0, nLength)
        Else
            Return tDefault
        End If

    End Function

    ''' <summary>
    ''' Imports settings, databases, folders, emulators with profiles and parameters, per-extension
    ''' start programs and filters from the old ini format. Ini numbers are translated to the new
    ''' IDs through the maps tEmuList, tProfilList and tProfilIdList.
    ''' </summary>
    Private Sub ReadIniFile()

        Dim sMain As String
        Dim sEmu As String
        Dim sProfil As String
        Dim sExtension As String
        Dim sTemp As String
        Dim sGamebase As String
        Dim iCount As Integer
        sMain = "MAIN"
        sEmu = "EMULATORS"
        sProfil = "PROFILS"
        sExtension = "EXTENSIONS"
        sGamebase = "GAMEBASE"

        GetString(sMain, "Version", "")
        Config.Item("C64FONT").Value = GetString(sMain, "Font", CBMFont)
        Config.Item("PreviewFontSize").Value = GetString(sMain, "FontSize", "8")
        Config.Item("RefreshExistingFiles").Value = GetString(sMain, "RefreshC64Files", "0")
        Config.Item("RefreshZipFiles").Value = GetString(sMain, "SerachArchivFiles", "0")
        Config.Item("MaxZipSize").Value = GetString(sMain, "SkipZipSize", "25")
        Config.Item("GameBaseDB").Value = GetString(sGamebase, "GameBaseDB", "Gamebase (GBC_v07.mdb,GBC_v08.mdb,...)")
        Config.Item("GBScreenshotPath").Value = GetString(sGamebase, "Screenshots", "")

        Dim iPos As Integer
        iPos = 1
        Do
            ' Numbered keys are read as "Database", "Database2", "Database3" and so on, until the
            ' first missing one.
            sTemp = GetString(sMain, "Database" & IIf(iPos = 1, "", iPos.ToString), "")
            If sTemp <> "" Then
                ' Ini databases are keyed by their path; the first one also becomes DBPath.
                Config.Databases.Add(sTemp, sTemp)
                If iPos = 1 Then Config.Item("DBPath").Value = sTemp
            End If
            iPos = iPos + 1
        Loop While sTemp <> ""
        iPos = 1
        Do
            sTemp = GetString(sMain, "Dialog" & IIf(iPos = 1, "", iPos.ToString), "")
            If sTemp <> "" Then
                Config.Folders.Add(sTemp)
                If iPos = 1 Then Config.Item("ImportFolder").Value = sTemp
            End If
            iPos = iPos + 1

        Loop While sTemp <> ""
        Config.Item("LanguageFile").Value = GetString(sMain, "LanguageFile", "")

        Dim tEmuList As New Dictionary(Of Integer, strEmu)
        Dim eName As String
        iPos = 1


        Do
            ' Emulators are numbered from 1 and read until the first missing EmulName.
            eName = GetString(sEmu, "EmulName" & iPos, "")
            If eName <> "" Then
                Dim tEmul As strEmu = AddEmulToCol(gEmulList, CInt(GetString(sEmu, "EmulType" & iPos, Emutype.OTHERS.ToString)), eName, GetString(sEmu, "EmulPath" & iPos, ""))
                tEmul.Aktiv = CBool(GetString(sEmu, "EmulAktiv" & iPos, ""))
                ' tEmuList maps the ini emulator number to the entry created in gEmulList, since
                ' profiles refer to that number.
                tEmuList.Add(iPos, tEmul)

            End If
            iPos += 1
        Loop While eName <> ""

        ' With no ProfilCount entry the default "-1" skips all profiles.
        Dim nProfils As Integer = CInt(GetString(sProfil, "ProfilCount", "-1"))
        Dim tProfilList As New Dictionary(Of Integer, strProfile)
        Dim tProfilIdList As New Dictionary(Of Integer, Integer)

        If nProfils > 0 Then
            For iPos = 1 To nProfils
                Dim iEmul As Integer = CInt(GetString(sProfil, "ProfilEmul" & iPos, "-1"))
                ' A profile whose ini emulator number is missing or unknown is skipped.
                If iEmul <> -1 AndAlso tEmuList.ContainsKey(iEmul) Then

                    Dim tProfil As strProfile = AddProfil(tEmuList(iEmul), GetString(sProfil, "ProfilName" & iPos, ""))
                    With tProfil
                        .Aktiv = CBool(GetString(sProfil, "ProfilAktiv" & iPos, "1"))

                        tProfilList.Add(iPos, tProfil)
                        ' tProfilList and tProfilIdList both map the ini profile number, to the
                        ' profile and to its emulator's ID; the extension loop below needs both to
                        ' build a start program.
                        tProfilIdList.Add(iPos, tEmuList(iEmul).ID)
                        Dim sParams As String = GetString(sProfil, "ProfilOptions" & iPos, "")
                        If sParams.Length > 0 Then
                            ' Options have the form "text=@=flag" joined by "@@@", e.g.
                            ' "-a=@=1@@@-b=@=0" gives "-a" active and "-b" inactive; a part
                            ' without exactly one "=@=" is ignored.
                            Dim sTempParams() As String = Split(sParams, "@@@")
                            If sTempParams.Length > 0 Then
                                For iParam As Integer = 0 To sTempParams.Length - 1
                                    Dim sSplitParam() As String = Split(sTempParams(iParam), "=@=")
                                    If sSplitParam.Length = 2 Then
                                        Dim TempPos As Integer = sSplitParam(0).ToUpper.IndexOf("USETEMPFILE")
                                        ' Replaces the first "USETEMPFILE" in any letter case with
                                        ' "<$UseTempFile$>"; 11 is the length of that word, so the
                                        ' text after it is kept.
                                        If TempPos >= 0 Then sSplitParam(0) = sSplitParam(0).Substring(0, TempPos) & "<$UseTempFile$>" & sSplitParam(0).Substring(TempPos + 11)
                                        Dim tParam As strParam = CreateParam(tProfil, sSplitParam(0))
                                        tParam.Aktiv = CBool(sSplitParam(1))
                                        .Params.Add(tParam.ID, tParam)
                                    End If
                                Next
                            End If

                        End If
                    End With
                End If
            Next

        End If

        ' Only these extensions had start programs in the ini format. TXT is read but never
        ' assigned.
        Dim sArrExt() As String = Split("D64;D71;T64;PRG;P00;TAP;VSF;C64;CRT;G64;D81;VFL;TXT", ";")
        For iPos = 0 To sArrExt.Length - 1
            Dim tType As FileType = CType(FileTypes.GetFileTypeByExtension(sArrExt(iPos)), modC64.FileType)
            sTemp = GetString(sExtension, "." & sArrExt(iPos), "")
            Dim tProg As strProfile
            If sTemp <> "" AndAlso tType <> FileType.TXT Then
                ' The ini value is a profile number, e.g. ".D64=2": profile 2 and its emulator ID
                ' give the start program through CreateStartParam.
                If CBool(tType) AndAlso tProfilList.TryGetValue(CInt(sTemp), tProg) Then
                    FileTypes.GetFileProperty(tType).StartProgram = CreateStartParam(gEmulList.Item(tProfilIdList(CInt(sTemp))).EmulType, tProfilIdList(CInt(sTemp)), tProg.ID)
                End If
            End If

        Next
        'Filtercondition
        iPos = 0
        Do
            iPos += 1
            ' Filters are numbered from 1; FilterDef holds the conditions of the filter with the
            ' same number.
            sTemp = GetString(sMain, "FilterName" & iPos.ToString, "")
            If sTemp <> "" Then
                Dim NewFilter As New clsFilter(sTemp)
                sTemp = GetString(sMain, "FilterDef" & iPos.ToString, "")
                If sTemp <> "" Then
                    Dim sTempArray() As String = Split(sTemp, "@@@")
                    For iCount = 0 To sTempArray.Length - 1
                        ' Each condition has four parts separated by "!@!": field, comparison,
                        ' value and join.
                        Dim sTempItems() As String = Split(sTempArray(iCount), "!@!")
                        If sTempItems.Length = 4 Then
                            Dim sFieldName As String = ""

                            Select Case sTempItems(0).ToUpper
                                ' Category conditions leave the field name empty, so they are not
                                ' converted.
                                Case "CATEGORY_USER"

                                Case "C.TCATEGORY"

                                Case "IFILETYPE"
                                    sFieldName = FILTERFIELD_FILETYPE
                                    ' A set of old numeric type codes is mapped to named types;
                                    ' any other number is looked up through GetFileProperty and
                                    ' replaced by its extension.
                                    Select Case sTempItems(2)
                                        Case "7"
                                            sTempItems(2) = FileType.VSF.ToString
                                        Case "8"
                                            sTempItems(2) = FileType.C64.ToString
                                        Case "9"
                                            sTempItems(2) = FileType.CRT.ToString
                                        Case "11"
                                            sTempItems(2) = FileType.PDF.ToString
                                        Case "12"
                                            sTempItems(2) = FileType.G64.ToString
                                        Case "13"
                                            sTempItems(2) = FileType.D81.ToString
                                        Case "15"
                                            sTempItems(2) = FileType.VFL.ToString
                                        Case Else
                                            sTempItems(2) = FileTypes.GetFileProperty(CInt(sTempItems(2))).Extension
                                    End Select
                                Case "LSIZE"
                                    sFieldName = "iSize"
                                Case "TEXTENSION"
                                    sFieldName = "tExtension"
                                Case "TFILE"
                                    sFieldName = "tFilename"
                                Case "TIMAGE"
                                    sFieldName = "tImage"
                                Case "TPATH"
                                    sFieldName = "tPath"
                                Case "TUNPACKPATH"
                                    sFieldName = "tUnpackpath"
                                Case "TYPE"
                                    sFieldName = FILTERFIELD_FILETYPE
                                    ' Extension text is turned into the matching FileType name.
                                    sTempItems(2) = FileTypes.GetFileTypeByExtension(sTempItems(2).ToString).ToString
                            End Select

                            If sFieldName <> "" Then
                                ' An unlisted comparison stays "equal".
                                Dim tCompareInt As FilterCondition = FilterCondition.Gleich

                                Select Case sTempItems(1)
                                    Case ">"
                                        tCompareInt = FilterCondition.Groesser
                                    Case "<"
                                        tCompareInt = FilterCondition.Kleiner
                                    Case "<>"
                                        tCompareInt = FilterCondition.Nichtgleich
                                    Case "="
                                        tCompareInt = FilterCondition.Gleich
                                    Case "( )"
                                        tCompareInt = FilterCondition.Enthalten
                                End Select
                                Dim NewFilterItem As New clsFilterItem
                                With NewFilterItem
                                    .Field = sFieldName
                                    .Compare = FilterCompare(tCompareInt)
                                    ' Values are stored in upper case.
                                    .Value = sTempItems(2).ToUpper()
                                    .Join = ""
                                    ' Only conditions after the first get a join: "OR" in any case
                                    ' gives "or", anything else "and".
                                    If NewFilter.Items.Count <> 0 Then
                                        If sTempItems(3).ToString.ToUpper = "OR" Then
                                            .Join = JOIN_OR
                                        Else
                                            .Join = JOIN_AND
                                        End If
                                    End If
                                End With
                                AddItemToFilter(NewFilter, NewFilterItem)
                            End If
                        End If

                    Next
                End If

                AddFilterToCol(Config.Filters, NewFilter)
            End If
        Loop While sTemp <> ""

    End Sub
    Friend Function GetVersion() As String
        ' Major, minor and build joined with dots, e.g. "4.5.2", the text Main compares as
        ' Version.
        Return My.Application.Info.Version.Major & "." & My.Application.Info.Version.Minor & "." & My.Application.Info.Version.Build
    End Function

#Region "Funktion von Localize File Informations"
    Friend Function FileExists(ByVal tFilePath As String) As Boolean
        Return System.IO.File.Exists(tFilePath)
    End Function

    ''' <summary>
    ''' Shows a translated "not found" message when the file is missing and a caption is given; an
    ''' empty caption checks silently.
    ''' </summary>
    Friend Function FileExistsMsg(ByVal tFilePath As String, ByVal tCaption As String) As Boolean
        Dim bRet As Boolean

        bRet = System.IO.File.Exists(tFilePath)

        If bRet = False AndAlso tCaption <> "" Then MsgBox(TranslateText("Datei nicht gefunden: ") & tFilePath, MsgBoxStyle.Information, tCaption)
        Return bRet

    End Function

    ''' <summary>
    ''' Keeps everything up to and including the last "\" or "/", e.g. "C:\A\b.d64" gives "C:\A\";
    ''' without a separator the loop ends at -1 and "" is returned.
    ''' </summary>
    Friend Function ExtractDir(ByVal tPath As String) As String
        Dim i As Integer
        For i = tPath.Length - 1 To 0 Step -1
            If tPath(i) = "\" OrElse tPath(i) = "/" Then Exit For
        Next i
        Return tPath.Substring(0, i + 1)
    End Function

#End Region

#Region "Funktion Path Informations "

    Friend Function DMExe_Path() As String
        Return Config.Item("ToolPath").Value & "dm.exe"
    End Function


    ''' <summary>
    ''' Convert a long path name to a short 8.3 path name
    ''' </summary>
    ''' <param name="tPath"></param>
    ''' <returns>Short path</returns>
    ''' <remarks>Only used to open the path to the file and to open the file from the zip-content</remarks>
    Friend Function GetShortPath(ByRef tPath As String) As String
        Dim vTemp As New System.Text.StringBuilder(255)
        Dim vExample As String

        ' The API returns 0 on failure, e.g. for a path that does not exist, and "" is returned
        ' then.
        If modDB.GetShortPathName(tPath, vTemp, 255) = 0 Then
            vExample = ""
        Else
            vExample = vTemp.ToString()
        End If
        Return vExample
    End Function

    Friend Function GetFileName(ByVal tPath As String) As String
        ' For example, "C:\A\b.d64" or "/A/b.d64" gives "b.d64". Without a separator InStrRev is 0
        ' and the whole string is returned.
        Return Right(tPath, Len(tPath) - Math.Max(InStrRev(tPath, "\"), InStrRev(tPath, "/")))
    End Function

    ''' <summary>
    ''' Text after the last dot, e.g. "game.d64" gives "d64"; a name without a dot gives "".
    ''' </summary>
    Public Function GetFileExtension(ByVal sFile As String) As String
        Dim i As Integer
        For i = sFile.Length - 1 To 0 Step -1
            If sFile.Substring(i, 1) = "." Then
                Exit For
            End If
        Next i
        If i = -1 Then Return ""
        Return sFile.Substring(i + 1)
    End Function

    ''' <summary>
    ''' Drops the part from the last dot on, e.g. "games.mdb" gives "games"; a name without a dot is
    ''' returned whole.
    ''' </summary>
    Friend Function GetOnlyFileName(ByVal sFile As String) As String
        Dim i As Integer
        For i = sFile.Length - 1 To 0 Step -1
            If sFile(i) = "." Then Exit For
        Next
        If i = -1 Then Return sFile
        Return sFile.Substring(0, i)
    End Function

    ''' <summary>
    ''' Hands a file or an address to the program the desktop opens it with: Windows' shell, or
    ''' xdg-open elsewhere, which takes an address without its scheme for a file.
    ''' </summary>
    Public Sub ShellOpen(ByVal tTarget As String)
        If Environment.OSVersion.Platform = PlatformID.Win32NT Then
            Process.Start(tTarget)
        ElseIf tTarget.StartsWith("www.") Then
            Process.Start("xdg-open", "http://" & tTarget)
        Else
            Process.Start("xdg-open", """" & tTarget.Replace("\", "/") & """")
        End If
    End Sub

    ''' <summary>
    ''' Opens Explorer with the file selected, after FileExistsMsg has confirmed it exists; the 8.3
    ''' short form from GetShortPath is passed.
    ''' </summary>
    Public Sub OpenFilePath(ByVal tPath As String)
        If FileExistsMsg(tPath, TranslateText("Dateipfad öffnen")) = True Then
            Cursor.Current = Cursors.WaitCursor
            Process.Start("explorer", "/e,/select,""" & GetShortPath(tPath) & """")
            Cursor.Current = Cursors.Default
        End If

    End Sub

    ''' <summary>
    ''' The path concatenations in Main rely on the trailing backslash added here, e.g. "C:\App"
    ''' becomes "C:\App\"; a path ending in "/" (Linux, "/home/App/") is left as it is.
    ''' </summary>
    Public Function QualifyPath(ByVal sPath As String) As String
        If Not sPath.EndsWith("\") AndAlso Not sPath.EndsWith("/") Then sPath &= "\"
        Return sPath
    End Function
#End Region

    ''' <summary>
    ''' These names, through GetViewText, form the config keys of the views; Main registers no
    ''' default for Views.
    ''' </summary>
    Public Enum View
        Toolbar
        Sidebar
        Views
        Mainlist
        C64list
        Preview
        Emulators
        Chronic
        Category
        Filter
        Database
        Folder
    End Enum

    ''' <summary>
    ''' A value without a case returns Nothing.
    ''' </summary>
    Public Function GetViewText(ByVal sView As View) As String
        Select Case sView
            Case View.Toolbar
                Return "Toolbar"
            Case View.Sidebar
                Return "Sidebar"
            Case View.Views
                Return "Views"
            Case View.Mainlist
                Return "Mainlist"
            Case View.C64list
                Return "C64list"
            Case View.Preview
                Return "Preview"
            Case View.Emulators
                Return "Emulators"
            Case View.Chronic
                Return "Chronic"
            Case View.Category
                Return "Category"
            Case View.Filter
                Return "Filter"
            Case View.Database
                Return "Database"
            Case View.Folder
                Return "Folder"
        End Select
    End Function

    Friend Function OpenFile(ByVal tTitel As String, ByVal tFilter As String, ByVal tPath As String) As String
        Using dlgOpen As New OpenFileDialog
            With dlgOpen
                .CheckFileExists = True
                .CheckPathExists = True
                ' A missing or absent start folder falls back to the current directory.
                If IsNothing(tPath) OrElse Directory.Exists(tPath) = False Then tPath = My.Computer.FileSystem.CurrentDirectory
                .InitialDirectory = tPath
                If tFilter.Length > 0 Then .Filter = tFilter
                .Title = TranslateText(tTitel)

                ' Cancelling returns "".
                If .ShowDialog = DialogResult.OK Then Return .FileName

            End With
        End Using
        Return ""
    End Function

    ''' <summary>
    ''' Open Directory Dialog
    ''' </summary>
    ''' <param name="strTitle">Title for caption</param>
    ''' <param name="strSelectedPath">inital path for dialog</param>
    ''' <returns>Selected path, if user clicks on "Cancel" or "X" empty string is returned </returns>
    Public Function OpenFolder(ByVal strTitle As String, ByVal strSelectedPath As String, ByVal ActForm As Form) As String

        ' A file dialog serves as folder picker. Names are not validated and the file need not
        ' exist, so the user can accept a placeholder name inside the wanted folder.
        Using OpenPath As New OpenFileDialog()
            OpenPath.ValidateNames = False
            OpenPath.CheckFileExists = False
            OpenPath.CheckPathExists = True
            OpenPath.Title = TranslateText(strTitle)
            OpenPath.InitialDirectory = strSelectedPath
            ' The placeholder is the dialog title, placed in the start folder; strSelectedPath
            ' therefore needs a trailing separator, as QualifyPath gives.
            OpenPath.FileName = strSelectedPath & OpenPath.Title
            Dim strRet As String = ""
            If OpenPath.ShowDialog() = DialogResult.OK Then
                Dim tPath As String = OpenPath.FileName
                ' Accepted when the untouched placeholder is returned, e.g. "D:\X\Select" for
                ' title "Select" gives "D:\X\", or when a file with a three-letter extension in an
                ' existing folder was picked; in both cases the folder part with its trailing
                ' separator is returned, otherwise "".
                If tPath.EndsWith(OpenPath.Title) OrElse (Directory.Exists(ExtractDir(tPath)) AndAlso tPath.Substring(tPath.Length - 4, 1) = ".") Then
                    strRet = ExtractDir(OpenPath.FileName)
                End If
            End If
            Return strRet
        End Using

    End Function

    Friend Function SaveFile(ByVal tTitel As String, ByVal tExtension As String, ByVal tFilter As String, _
                                ByVal tPath As String, Optional ByVal tFile As String = "") As String
        Using dlgSave As New SaveFileDialog()
            With dlgSave
                .AddExtension = True
                .CheckPathExists = True
                .DefaultExt = tExtension
                .FileName = tFile
                ' No overwrite confirmation is shown, so the caller decides what happens to an
                ' existing file; cancelling returns "".
                .OverwritePrompt = False
                If IsNothing(tPath) Then tPath = My.Computer.FileSystem.CurrentDirectory
                .InitialDirectory = tPath
                If tFilter.Length > 0 Then .Filter = tFilter
                .Title = TranslateText(tTitel)
                If .ShowDialog = DialogResult.OK Then
                    Return .FileName
                End If

            End With

        End Using
        Return ""
    End Function

End Module
