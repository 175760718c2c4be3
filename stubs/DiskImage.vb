' Disk images for the c1541.exe and nibconv.exe stand-ins: a D64 (35 or 40 tracks, with or without error
' bytes), D71 or D81 held in memory with its directory and file chains, a new empty D64 (BAM as the 1541
' keeps it), and a G64 (GCR) image decoded to a D64.
Imports System.IO

Class DiskImage

    Public Data As Byte()
    Public Tracks As Integer
    Private ReadOnly D81 As Boolean

    Public Sub New(Tracks As Integer, Optional D81 As Boolean = False)
        Me.Tracks = Tracks
        Me.D81 = D81
        ReDim Data(Offset(Tracks + 1, 0) - 1)
    End Sub

    ''' <summary>
    ''' Reads a D64, D71 or D81 (known by its size) or a G64 (known by its signature).
    ''' </summary>
    Public Shared Function Load(ImagePath As String) As DiskImage
        Dim Bytes As Byte() = File.ReadAllBytes(ImagePath)
        If Bytes.Length > 12 AndAlso Text.Encoding.ASCII.GetString(Bytes, 0, 8) = "GCR-1541" Then Return FromG64(Bytes)
        Dim Image As DiskImage
        Select Case Bytes.Length
            Case 174848, 175531
                Image = New DiskImage(35)
            Case 196608, 197376
                Image = New DiskImage(40)
            Case 349696, 351062
                Image = New DiskImage(70)
            Case 819200, 822400
                Image = New DiskImage(80, True)
            Case Else
                Throw New InvalidDataException("unknown disk image size " & Bytes.Length)
        End Select
        Array.Copy(Bytes, Image.Data, Image.Data.Length)
        Return Image
    End Function

    ''' <summary>
    ''' A new, empty 35-track D64 with the given PETSCII name and ID.
    ''' </summary>
    Public Shared Function Format(Name As Byte(), Id As Byte()) As DiskImage
        Dim Image As New DiskImage(35)
        With Image
            Dim Bam As Integer = .Offset(18, 0)
            .Data(Bam) = 18
            .Data(Bam + 1) = 1
            .Data(Bam + 2) = &H41
            For Track As Integer = 1 To 35
                For Sector As Integer = 0 To .SectorsPerTrack(Track) - 1
                    .SetFree(Track, Sector, True)
                Next
            Next
            For i As Integer = 144 To 170
                .Data(Bam + i) = &HA0
            Next
            Array.Copy(Name, 0, .Data, Bam + 144, Math.Min(16, Name.Length))
            Array.Copy(Id, 0, .Data, Bam + 162, Math.Min(2, Id.Length))
            .Data(Bam + 165) = &H32
            .Data(Bam + 166) = &H41
            .SetFree(18, 0, False)
            .SetFree(18, 1, False)
            .Data(.Offset(18, 1) + 1) = &HFF
        End With
        Return Image
    End Function

    Public Function SectorsPerTrack(Track As Integer) As Integer
        If D81 Then Return 40
        If Tracks = 70 AndAlso Track > 35 Then Track -= 35
        If Track <= 17 Then Return 21
        If Track <= 24 Then Return 19
        If Track <= 30 Then Return 18
        Return 17
    End Function

    Public Function Offset(Track As Integer, Sector As Integer) As Integer
        Dim Result As Integer = Sector * 256
        For i As Integer = 1 To Track - 1
            Result += SectorsPerTrack(i) * 256
        Next
        Return Result
    End Function

    Private Function ValidSector(Track As Integer, Sector As Integer) As Boolean
        Return Track >= 1 AndAlso Track <= Tracks AndAlso Sector < SectorsPerTrack(Track)
    End Function

    ''' <summary>
    ''' Offsets of the 32-byte directory entries in Data, in directory order (from 18/1, on a D81 from 40/3).
    ''' </summary>
    Private Iterator Function Entries() As IEnumerable(Of Integer)
        Dim Track As Integer = If(D81, 40, 18), Sector As Integer = If(D81, 3, 1), Count As Integer = 0
        While Track <> 0 AndAlso ValidSector(Track, Sector) AndAlso Count < 300
            Dim Block As Integer = Offset(Track, Sector)
            For Entry As Integer = 0 To 7
                Yield Block + Entry * 32
            Next
            Track = Data(Block)
            Sector = Data(Block + 1)
            Count += 1
        End While
    End Function

    ''' <summary>
    ''' The content of the first file whose name matches Pattern (PETSCII, "?" any character, "*" any
    ''' rest) and whose type (1 SEQ, 2 PRG, 3 USR, 4 REL; -1 any) fits; Nothing if none does.
    ''' </summary>
    Public Function ReadFile(Pattern As Byte(), FileType As Integer) As Byte()
        For Each Entry As Integer In Entries()
            If Data(Entry + 2) <> 0 AndAlso (FileType < 0 OrElse (Data(Entry + 2) And 7) = FileType) AndAlso NameMatches(Pattern, Entry + 5) Then
                Return ReadChain(Data(Entry + 3), Data(Entry + 4))
            End If
        Next
        Return Nothing
    End Function

    Private Function NameMatches(Pattern As Byte(), NameOffset As Integer) As Boolean
        Dim Length As Integer = 0
        While Length < 16 AndAlso Data(NameOffset + Length) <> &HA0
            Length += 1
        End While
        For i As Integer = 0 To Pattern.Length - 1
            If Pattern(i) = 42 Then Return True
            If i >= Length OrElse (Pattern(i) <> 63 AndAlso Pattern(i) <> Data(NameOffset + i)) Then Return False
        Next
        Return Pattern.Length = Length
    End Function

    ''' <summary>
    ''' Follows a file's track/sector chain; the last block's sector byte is the index of its last data byte.
    ''' </summary>
    Private Function ReadChain(Track As Integer, Sector As Integer) As Byte()
        Dim Content As New MemoryStream
        Dim Blocks As Integer = 0
        While Track <> 0
            If Not ValidSector(Track, Sector) OrElse Blocks * 256 > Data.Length Then Throw New InvalidDataException("broken file chain")
            Dim Block As Integer = Offset(Track, Sector)
            Track = Data(Block)
            Sector = Data(Block + 1)
            Content.Write(Data, Block + 2, If(Track = 0, Math.Max(0, Sector - 1), 254))
            Blocks += 1
        End While
        Return Content.ToArray
    End Function

    Private Function IsFree(Track As Integer, Sector As Integer) As Boolean
        Return (Data(Offset(18, 0) + Track * 4 + 1 + Sector \ 8) And (1 << (Sector Mod 8))) <> 0
    End Function

    ''' <summary>
    ''' Sets a block's bit in the BAM (18/0: per track a free count and three bitmap bytes).
    ''' </summary>
    Private Sub SetFree(Track As Integer, Sector As Integer, Free As Boolean)
        If IsFree(Track, Sector) = Free Then Return
        Dim Entry As Integer = Offset(18, 0) + Track * 4
        Data(Entry + 1 + Sector \ 8) = Data(Entry + 1 + Sector \ 8) Xor CByte(1 << (Sector Mod 8))
        Data(Entry) = CByte(Data(Entry) + If(Free, 1, -1))
    End Sub

#Region "G64"

    ' 5-bit GCR codes of the nibbles 0 to F.
    Private Shared ReadOnly GcrCodes As Integer() = {&HA, &HB, &H12, &H13, &HE, &HF, &H16, &H17, &H9, &H19, &H1A, &H1B, &HD, &H1D, &H1E, &H15}

    ''' <summary>
    ''' Decodes the full tracks of a G64 ("GCR-1541", track count at 9, track offsets from 12, each track
    ''' a length word and its GCR bytes) to a D64; 40 tracks only when tracks 36 to 40 hold sectors.
    ''' </summary>
    Public Shared Function FromG64(G64 As Byte()) As DiskImage
        Dim Image As New DiskImage(40)
        Dim Found(40) As Boolean
        For Track As Integer = 1 To Math.Min(40, (G64(9) + 1) \ 2)
            Dim TrackOffset As Integer = BitConverter.ToInt32(G64, 12 + (Track - 1) * 8)
            If TrackOffset > 0 Then
                Dim TrackBytes(G64(TrackOffset) + G64(TrackOffset + 1) * 256 - 1) As Byte
                Array.Copy(G64, TrackOffset + 2, TrackBytes, 0, TrackBytes.Length)
                Found(Track) = Image.DecodeTrack(TrackBytes, Track)
            End If
        Next
        If Not Found(18) Then Throw New InvalidDataException("no directory track in the G64")
        If Not Found.Skip(36).Contains(True) Then
            Image.Tracks = 35
            ReDim Preserve Image.Data(Image.Offset(36, 0) - 1)
        End If
        Return Image
    End Function

    ''' <summary>
    ''' Stores every sector of a GCR track whose header (08, checksum, sector, track, ID) and data block
    ''' (07, 256 bytes, checksum) follow a sync (10 or more 1 bits) and check; the track is read as a
    ''' ring, from its second turn on, so that a sync or block across the end is read whole.
    ''' </summary>
    Private Function DecodeTrack(TrackBytes As Byte(), Track As Integer) As Boolean
        Dim Bits As Integer = TrackBytes.Length * 8, Ones As Integer = 0, Sector As Integer = -1, Stored As Boolean = False
        For Position As Integer = 0 To 3 * Bits - 1
            If GcrBit(TrackBytes, Position) = 1 Then
                Ones += 1
                Continue For
            End If
            If Ones >= 10 AndAlso Position >= Bits Then
                Dim Header As Byte() = GcrDecode(TrackBytes, Position, 8)
                If Header Is Nothing Then
                    Sector = -1
                ElseIf Header(0) = 8 Then
                    Sector = If(Header(3) = Track AndAlso Header(1) = (Header(2) Xor Header(3) Xor Header(4) Xor Header(5)), Header(2), -1)
                ElseIf Header(0) = 7 AndAlso Sector >= 0 AndAlso Sector < SectorsPerTrack(Track) Then
                    Dim Block As Byte() = GcrDecode(TrackBytes, Position, 260)
                    Dim Sum As Integer = 0
                    If Block IsNot Nothing Then Sum = Block.Skip(1).Take(256).Aggregate(0, Function(x, y) x Xor y) Xor Block(257)
                    If Block IsNot Nothing AndAlso Sum = 0 Then
                        Array.Copy(Block, 1, Data, Offset(Track, Sector), 256)
                        Stored = True
                    End If
                    Sector = -1
                End If
            End If
            Ones = 0
        Next
        Return Stored
    End Function

    Private Shared Function GcrBit(TrackBytes As Byte(), Position As Integer) As Integer
        Position = Position Mod (TrackBytes.Length * 8)
        Return (TrackBytes(Position \ 8) >> (7 - Position Mod 8)) And 1
    End Function

    ''' <summary>
    ''' Count bytes from the GCR bits at Position (ten bits a byte, high nibble first); Nothing on a bad code.
    ''' </summary>
    Private Shared Function GcrDecode(TrackBytes As Byte(), Position As Integer, Count As Integer) As Byte()
        Dim Result(Count - 1) As Byte
        For i As Integer = 0 To 2 * Count - 1
            Dim Code As Integer = 0
            For b As Integer = 0 To 4
                Code = Code * 2 + GcrBit(TrackBytes, Position + i * 5 + b)
            Next
            Dim Nibble As Integer = Array.IndexOf(GcrCodes, Code)
            If Nibble < 0 Then Return Nothing
            Result(i \ 2) = CByte(Result(i \ 2) * 16 + Nibble)
        Next
        Return Result
    End Function

#End Region

End Class
