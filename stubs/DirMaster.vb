' Stand-in for Tools\dm.exe, DirMaster's command line, which C64Archiv calls as "dm unar <file> <d64>"
' (SFX, SDA, ARC and, after c1541 failed, LNX) and "dm unzip <z64 part> <d64>" (after c1541 failed).
' It hands ARC and SDA (cbmconvert -a) and LNX (cbmconvert -l) on to Debian's cbmconvert, which writes
' the files into the D64, and a Zipcode set on to Debian's zip2disk (package cbmconvert); their output
' and exit code pass through. SFX is not read by cbmconvert: it says so and fails, so C64Archiv reports
' the file as not converted.
Imports System.IO

Module DirMaster

    Function Run(args As String()) As Integer
        Dim Source As String = LinuxPath(args(1)), Image As String = LinuxPath(args(2))
        If args(0) = "unzip" Then Return ZipToD64(Source, Image)
        Select Case Path.GetExtension(Source).ToUpper
            Case ".SFX"
                Console.Error.WriteLine("dm " & String.Join(" ", args) & ": SFX is not read by cbmconvert, not supported by this stand-in")
                Return 1
            Case ".LNX"
                Return ToD64("-l", Source, Image)
            Case Else
                Return ToD64("-a", Source, Image)
        End Select
    End Function

    ''' <summary>
    ''' cbmconvert reads Source in the format of InputOption and writes its files into the D64 Image,
    ''' to a new empty one or beside the files of one that is there.
    ''' </summary>
    Friend Function ToD64(InputOption As String, Source As String, Image As String) As Integer
        Return HandOn("/usr/bin/cbmconvert", {"-D4", Image, InputOption, Source})
    End Function

    ''' <summary>
    ''' zip2disk writes the D64 of the Zipcode set 1!name to 4!name beside PartPath (any of them); it takes
    ''' the path without the "n!".
    ''' </summary>
    Friend Function ZipToD64(PartPath As String, Image As String) As Integer
        Dim Name As String = Path.GetFileName(PartPath)
        If Name.Length > 2 AndAlso Name(1) = "!"c AndAlso "1234".Contains(Name(0)) Then Name = Name.Substring(2)
        Return HandOn("/usr/bin/zip2disk", {Path.Combine(Path.GetDirectoryName(PartPath), Name), Image})
    End Function

End Module
