' Stand-in for Tools\c1541.exe, VICE's disk image tool, with the commands C64Archiv calls:
'   -attach <image> -read <name>,<p|s|l> <file>    a file out of a D64, D71, D81 or G64 image
'   -format <name>,<id> d64 <image> -unlynx <lnx>   a Lynx archive written into a new D64
'   -zcreate <image> <n!name>                        a four-file Zipcode set (1!name to 4!name) to a D64
' The commands run in order on the attached image; any other is not supported: it says so and fails.
' -unlynx and -zcreate are handed on to Debian's cbmconvert and zip2disk (DirMaster.vb); where these
' fail, their message stands and the stand-in fails.
Imports System.IO

Module C1541

    Function Run(args As String()) As Integer
        Dim Image As DiskImage = Nothing, ImagePath As String = ""
        Try
            Dim i As Integer = 0
            While i < args.Length
                Select Case args(i)
                    Case "-attach"
                        ImagePath = LinuxPath(args(i + 1))
                        Image = DiskImage.Load(ImagePath)
                        i += 2
                    Case "-read"
                        Dim Name As String = args(i + 1), FileType As Integer = -1
                        Dim TypeIndex As Integer = "spul".IndexOf(Char.ToLower(Name.Last))
                        If Name.Length > 2 AndAlso Name(Name.Length - 2) = ","c AndAlso TypeIndex >= 0 Then
                            FileType = TypeIndex + 1
                            Name = Name.Substring(0, Name.Length - 2)
                        End If
                        Dim Content As Byte() = Image.ReadFile(ToPetscii(Name), FileType)
                        If Content Is Nothing Then Throw New FileNotFoundException("file not found: " & args(i + 1))
                        File.WriteAllBytes(LinuxPath(args(i + 2)), Content)
                        i += 3
                    Case "-format"
                        If args(i + 2).ToLower <> "d64" Then Throw New NotSupportedException("image type not supported: " & args(i + 2))
                        Dim NameAndId As String() = args(i + 1).Split(","c)
                        Image = DiskImage.Format(ToPetscii(NameAndId(0)), ToPetscii(If(NameAndId.Length > 1, NameAndId(1), "")))
                        ImagePath = LinuxPath(args(i + 3))
                        File.WriteAllBytes(ImagePath, Image.Data)
                        i += 4
                    Case "-unlynx"
                        If DirMaster.ToD64("-l", LinuxPath(args(i + 1)), ImagePath) <> 0 Then Return 1
                        i += 2
                    Case "-zcreate"
                        If DirMaster.ZipToD64(LinuxPath(args(i + 2)), LinuxPath(args(i + 1))) <> 0 Then Return 1
                        i += 3
                    Case Else
                        Throw New NotSupportedException("command not supported by this stand-in: " & args(i))
                End Select
            End While
            Return 0
        Catch ex As Exception
            Console.WriteLine("c1541: " & ex.Message)
            Return 1
        End Try
    End Function

    ''' <summary>
    ''' A name as c1541 takes it: lower-case letters are the C64's upper-case ones ($41-$5A), upper-case
    ''' letters its shifted ones ($C1-$DA); other characters keep their code.
    ''' </summary>
    Private Function ToPetscii(Name As String) As Byte()
        Return Name.Select(Function(c) CByte(If(c >= "a"c AndAlso c <= "z"c, AscW(c) - 32, If(c >= "A"c AndAlso c <= "Z"c, AscW(c) + 128, AscW(c) And 255)))).ToArray
    End Function

End Module
