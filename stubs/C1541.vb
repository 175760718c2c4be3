' Stand-in for Tools\c1541.exe, VICE's disk image tool, with the commands C64Archiv calls:
'   -attach <image> -read <name>,<p|s|l> <file>    a file out of a D64, D71, D81 or G64 image
'   -format <name>,<id> d64 <image> -unlynx <lnx>   a Lynx archive written into a new D64
'   -zcreate <image> <n!name>                        a four-file Zipcode set (1!name to 4!name) to a D64
' The commands run in order on the attached image; any other is not supported: it says so and fails.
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
                        Unlynx(File.ReadAllBytes(LinuxPath(args(i + 1))), Image)
                        File.WriteAllBytes(ImagePath, Image.Data)
                        i += 2
                    Case "-zcreate"
                        File.WriteAllBytes(LinuxPath(args(i + 1)), ZipCode(LinuxPath(args(i + 2))).Data)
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

    ''' <summary>
    ''' Writes the files of a Lynx archive into the image. After the BASIC loader the line " n  *LYNX ..."
    ''' gives the directory's size in 254-byte blocks, the next line the number of files, then per file the
    ''' lines name, blocks, type (P, S, U; R is not taken) and size of the last block + 1. The files follow
    ''' the directory, each in whole 254-byte blocks.
    ''' </summary>
    Private Sub Unlynx(Lynx As Byte(), Image As DiskImage)
        Dim Signature As Integer = Text.Encoding.ASCII.GetString(Lynx, 0, Math.Min(Lynx.Length, 1024)).IndexOf("*LYNX")
        If Signature < 0 Then Throw New InvalidDataException("not a Lynx archive")
        Dim Position As Integer = Array.LastIndexOf(Lynx, CByte(13), Signature) + 1
        Dim DataPosition As Integer = CInt(Val(LineText(Lynx, Position))) * 254
        Dim Count As Integer = CInt(Val(LineText(Lynx, Position)))
        For i As Integer = 1 To Count
            Dim Name As Byte() = Line(Lynx, Position).TakeWhile(Function(b) b <> &HA0).ToArray
            Dim Blocks As Integer = CInt(Val(LineText(Lynx, Position)))
            Dim TypeLetter As String = LineText(Lynx, Position).Trim
            Dim FileType As Integer = "SPU".IndexOf(TypeLetter) + 1
            If TypeLetter = "" OrElse FileType = 0 Then Throw New NotSupportedException("Lynx file type not supported: " & TypeLetter)
            Dim Size As Integer = (Blocks - 1) * 254 + CInt(Val(LineText(Lynx, Position))) - 1
            Dim Content(Math.Max(0, Math.Min(Size, Lynx.Length - DataPosition)) - 1) As Byte
            Array.Copy(Lynx, DataPosition, Content, 0, Content.Length)
            Image.WriteFile(Name, FileType, Content)
            DataPosition += Blocks * 254
        Next
    End Sub

    ''' <summary>
    ''' The bytes up to the next carriage return; Position moves past it.
    ''' </summary>
    Private Function Line(Bytes As Byte(), ByRef Position As Integer) As Byte()
        Dim LineEnd As Integer = Array.IndexOf(Bytes, CByte(13), Position)
        If LineEnd < 0 Then Throw New InvalidDataException("Lynx directory cut short")
        Dim Result As Byte() = Bytes.Skip(Position).Take(LineEnd - Position).ToArray
        Position = LineEnd + 1
        Return Result
    End Function

    Private Function LineText(Bytes As Byte(), ByRef Position As Integer) As String
        Return Text.Encoding.ASCII.GetString(Line(Bytes, Position))
    End Function

    ''' <summary>
    ''' A D64 from the four Zipcode files 1!name to 4!name beside PartPath (any of them). Each starts with
    ''' a load address, the first also with the disk ID; then sectors: track (bits 6-7: 00 plain 256 bytes,
    ''' 40 one fill byte, 80 length, marker and run-length coded bytes, where marker, count, value is a
    ''' run), sector, data.
    ''' </summary>
    Private Function ZipCode(PartPath As String) As DiskImage
        Dim Folder As String = Path.GetDirectoryName(PartPath), Name As String = Path.GetFileName(PartPath)
        If Name.Length > 2 AndAlso Name(1) = "!"c AndAlso "1234".Contains(Name(0)) Then Name = Name.Substring(2)
        Dim Image As New DiskImage(35)
        For Part As Integer = 1 To 4
            Dim Zip As Byte() = File.ReadAllBytes(Path.Combine(Folder, Part & "!" & Name))
            Dim Position As Integer = If(Part = 1, 4, 2)
            While Position < Zip.Length
                Dim Track As Integer = Zip(Position) And &H3F, Sector As Integer = Zip(Position + 1)
                If Track < 1 OrElse Track > 35 OrElse Sector >= Image.SectorsPerTrack(Track) Then Throw New InvalidDataException("bad sector in " & Part & "!" & Name)
                Dim Block As Integer = Image.Offset(Track, Sector)
                Select Case Zip(Position) And &HC0
                    Case 0
                        Array.Copy(Zip, Position + 2, Image.Data, Block, 256)
                        Position += 258
                    Case &H40
                        For i As Integer = 0 To 255
                            Image.Data(Block + i) = Zip(Position + 2)
                        Next
                        Position += 3
                    Case &H80
                        Dim Marker As Byte = Zip(Position + 3), RunEnd As Integer = Position + 4 + Zip(Position + 2)
                        Position += 4
                        While Position < RunEnd
                            If Zip(Position) = Marker Then
                                For i As Integer = 1 To Zip(Position + 1)
                                    Image.Data(Block) = Zip(Position + 2)
                                    Block += 1
                                Next
                                Position += 3
                            Else
                                Image.Data(Block) = Zip(Position)
                                Block += 1
                                Position += 1
                            End If
                        End While
                    Case Else
                        Throw New InvalidDataException("bad sector in " & Part & "!" & Name)
                End Select
            End While
        Next
        Return Image
    End Function

End Module
