' Stand-in for Tools\7z.exe, 7-Zip's command line (C64Archiv calls "7z x <archive> -p'' -o<dir> [<name>]").
' It hands its arguments on to Debian's /usr/bin/7z (p7zip-full) with the Windows paths in them made
' Linux paths, "-o<dir>" included, and passes output and exit code through.
Module SevenZipExe

    Function Run(args As String()) As Integer
        ' Names match without regard to case, as 7z.exe does on Windows (C64Archiv asks in upper case).
        Return HandOn("/usr/bin/7z", args.Select(AddressOf LinuxPath).Concat({"-ssc-"}))
    End Function

End Module
