Imports System.Runtime.InteropServices

''' <summary>
''' Item properties read through IInArchive.GetProperty.
''' </summary>
Enum ItemPropId As UInteger
    kpidPath = 3
    kpidIsDir = 6
    kpidSize = 7
    kpidMTime = 12
End Enum

''' <summary>
''' Result of one extracted item. Codes below 10 are handed on negated (kUnSupportedMethod as -1).
''' </summary>
Enum OperationResult
    kOK = 0
    kUnSupportedMethod
    kDataError
    kCRCError
    kUnavailable
    kUnexpectedEnd
    kDataAfterEnd
    kIsNotArc
    kHeadersError
    kWrongPassword
End Enum

''' <summary>
''' Index is the archive index of the entry in Stream, or a negated OperationResult with a null
''' stream. A handler sets Index to -1 to stop the extraction.
''' </summary>
Delegate Sub MyEventHandler(ByRef Index As Integer, ByVal Stream As IO.Stream)

''' <summary>
''' The PROPVARIANT the library fills. Only vt and the 8-byte value are read; 24 bytes is its size
''' in 64-bit Windows, where the library copies the whole structure.
''' </summary>
<StructLayout(LayoutKind.Explicit, Size:=24)>
Structure PropVariant
    <FieldOffset(0)> Public vt As UShort
    <FieldOffset(8)> Public Pointer As IntPtr
    <FieldOffset(8)> Public Value As Long

    ''' <summary>
    ''' Returns the value as String (VT_BSTR), Boolean (VT_BOOL), ULong (VT_UI8), Date (VT_FILETIME,
    ''' local time) or Nothing, and frees a string. Off Windows the library's wchar_t has 4 bytes, so
    ''' its BSTR holds UTF-32 after a 4-byte prefix with the length in bytes.
    ''' </summary>
    Public Function GetObject() As Object
        Select Case vt
            Case 8
                Dim Text As String
                If Environment.OSVersion.Platform = PlatformID.Win32NT Then
                    Text = Marshal.PtrToStringBSTR(Pointer)
                Else
                    Dim Bytes(Marshal.ReadInt32(Pointer, -4) - 1) As Byte
                    Marshal.Copy(Pointer, Bytes, 0, Bytes.Length)
                    Text = System.Text.Encoding.UTF32.GetString(Bytes)
                End If
                ' Both SysFreeString and Mono's own BSTR free release the block from its prefix.
                Marshal.FreeBSTR(Pointer)
                Return Text
            Case 11
                Return (Value And &HFFFF) <> 0
            Case 21
                Return CULng(Value)
            Case 64
                Return Date.FromFileTime(Value)
        End Select
        Return Nothing
    End Function
End Structure

<ComImport(), Guid("23170F69-40C1-278A-0000-000300010000"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)>
Interface ISequentialInStream
    Function Read(<Out(), MarshalAs(UnmanagedType.LPArray, SizeParamIndex:=1)> ByVal data() As Byte, ByVal size As UInteger) As UInteger
End Interface

<ComImport(), Guid("23170F69-40C1-278A-0000-000300020000"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)>
Interface ISequentialOutStream
    <PreserveSig()>
    Function Write(<[In](), MarshalAs(UnmanagedType.LPArray, SizeParamIndex:=1)> ByVal data() As Byte, ByVal size As UInteger, ByVal processedSize As IntPtr) As Integer
End Interface

<ComImport(), Guid("23170F69-40C1-278A-0000-000300030000"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)>
Interface IInStream
    Function Read(<Out(), MarshalAs(UnmanagedType.LPArray, SizeParamIndex:=1)> ByVal data() As Byte, ByVal size As UInteger) As UInteger
    Sub Seek(ByVal offset As Long, ByVal seekOrigin As UInteger, ByVal newPosition As IntPtr)
End Interface

<ComImport(), Guid("23170F69-40C1-278A-0000-000300040000"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)>
Interface IOutStream
    <PreserveSig()>
    Function Write(<[In](), MarshalAs(UnmanagedType.LPArray, SizeParamIndex:=1)> ByVal data() As Byte, ByVal size As UInteger, ByVal processedSize As IntPtr) As Integer
    Sub Seek(ByVal offset As Long, ByVal seekOrigin As UInteger, ByVal newPosition As IntPtr)
    <PreserveSig()>
    Function SetSize(ByVal newSize As Long) As Integer
End Interface

''' <summary>
''' Natively only SetTotal and SetCompleted; GetProperty sits behind them and is never called.
''' </summary>
<ComImport(), Guid("23170F69-40C1-278A-0000-000600100000"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)>
Interface IArchiveOpenCallback
    Sub SetTotal(ByVal files As IntPtr, ByVal bytes As IntPtr)
    Sub SetCompleted(ByVal files As IntPtr, ByVal bytes As IntPtr)
    <PreserveSig()>
    Function GetProperty(ByVal propID As ItemPropId, ByRef value As PropVariant) As Integer
End Interface

''' <summary>
''' Natively GetProperty and GetStream. SetTotal takes the GetProperty slot, so the library sees no
''' volume name and opens no further volume; SetCompleted is never called.
''' </summary>
<ComImport(), Guid("23170F69-40C1-278A-0000-000600300000"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)>
Interface IArchiveOpenVolumeCallback
    Sub SetTotal(ByVal files As IntPtr, ByVal bytes As IntPtr)
    <PreserveSig()>
    Function GetStream(<MarshalAs(UnmanagedType.LPWStr)> ByVal name As String, <MarshalAs(UnmanagedType.Interface)> ByRef inStream As IInStream) As Integer
    Sub SetCompleted(ByVal files As IntPtr, ByVal bytes As IntPtr)
End Interface

<ComImport(), Guid("23170F69-40C1-278A-0000-000600200000"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)>
Interface IArchiveExtractCallback
    Sub SetTotal(ByVal total As ULong)
    Sub SetCompleted(<[In]()> ByRef completeValue As ULong)
    <PreserveSig()>
    Function GetStream(ByVal index As UInteger, <Out(), MarshalAs(UnmanagedType.Interface)> ByRef outStream As ISequentialOutStream, ByVal askExtractMode As AskMode) As Integer
    Sub PrepareOperation(ByVal askExtractMode As AskMode)
    Sub SetOperationResult(ByVal resultEOperationResult As OperationResult)
End Interface

''' <summary>
''' Only the first five methods are declared; the archive-property methods after them are unused.
''' </summary>
<ComImport(), Guid("23170F69-40C1-278A-0000-000600600000"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)>
Interface IInArchive
    <PreserveSig()>
    Function Open(ByVal stream As IInStream, ByRef maxCheckStartPosition As ULong, <MarshalAs(UnmanagedType.Interface)> ByVal openArchiveCallback As IArchiveOpenCallback) As Integer
    Sub Close()
    Function GetNumberOfItems() As UInteger
    Sub GetProperty(ByVal index As UInteger, ByVal propID As ItemPropId, ByRef value As PropVariant)
    <PreserveSig()>
    Function Extract(<MarshalAs(UnmanagedType.LPArray, SizeParamIndex:=1)> ByVal indices() As UInteger, ByVal numItems As UInteger, ByVal testMode As Integer, <MarshalAs(UnmanagedType.Interface)> ByVal extractCallback As IArchiveExtractCallback) As Integer
End Interface
