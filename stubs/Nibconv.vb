' Stand-in for Tools\nibconv.exe (nibtools), called by C64Archiv as "nibconv -$ <g64> <d64>" for G64 and
' "nibconv <nib> <d64>" for NIB images. A G64 is decoded (GCR) to a D64; a NIB is not: it says so on the
' error output, which C64Archiv takes for failure, and exits non-zero.
Imports System.IO

Module Nibconv

    Function Run(args As String()) As Integer
        Dim Files As String() = args.Where(Function(Arg) Not Arg.StartsWith("-")).Select(AddressOf LinuxPath).ToArray
        Try
            Dim Source As Byte() = File.ReadAllBytes(Files(0))
            If Source.Length < 12 OrElse Text.Encoding.ASCII.GetString(Source, 0, 8) <> "GCR-1541" Then
                Throw New NotSupportedException("not a G64 image (NIB images are not converted by this stand-in): " & Files(0))
            End If
            File.WriteAllBytes(Files(1), DiskImage.FromG64(Source).Data)
            Return 0
        Catch ex As Exception
            Console.Error.WriteLine("nibconv: " & ex.Message)
            Return 1
        End Try
    End Function

End Module
