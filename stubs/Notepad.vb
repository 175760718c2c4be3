' Stand-in for Windows Notepad, the "Notepad" emulator entry C64Archiv starts for TXT, NFO and DIZ files
' as Process.Start("Notepad.exe", " ""<file>"""). It records the file it was asked to open
' (launcher stubs/bin/Notepad.exe).
Module Notepad

    Function Run(args As String()) As Integer
        Record("Notepad", LinuxPath(String.Join(" ", args).Trim), args)
        Return 0
    End Function

End Module
