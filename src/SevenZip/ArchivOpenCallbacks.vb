' Answers the calls made while an archive is opened. Property queries return 0 and leave the value
' untouched, and progress totals and completion counts are ignored. Each volume request opens the
' named file for reading and returns it wrapped in an InStreamWrapper.
Imports System.IO
Imports System.Runtime.InteropServices

Namespace SevenZip
Class ArchivOpenCallbacks
    Implements C64Archiv.IArchiveOpenCallback
    Implements C64Archiv.IArchiveOpenVolumeCallback
    Dim FirstFile As String
    Public Sub New(ByVal FirstSplitFileName As String)
        FirstFile = FirstSplitFileName
    End Sub

    Public Sub New()
    End Sub

    Public Function GetProperty(ByVal propID As ItemPropId, <MarshalAs(UnmanagedType.Interface)> ByRef value As PropVariant) As Integer Implements C64Archiv.IArchiveOpenCallback.GetProperty
        Return 0
    End Function

    Public Function GetStream(<MarshalAs(UnmanagedType.LPWStr)> ByVal name As String, <MarshalAs(UnmanagedType.Interface)> ByRef inStream As IInStream) As Integer Implements IArchiveOpenVolumeCallback.GetStream
        Dim stream As FileStream
        Try
            ' FileShare.ReadWrite lets the volume open even while another handle has it open for
            ' writing. Any failure to open returns 1 with a null stream instead of raising an
            ' exception.
            stream = New FileStream(name, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
            inStream = New InStreamWrapper(stream)
        Catch ex As Exception
            inStream = Nothing
            Return 1
        End Try
        Return 0
    End Function

    Public Sub SetTotal(ByVal files As IntPtr, ByVal bytes As IntPtr) Implements C64Archiv.IArchiveOpenCallback.SetTotal, C64Archiv.IArchiveOpenVolumeCallback.SetTotal

    End Sub

    Public Sub SetCompleted(ByVal files As IntPtr, ByVal bytes As IntPtr) Implements C64Archiv.IArchiveOpenCallback.SetCompleted, C64Archiv.IArchiveOpenVolumeCallback.SetCompleted
    End Sub

End Class
End Namespace
