' Stand-in for Tools\dm.exe, DirMaster's command line, which C64Archiv calls as "dm unar <file> <d64>"
' (SFX, SDA, ARC and, after c1541 failed, LNX) and "dm unzip <z64 part> <d64>" (after c1541 failed).
' These unpackers are not made here: it says so and fails, so C64Archiv reports the file as not converted.
Module DirMaster

    Function Run(args As String()) As Integer
        Console.Error.WriteLine("dm " & String.Join(" ", args) & ": not supported by this stand-in")
        Return 1
    End Function

End Module
