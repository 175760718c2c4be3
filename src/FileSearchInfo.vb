''' <summary>
''' Describes one file found for the import: its place on disk (Path) or in an archive (Path is
''' the archive, UnpackPath the inner path, "" when not archived) and what was read from it.
''' </summary>
Public Class FileSearchInfo
    Public Path As String = ""
    Public FileName As String = ""
    Public UnpackPath As String = ""
    Public OriginalZipFilePath As String = ""
    ''' <summary>
    ''' Upper case, without the dot.
    ''' </summary>
    Public FileExtension As String = ""
    Public C64ImageName As String
    Public C64Extension As String
    Public FileTyp As FileType
    Public FileLen As Long
    Public FileChanged As Date
    ''' <summary>
    ''' -1 marks a Z64 part that is still archived.
    ''' </summary>
    Public FileID As Integer
    Public C64FileLen As Integer
    ''' <summary>
    ''' Nothing is stored as NULL.
    ''' </summary>
    Public BlocksFree As Integer?
    Public C64List As List(Of strC64Entry)
    Public UnzippedStream As IO.Stream

    Public Sub New()
    End Sub

    Public Sub New(ByVal tPath As String, ByVal tFileName As String, ByVal tUnpackPath As String)
        Path = tPath
        FileName = tFileName
        UnpackPath = tUnpackPath
    End Sub
End Class
