' Stand-in for Tools\7z.exe, 7-Zip's command line (C64Archiv calls "7z x <archive> -p'' -o<dir> [<name>]").
' It hands its arguments on to Debian's /usr/bin/7z (p7zip-full) with the Windows paths in them made
' Linux paths, "-o<dir>" included, and passes output and exit code through.
Module SevenZipExe

    Function Run(args As String()) As Integer
        Dim Arguments As New Text.StringBuilder
        For Each Arg As String In args
            ' Quoted for Mono's command-line split, which keeps single-quoted text as it is.
            Arguments.Append("'" & LinuxPath(Arg).Replace("'", "'\''") & "' ")
        Next
        ' Names match without regard to case, as 7z.exe does on Windows (C64Archiv asks in upper case).
        Arguments.Append("-ssc-")

        Using SevenZip As New Process
            With SevenZip.StartInfo
                .FileName = "/usr/bin/7z"
                .Arguments = Arguments.ToString
                .UseShellExecute = False
                ' A password prompt reads the closed input and fails instead of waiting.
                .RedirectStandardInput = True
            End With
            SevenZip.Start()
            SevenZip.StandardInput.Close()
            SevenZip.WaitForExit()
            Return SevenZip.ExitCode
        End Using
    End Function

End Module
