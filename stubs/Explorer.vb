' Stand-in for Windows Explorer, started by C64Archiv as Process.Start("explorer", "/e,""<folder>""") and
' ("explorer", "/e,/select,""<file>"""). It records the folder or file it was asked to show
' (launcher stubs/bin/explorer).
Module Explorer

    Function Run(args As String()) As Integer
        Dim Target As String = String.Join(" ", args)
        If Target.StartsWith("/e,") Then Target = Target.Substring(3)
        If Target.StartsWith("/select,") Then Target = Target.Substring(8)
        Record("explorer", LinuxPath(Target.Trim(""""c)), args)
        Return 0
    End Function

End Module
