' Adapts .NET streams to the archive interop's stream interfaces. The base wrapper owns the
' wrapped stream and forwards seeks, writing the new position through the caller's pointer when
' one is given. The input wrapper forwards reads, and the output wrapper presizes its target and
' clips each write to a byte limit. MainZipFile separately holds paths, counters and a list of
' pending files.
#Region "Stream wrappers"
Namespace SevenZip
Public Class MainZipFile
    Public Cancel As Boolean
    Public Property Unpackpath As String
    Public Property OrgFilePath As String
    Public Property TempPath As String
    Public Property MaxEntries As Integer
    Public Property RefreshCount As Integer
    Public Property StatusBarID As Integer = 0
    Public Property UnzippedCount As Integer = -1
    Public TodoUnzippedTempFiles As List(Of FileSearchInfo)
End Class
End Namespace
''' <summary>
''' Wraps an <see cref="System.IO.Stream"/> object.
''' </summary>
Class StreamWrapper
    Implements IDisposable
    ''' <summary>
    ''' Stream that is wrapped.
    ''' </summary>
    Protected BaseStream As System.IO.Stream

    Protected Sub New(ByVal baseStream As System.IO.Stream)
        Me.BaseStream = baseStream
    End Sub

    ''' <summary>
    ''' Disposing the wrapper closes the wrapped stream, so that stream cannot be used after the
    ''' wrapper is released.
    ''' </summary>
    Public Sub Dispose() Implements System.IDisposable.Dispose
        BaseStream.Close()
    End Sub

    Public Overridable Sub Seek(ByVal offset As Int64, ByVal seekOrigin As UInteger, ByVal newPosition As IntPtr)
        ' The raw origin is cast straight to SeekOrigin, so 0, 1 and 2 mean begin, current and
        ' end.
        Dim position As Int64 = BaseStream.Seek(offset, CType(seekOrigin, System.IO.SeekOrigin))
        If newPosition <> IntPtr.Zero Then
            System.Runtime.InteropServices.Marshal.WriteInt64(newPosition, position)
        End If
    End Sub

End Class

''' <summary>
''' Wraps an <see cref="System.IO.Stream"/> object and implements the <see cref="ISequentialInStream"/> and <see cref="IInStream"/> interfaces.
''' </summary>
Class InStreamWrapper
    Inherits StreamWrapper
    Implements ISequentialInStream
    Implements IInStream

    Public Sub New(ByVal baseStream As System.IO.Stream)
        MyBase.New(baseStream)
    End Sub

    Public Function Read(ByVal data() As Byte, ByVal size As UInteger) As UInteger Implements ISequentialInStream.Read, IInStream.Read
        Return CType(BaseStream.Read(data, 0, CType(size, Integer)), UInteger)
    End Function

    Private Shadows Sub Seek(ByVal offset As Int64, ByVal seekOrigin As UInteger, ByVal newPosition As IntPtr) Implements IInStream.Seek
        MyBase.Seek(offset, seekOrigin, newPosition)
    End Sub
End Class

''' <summary>
''' Wraps an <see cref="System.IO.Stream"/> object and implements the <see cref="ISequentialOutStream"/> and <see cref="IOutStream"/> interfaces.
''' </summary>
Class OutStreamWrapper
    Inherits StreamWrapper
    Implements ISequentialOutStream
    Implements IOutStream
    Dim MaxSizeNeeded As Integer

    Public Sub New(ByVal baseStream As System.IO.Stream)
        MyBase.New(baseStream)
    End Sub
    Public Sub New(ByVal baseStream As System.IO.Stream, ByVal MaxReadSize As Integer)
        MyBase.New(baseStream)
        MaxSizeNeeded = MaxReadSize
        ' Setting the length up front sizes the stream to the limit while the position stays at 0,
        ' so written data fills it from the start and any unwritten tail stays zero.
        SetSize(MaxReadSize)
    End Sub

    Public Function SetSize(ByVal newSize As Long) As Integer Implements IOutStream.SetSize
        BaseStream.SetLength(newSize)
        Return 0
    End Function

    Public Function Write(ByVal data() As Byte, ByVal size As UInteger, ByVal processedSize As IntPtr) As Integer Implements ISequentialOutStream.Write, IOutStream.Write
        Dim i As Integer = CInt(size)
        ' The limit applies to each call separately, not to the running total. With a limit of
        ' 100, a 4096-byte block writes 100 bytes, and two 80-byte calls write 160.
        If i < MaxSizeNeeded Then
            BaseStream.Write(data, 0, i)
        Else
            BaseStream.Write(data, 0, MaxSizeNeeded)
        End If
        ' The full requested size is reported as processed even when fewer bytes were written, so
        ' the caller sees the whole block as consumed.
        If processedSize <> IntPtr.Zero Then
            System.Runtime.InteropServices.Marshal.WriteInt32(processedSize, i)
        End If
        Return 0
    End Function

    ''' <summary>
    ''' Seeking an output stream does nothing and reports no position.
    ''' </summary>
    Private Shadows Sub Seek(ByVal offset As Int64, ByVal seekOrigin As UInteger, ByVal newPosition As IntPtr) Implements IOutStream.Seek
    End Sub
End Class
#End Region
