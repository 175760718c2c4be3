Imports System.IO
Imports System.Runtime.InteropServices

''' <summary>
''' An archive read through the 7-Zip library at dllPath (7z.dll; off Windows Debian's 7z.so laid
''' there under that name). The format follows the extension of OrgFilePath, or of Unpackpath for
''' an archive handed over as a stream. Entries are listed on opening.
''' </summary>
Public Class ArchiveFile
    Implements IDisposable

    Public Delegate Sub MemoryExt(ByRef ZipFile As SevenZip.MainZipFile, ByVal ActEntry As SevenZip.Entry, ByVal EntryStream As Stream)
    Public Event CallBack As MemoryExt

    Public zipFileEntry As SevenZip.MainZipFile
    Public Entries As New List(Of SevenZip.Entry)

    Private Shared ReadOnly OnWindows As Boolean = Environment.OSVersion.Platform = PlatformID.Win32NT
    Private ReadOnly LibraryPath As String
    Private Library As IntPtr
    Private FormatID As Guid
    Private BaseStream As Stream
    Private Archive As IInArchive
    Private CallBackError As Exception
    Private LastIndex As Integer

    Private Declare Unicode Function LoadLibrary Lib "kernel32" Alias "LoadLibraryW" (ByVal fileName As String) As IntPtr
    Private Declare Ansi Function GetProcAddress Lib "kernel32" (ByVal handle As IntPtr, ByVal name As String) As IntPtr
    Private Declare Function FreeLibrary Lib "kernel32" (ByVal handle As IntPtr) As Boolean
    Private Declare Ansi Function dlopen Lib "libdl.so.2" (ByVal fileName As String, ByVal flags As Integer) As IntPtr
    Private Declare Ansi Function dlsym Lib "libdl.so.2" (ByVal handle As IntPtr, ByVal name As String) As IntPtr
    Private Declare Function dlclose Lib "libdl.so.2" (ByVal handle As IntPtr) As Integer

    Private Delegate Function CreateObjectFunction(ByRef classID As Guid, ByRef interfaceID As Guid, ByRef outObject As IntPtr) As Integer

    Public Sub New(ByVal main As SevenZip.MainZipFile, ByVal dllPath As String)
        Me.New(New FileStream(main.OrgFilePath, FileMode.Open, FileAccess.Read, FileShare.ReadWrite), main, dllPath, main.OrgFilePath)
    End Sub

    Public Sub New(ByVal stream As Stream, ByVal main As SevenZip.MainZipFile, ByVal dllPath As String)
        Me.New(stream, main, dllPath, main.Unpackpath)
    End Sub

    Private Sub New(ByVal stream As Stream, ByVal main As SevenZip.MainZipFile, ByVal dllPath As String, ByVal archiveName As String)
        zipFileEntry = main
        BaseStream = stream
        LibraryPath = dllPath
        Try
            ' dlopen gets no path mapping, so the program's "\" separators are turned into the OS's.
            If OnWindows Then
                Library = LoadLibrary(dllPath)
            Else
                Library = dlopen(dllPath.Replace("\"c, Path.DirectorySeparatorChar), 2)
            End If
            If Library = IntPtr.Zero Then Throw New SevenZipException("7-Zip library not loaded: " & dllPath)
            Select Case archiveName.Substring(archiveName.LastIndexOf("."c) + 1).ToUpper
                Case "ZIP" : FormatID = ClassID(&H1)
                Case "LHA" : FormatID = ClassID(&H6)
                Case "7Z" : FormatID = ClassID(&H7)
                Case "ISO" : FormatID = ClassID(&HE7)
                Case "TAR" : FormatID = ClassID(&HEE)
                Case "GZ" : FormatID = ClassID(&HEF)
                Case "RAR"
                    ' RAR5 starts "Rar!" 1A 07 01, RAR4 "Rar!" 1A 07 00.
                    Dim Signature(6) As Byte
                    stream.Read(Signature, 0, 7)
                    stream.Position = 0
                    FormatID = ClassID(If(Signature(6) = 1, &HCC, &H3))
                Case Else
                    Throw New SevenZipException("Unknown archive format: " & archiveName)
            End Select
            Archive = OpenArchive(stream)
            For Index As UInteger = 1 To Archive.GetNumberOfItems
                Dim ActEntry As New SevenZip.Entry With {.Archive = Me, .Index = Index - 1UI}
                ActEntry.FileName = If(GetProperty(Archive, ActEntry.Index, ItemPropId.kpidPath), "").ToString.Replace("/"c, "\"c)
                ActEntry.IsFolder = If(GetProperty(Archive, ActEntry.Index, ItemPropId.kpidIsDir), False)
                ActEntry.Size = If(GetProperty(Archive, ActEntry.Index, ItemPropId.kpidSize), 0UL)
                ActEntry.LastWriteTime = If(GetProperty(Archive, ActEntry.Index, ItemPropId.kpidMTime), Date.MinValue)
                Entries.Add(ActEntry)
            Next
        Catch
            Dispose()
            Throw
        End Try
    End Sub

    Private Shared Function ClassID(ByVal format As Integer) As Guid
        Return New Guid("23170F69-40C1-278A-1000-000110" & format.ToString("X2") & "0000")
    End Function

    Private Shared Function GetProperty(ByVal Reader As IInArchive, ByVal Index As UInteger, ByVal PropID As ItemPropId) As Object
        Dim Value As New PropVariant
        Reader.GetProperty(Index, PropID, Value)
        Return Value.GetObject
    End Function

    ''' <summary>
    ''' Makes a handler for the format through the library's CreateObject and opens Source with it.
    ''' </summary>
    Private Function OpenArchive(ByVal Source As Stream) As IInArchive
        Dim Proc As IntPtr = If(OnWindows, GetProcAddress(Library, "CreateObject"), dlsym(Library, "CreateObject"))
        Dim Create As CreateObjectFunction = CType(Marshal.GetDelegateForFunctionPointer(Proc, GetType(CreateObjectFunction)), CreateObjectFunction)
        Dim InterfaceID As Guid = GetType(IInArchive).GUID, Unknown As IntPtr
        If Create(FormatID, InterfaceID, Unknown) <> 0 Then Throw New SevenZipException("7-Zip format not supported")
        Dim Reader As IInArchive = CType(Marshal.GetObjectForIUnknown(Unknown), IInArchive)
        Marshal.Release(Unknown)
        Source.Position = 0
        If Reader.Open(New InStreamWrapper(Source), 1 << 15, New SevenZip.ArchivOpenCallbacks) <> 0 Then
            Marshal.ReleaseComObject(Reader)
            Throw New SevenZipException("Archive cannot be opened")
        End If
        Return Reader
    End Function

    ''' <summary>
    ''' Hands every entry to CallBack: files with their unpacked data in a MemoryStream, empty files and
    ''' files over 1,500,000,000 bytes with an empty one (Entry.Extract writes those), folders not at
    ''' all. A failed entry comes with a null stream, its name and its OperationResult in Result.
    ''' Setting zipFileEntry.Cancel in the handler stops the extraction.
    ''' </summary>
    Public Sub ExtractToStream()
        Dim Sizes As New List(Of Integer)
        For Each ActEntry As SevenZip.Entry In Entries
            If ActEntry.IsFolder Then
                Sizes.Add(0)
            ElseIf ActEntry.Size = 0 Then
                Sizes.Add(1)
            Else
                Sizes.Add(CInt(Math.Min(ActEntry.Size, 1500000001UL)))
            End If
        Next
        Dim Callback As New SevenZip.ArchiveStreamsCallback(Sizes)
        AddHandler Callback.Seven7CallBack, AddressOf StreamCallBack
        CallBackError = Nothing
        LastIndex = -1
        Archive.Extract(Nothing, &HFFFFFFFFUI, 0, Callback)
        RemoveHandler Callback.Seven7CallBack, AddressOf StreamCallBack
        ' An exception must not pass through the library; it stops the extraction and is thrown here.
        If CallBackError IsNot Nothing Then Throw CallBackError
    End Sub

    Private Sub StreamCallBack(ByRef Index As Integer, ByVal EntryStream As Stream)
        Try
            If Index >= 0 Then
                LastIndex = Index
                RaiseEvent CallBack(zipFileEntry, Entries(Index), EntryStream)
                If zipFileEntry.Cancel Then Index = -1
            Else
                ' The failed entry is the first file after the one handed over last (folders are
                ' not handed over, an entry's data comes before its result).
                Dim Failed As Integer = Entries.FindIndex(LastIndex + 1, Function(Item) Not Item.IsFolder)
                If Failed >= 0 Then LastIndex = Failed
                RaiseEvent CallBack(zipFileEntry, New SevenZip.Entry With {.FileName = If(Failed < 0, "", Entries(Failed).FileName), .Result = CType(-Index, OperationResult)}, Nothing)
            End If
        Catch ex As Exception
            CallBackError = ex
            Index = -1
        End Try
    End Sub

    ''' <summary>
    ''' Writes one entry into Target through a handler and a stream of its own: an extraction running
    ''' on this archive may read BaseStream from another thread meanwhile.
    ''' </summary>
    Friend Sub ExtractEntry(ByVal Index As UInteger, ByVal Target As Stream, ByVal Size As ULong)
        Dim Source As Stream
        If TypeOf BaseStream Is FileStream Then
            Source = New FileStream(CType(BaseStream, FileStream).Name, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
        Else
            Source = New MemoryStream(CType(BaseStream, MemoryStream).GetBuffer, 0, CInt(BaseStream.Length), False)
        End If
        Using Source
            Dim Reader As IInArchive = OpenArchive(Source)
            Try
                If Reader.Extract(New UInteger() {Index}, 1, 0, New SevenZip.ArchiveStreamCallback(Target, CInt(Math.Min(Size, Integer.MaxValue)))) <> 0 Then
                    Throw New SevenZipException("Entry cannot be extracted")
                End If
            Finally
                Reader.Close()
                Marshal.ReleaseComObject(Reader)
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' For a .tar.gz: file is "X.TAR\DIR\NAME" (any case); the tar member DIR\NAME is written to
    ''' destination\file. file "" writes every member, below destination\X.TAR. Returns False when
    ''' nothing was written.
    ''' </summary>
    Public Function ExtractFileFromTarFile(ByVal file As String, ByVal destination As String) As Boolean
        Dim Member As String = file.Substring(file.IndexOf("\"c) + 1), Extracted As Boolean
        Using TarStream As New MemoryStream
            ExtractEntry(0, TarStream, Entries(0).Size)
            Using Tar As New ArchiveFile(TarStream, New SevenZip.MainZipFile With {.Unpackpath = "x.tar"}, LibraryPath)
                For Each TarEntry As SevenZip.Entry In Tar.Entries
                    If If(file = "", Not TarEntry.IsFolder, String.Compare(TarEntry.FileName, Member, True) = 0) Then
                        Dim Target As String = destination & "\" & If(file = "", GetOnlyFileName(GetFileName(zipFileEntry.OrgFilePath)) & "\" & TarEntry.FileName, file)
                        Directory.CreateDirectory(Target.Substring(0, Target.LastIndexOf("\"c)))
                        TarEntry.Extract(Target, False)
                        Extracted = True
                    End If
                Next
            End Using
        End Using
        Return Extracted
    End Function

    ''' <summary>
    ''' Closes the archive and its stream and frees the library.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        If Archive IsNot Nothing Then
            Archive.Close()
            Marshal.ReleaseComObject(Archive)
            Archive = Nothing
        End If
        If BaseStream IsNot Nothing Then BaseStream.Close()
        If Library <> IntPtr.Zero Then
            If OnWindows Then FreeLibrary(Library) Else dlclose(Library)
            Library = IntPtr.Zero
        End If
    End Sub
End Class

Namespace SevenZip
    ''' <summary>
    ''' One item of an ArchiveFile. FileName is its inner path with "\" separators.
    ''' </summary>
    Public Class Entry
        Public Property FileName As String = ""
        Public Property Size As ULong
        Public Property LastWriteTime As Date
        Friend IsFolder As Boolean
        Friend Result As OperationResult
        Friend Index As UInteger
        Friend Archive As ArchiveFile

        ''' <summary>
        ''' Writes the entry to the file path; also inside CallBack while ExtractToStream runs.
        ''' preserveTime sets the file's time to LastWriteTime.
        ''' </summary>
        Public Sub Extract(ByVal path As String, ByVal preserveTime As Boolean)
            Using Target As New FileStream(path, FileMode.Create, FileAccess.Write)
                Archive.ExtractEntry(Index, Target, Size)
            End Using
            If preserveTime Then File.SetLastWriteTime(path, LastWriteTime)
        End Sub
    End Class
End Namespace
