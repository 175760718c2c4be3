Imports System.Data.SQLite
Imports System.Reflection
Imports System.Threading

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Starts the program once for the whole test run, the way its Sub Main does (on an STA thread of
''' its own), closes the first-start wizard and points the settings' folders at a temp folder and
''' at the built program's Tools. Tests then drive the main window on its thread with UI.
''' </summary>
Friend Module ProgramFixture

    Public ReadOnly ProgramPath As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "src", "bin", "Debug")) & Path.DirectorySeparatorChar
    Public ReadOnly WorkPath As String = Path.Combine(Path.GetTempPath(), "C64ArchivTests" & Process.GetCurrentProcess.Id) & Path.DirectorySeparatorChar
    Private mMain As frmMain
    ''' <summary>
    ''' The message boxes the program showed, in order; each is answered with its first button.
    ''' </summary>
    Public ReadOnly Messages As New List(Of String)

    ''' <summary>
    ''' The main window, shown, with no database open.
    ''' </summary>
    Public ReadOnly Property Main As frmMain
        Get
            If mMain Is Nothing Then StartProgram()
            Return mMain
        End Get
    End Property

    Private Sub StartProgram()
        Directory.CreateDirectory(WorkPath)
        Environment.SetEnvironmentVariable("C64STUB_LOG", WorkPath & "stub.log")
        Dim Starter As New Thread(AddressOf modMain.Main)
        Starter.SetApartmentState(ApartmentState.STA)
        Starter.IsBackground = True
        Starter.Start()
        Dim Answerer As New Thread(AddressOf AnswerMessageBoxes)
        Answerer.IsBackground = True
        Answerer.Start()
        ' The first start shows the welcome wizard; the tests start without a database.
        WaitFor(Function() OpenForm("frmWelcome") IsNot Nothing)
        Dim Wizard As Form = OpenForm("frmWelcome")
        Wizard.Invoke(New Action(AddressOf Wizard.Close))
        WaitFor(Function() OpenForm("frmWelcome") Is Nothing)
        mMain = DirectCast(OpenForm("frmMain"), frmMain)
        UI(Sub()
               Config("AppPath").Value = WorkPath
               Config("ToolPath").Value = ProgramPath & "Tools\"
               Config("LanguagePath").Value = ProgramPath & "Lang\"
               modMain.ToolSidplayerPath = ProgramPath & "Tools\Sidplay3\Sidplay3.exe"
           End Sub)
    End Sub

    Private Sub AnswerMessageBoxes()
        Do
            For Each Box As Form In Application.OpenForms.Cast(Of Form).ToArray.Where(Function(f) f.GetType.Name = "MessageBoxForm")
                Dim Text As FieldInfo = Box.GetType.GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
                SyncLock Messages
                    Messages.Add(CStr(Text.GetValue(Box)))
                End SyncLock
                Dim Buttons As FieldInfo = Box.GetType.GetField("buttons", BindingFlags.NonPublic Or BindingFlags.Instance)
                Box.Invoke(New Action(Sub() DirectCast(Buttons.GetValue(Box), Button())(0).PerformClick()))
            Next
            Thread.Sleep(200)
        Loop
    End Sub

    Public Function OpenForm(ByVal Name As String) As Form
        For Each f As Form In Application.OpenForms.Cast(Of Form).ToArray
            If f.Name = Name Then Return f
        Next
        Return Nothing
    End Function

    Public Sub WaitFor(ByVal Condition As Func(Of Boolean), Optional ByVal Seconds As Integer = 60)
        Dim Until As Date = Now.AddSeconds(Seconds)
        Do Until Condition()
            If Now > Until Then Throw New TimeoutException("the program did not get there in time")
            Thread.Sleep(50)
        Loop
    End Sub

    ''' <summary>
    ''' Runs Action on the program's thread and waits for it.
    ''' </summary>
    Public Sub UI(ByVal Action As Action)
        Main.Invoke(Action)
    End Sub

    Public Function UI(Of T)(ByVal Func As Func(Of T)) As T
        Return DirectCast(Main.Invoke(Func), T)
    End Function

    ''' <summary>
    ''' Calls a member of the program that the tests cannot see, e.g. a Private Sub of frmMain.
    ''' </summary>
    Public Function CallPrivate(ByVal Target As Object, ByVal Name As String, ParamArray Args() As Object) As Object
        Dim TargetType As Type = If(TypeOf Target Is Type, DirectCast(Target, Type), Target.GetType)
        Dim Method As MethodInfo = TargetType.GetMethods(BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.Instance Or BindingFlags.Static).First(Function(m) m.Name = Name AndAlso m.GetParameters.Length = Args.Length)
        Return Method.Invoke(If(TypeOf Target Is Type, Nothing, Target), Args)
    End Function

    ''' <summary>
    ''' Answers a folder dialog of the program, an open-file dialog whose file name is preset to its
    ''' Title: Folder typed before that name, then Open.
    ''' </summary>
    Public Sub ChooseFolder(Title As String, Folder As String)
        WaitFor(Function() Application.OpenForms.Cast(Of Form).Any(Function(Dialog) Dialog.Text = Title))
        UI(Sub()
               Dim Dialog As Form = Application.OpenForms.Cast(Of Form).First(Function(f) f.Text = Title)
               Dialog.Controls.OfType(Of ComboBox).First(Function(Box) Box.Text = Title).Text = Folder & Title
               Dialog.Controls.OfType(Of Button).First(Function(Open) Open.Text = "Open").PerformClick()
           End Sub)
    End Sub

    ''' <summary>
    ''' A new empty folder for one test.
    ''' </summary>
    Public Function NewFolder(ByVal Name As String) As String
        Dim Folder As String = WorkPath & Name & Path.DirectorySeparatorChar
        If Directory.Exists(Folder) Then Directory.Delete(Folder, True)
        Directory.CreateDirectory(Folder)
        Return Folder
    End Function

    ''' <summary>
    ''' A Private WithEvents member of the main window, e.g. its lists.
    ''' </summary>
    Public Function Member(Of T)(Name As String) As T
        Return DirectCast(GetType(frmMain).GetProperty(Name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(Main), T)
    End Function

    ''' <summary>
    ''' The rows of a query on the open database, the columns joined by "|".
    ''' </summary>
    Public Function Rows(Sql As String) As List(Of String)
        Dim Result As New List(Of String)
        Using Connection As New SQLiteConnection(ConnectionPath)
            Connection.Open()
            Using Reader As SQLiteDataReader = New SQLiteCommand(Sql, Connection).ExecuteReader
                While Reader.Read
                    Result.Add(String.Join("|", Enumerable.Range(0, Reader.FieldCount).Select(Function(i) Reader.GetValue(i).ToString)))
                End While
            End Using
        End Using
        Return Result
    End Function

    ''' <summary>
    ''' A D64 image with its directory on 18/1 and each file on its own sectors of track 17.
    ''' </summary>
    Public Function D64(Files As (Name As String, Typ As Integer, Data As Byte())()) As Byte()
        Dim Image(174847) As Byte
        Const Track17 As Integer = 16 * 21 * 256, Dir As Integer = 17 * 21 * 256 + 256
        Image(Dir - 256) = 18 : Image(Dir - 255) = 1 : Image(Dir - 254) = &H41
        Dim Sector As Integer = 0
        For i As Integer = 0 To Files.Length - 1
            Dim Entry As Integer = Dir + i * 32
            If i = 0 Then Image(Entry + 1) = &HFF
            Image(Entry + 2) = CByte(Files(i).Typ) : Image(Entry + 3) = 17 : Image(Entry + 4) = CByte(Sector)
            For c As Integer = 0 To 15
                Image(Entry + 5 + c) = If(c < Files(i).Name.Length, CByte(AscW(Files(i).Name(c))), CByte(&HA0))
            Next
            Image(Entry + 30) = 1
            Image(Track17 + Sector * 256 + 1) = CByte(Files(i).Data.Length + 1)
            Files(i).Data.CopyTo(Image, Track17 + Sector * 256 + 2)
            Sector += 1
        Next
        Return Image
    End Function

    ''' <summary>
    ''' Empties the lists that Sub Main fills from the settings file, as before it reads one.
    ''' </summary>
    Public Sub ClearSettings()
        Config.Folders.Clear()
        Config.Databases.Clear()
        Config.Filters.Clear()
        Config.MainList.Clear()
        Config.C64FileList.Clear()
        Config.ChronicList.Clear()
        Config.Windows.Clear()
        gEmulList.Clear()
    End Sub

End Module
