' Stand-in for the Windows kernel32 calls of C64Archiv (FindFirstFile, FindNextFile, FindClose,
' GetShortPathName, GetPrivateProfileString). It does their work with System.IO, so the folder walks,
' the temp folder's cleanup, the open path and the old ini migration run off Windows.
Imports System.IO
Imports System.Text
Imports System.Reflection
Imports System.Runtime.InteropServices

Partial Module modDB

    Private FindHandles As New Dictionary(Of Integer, IEnumerator(Of KeyValuePair(Of String, FileSystemInfo)))
    Private LastFindHandle As Integer

    Private Function LocalPath(ByVal tPath As String) As String
        Return tPath.Replace("\"c, Path.DirectorySeparatorChar)
    End Function

    ''' <summary>
    ''' Opens a search over the folder of fileName (e.g. "C:\dir\*.*") and fills data with its first
    ''' entry; the handle is invalid when the folder is missing or empty.
    ''' </summary>
    Public Function FindFirstFile(ByVal fileName As String, ByVal data As W32Find_Data) As SafeFindHandle
        Dim Handle As New SafeFindHandle, tPath As String = LocalPath(fileName)
        Dim tDir As String = Path.GetDirectoryName(tPath)
        Dim ptr As Integer = -1
        If Directory.Exists(tDir) Then
            ' Like Windows, a folder's walk starts with its "." and ".." entries.
            Dim Folder As New DirectoryInfo(tDir)
            Dim Entries As IEnumerator(Of KeyValuePair(Of String, FileSystemInfo)) = {New KeyValuePair(Of String, FileSystemInfo)(".", Folder), New KeyValuePair(Of String, FileSystemInfo)("..", Folder)}.Concat(
                Folder.GetFileSystemInfos(Path.GetFileName(tPath)).Select(Function(Entry) New KeyValuePair(Of String, FileSystemInfo)(Entry.Name, Entry))).GetEnumerator
            If FillFindData(Entries, data) Then
                LastFindHandle += 1
                ptr = LastFindHandle
                FindHandles(ptr) = Entries
            End If
        End If
        GetType(SafeHandle).GetMethod("SetHandle", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Handle, New Object() {New IntPtr(ptr)})
        Return Handle
    End Function

    Public Function FindNextFile(ByVal hndFindFile As SafeFindHandle, ByVal lpFindFileData As W32Find_Data) As Boolean
        Dim Entries As IEnumerator(Of KeyValuePair(Of String, FileSystemInfo)) = Nothing
        Return FindHandles.TryGetValue(hndFindFile.DangerousGetHandle.ToInt32, Entries) AndAlso FillFindData(Entries, lpFindFileData)
    End Function

    Public Function FindClose(ByVal handle As IntPtr) As Boolean
        Return FindHandles.Remove(handle.ToInt32)
    End Function

    Private Function FillFindData(ByVal Entries As IEnumerator(Of KeyValuePair(Of String, FileSystemInfo)), ByVal data As W32Find_Data) As Boolean
        If Not Entries.MoveNext Then Return False
        Dim Entry As FileSystemInfo = Entries.Current.Value
        data.cFileName = Entries.Current.Key
        data.dwFileAttributes = CInt(Entry.Attributes)
        If TypeOf Entry Is FileInfo Then
            Dim Size As Long = DirectCast(Entry, FileInfo).Length
            data.nFileSizeHigh = CInt(Size >> 32)
            data.nFileSizeLow = BitConverter.ToInt32(BitConverter.GetBytes(Size), 0)
        End If
        Dim Written As Long = Entry.LastWriteTimeUtc.ToFileTimeUtc
        data.ftLastWriteTimeHigh = CUInt(Written >> 32)
        data.ftLastWriteTimeLow = CUInt(Written And &HFFFFFFFFL)
        Dim Created As Long = Entry.CreationTimeUtc.ToFileTimeUtc
        data.ftCreationTimeHigh = CUInt(Created >> 32)
        data.ftCreationTimeLow = CUInt(Created And &HFFFFFFFFL)
        Return True
    End Function

    ''' <summary>
    ''' There are no short names here: the path itself, or 0 when it does not exist.
    ''' </summary>
    Public Function GetShortPathName(ByVal longPath As String, ByVal ShortPath As StringBuilder, ByVal bufferSize As Integer) As Integer
        If Not File.Exists(LocalPath(longPath)) AndAlso Not Directory.Exists(LocalPath(longPath)) Then Return 0
        ShortPath.Length = 0
        ShortPath.Append(longPath)
        Return longPath.Length
    End Function

    ''' <summary>
    ''' Reads key lpKeyName of section [lpApplicationName] of an ini file into lpReturnedString;
    ''' returns the length written, the default when the key is missing. The ini is read in the
    ''' Windows code page, as the ANSI call does.
    ''' </summary>
    Public Function GetPrivateProfileString(ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpDefault As String,
                                            ByRef lpReturnedString As String, ByVal nSize As Integer, ByVal lpFileName As String) As Integer
        Dim Value As String = lpDefault, Section As String = ""
        If File.Exists(LocalPath(lpFileName)) Then
            For Each Line As String In File.ReadAllLines(LocalPath(lpFileName), Encoding.GetEncoding(1252))
                Line = Line.Trim
                If Line.StartsWith("[") AndAlso Line.EndsWith("]") Then
                    Section = Line.Substring(1, Line.Length - 2)
                ElseIf String.Equals(Section, lpApplicationName, StringComparison.OrdinalIgnoreCase) AndAlso Line.Contains("=") AndAlso
                       String.Equals(Line.Substring(0, Line.IndexOf("=")).Trim, lpKeyName, StringComparison.OrdinalIgnoreCase) Then
                    Value = Line.Substring(Line.IndexOf("=") + 1).Trim
                    Exit For
                End If
            Next
        End If
        If Value Is Nothing Then Value = ""
        If Value.Length > nSize - 1 Then Value = Value.Substring(0, nSize - 1)
        lpReturnedString = Value & lpReturnedString.Substring(Math.Min(Value.Length, lpReturnedString.Length))
        Return Value.Length
    End Function

End Module
