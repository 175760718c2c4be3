' Entry point of C64Stubs.exe, the stand-ins for the Windows programs C64Archiv starts: Tools\7z.exe,
' Tools\c1541.exe, Tools\nibconv.exe, Tools\dm.exe, Tools\Sidplay3\Sidplay3.exe, an emulator, Explorer,
' Notepad and the desktop's opener xdg-open. The build lays copies of this one program under those
' names; Main picks the stand-in by the name it was started as, or by its first argument when it runs
' as C64Stubs.exe (the launchers explorer, Notepad.exe and xdg-open in stubs/bin).
Imports System.IO

Module StubMain

    Function Main(args As String()) As Integer
        Dim StubName As String = Path.GetFileNameWithoutExtension(LinuxPath(Reflection.Assembly.GetEntryAssembly().Location))
        If StubName = "C64Stubs" AndAlso args.Length > 0 Then
            StubName = Path.GetFileNameWithoutExtension(args(0))
            args = args.Skip(1).ToArray
        End If

        Select Case StubName.ToLower
            Case "7z"
                Return SevenZipExe.Run(args)
            Case "c1541"
                Return C1541.Run(args)
            Case "nibconv"
                Return Nibconv.Run(args)
            Case "dm"
                Return DirMaster.Run(args)
            Case "sidplay3"
                Return Sidplay3.Run(args)
            Case "explorer"
                Return Explorer.Run(args)
            Case "notepad"
                Return Notepad.Run(args)
            Case "xdg-open"
                Return XdgOpen.Run(args)
            Case Else
                Return Emulator.Run(StubName, args)
        End Select
    End Function

    ''' <summary>
    ''' A Windows path as C64Archiv builds it ("/home/x/Archiv-Temp\A1\GAME.D64") with Linux separators.
    ''' </summary>
    Friend Function LinuxPath(tPath As String) As String
        Return tPath.Replace("\", "/")
    End Function

    ''' <summary>
    ''' Runs a Debian program with these arguments, each quoted for Mono's command-line split (which keeps
    ''' single-quoted text as it is); its output and exit code pass through. Its input is closed, so that a
    ''' prompt fails instead of waiting.
    ''' </summary>
    Friend Function HandOn(Program As String, args As IEnumerable(Of String)) As Integer
        Using Tool As New Process
            With Tool.StartInfo
                .FileName = Program
                .Arguments = String.Join(" ", args.Select(Function(Arg) "'" & Arg.Replace("'", "'\''") & "'"))
                .UseShellExecute = False
                .RedirectStandardInput = True
            End With
            Tool.Start()
            Tool.StandardInput.Close()
            Tool.WaitForExit()
            Return Tool.ExitCode
        End Using
    End Function

    Friend Function ProgramDir() As String
        Return Path.GetDirectoryName(LinuxPath(Reflection.Assembly.GetEntryAssembly().Location))
    End Function

    ''' <summary>
    ''' Appends "name TAB target TAB arguments" to the file named by C64STUB_LOG, else to c64stub.log
    ''' beside the program.
    ''' </summary>
    Friend Sub Record(StubName As String, Target As String, args As String())
        Dim LogPath As String = Environment.GetEnvironmentVariable("C64STUB_LOG")
        If String.IsNullOrEmpty(LogPath) Then LogPath = Path.Combine(ProgramDir(), "c64stub.log")
        File.AppendAllText(LogPath, StubName & vbTab & Target & vbTab & String.Join(" ", args) & vbLf)
    End Sub

End Module
