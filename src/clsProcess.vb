''' <summary>
''' Bundles an action with its file manager, image list, target path and parameter object for one
''' processing step; Result starts as Result_NoChange until the step's code sets it.
''' </summary>
Public Class clsProcess
    Public Action As Actions
    Public FileManager As clsImport
    Public ImageLst As ImageList
    Public ProcessObj As Object
    Public Result As ResultMods
    Public Path As String


    'Path = new in the archive at root
    Public Sub New(ByVal tAction As Actions, ByVal FileMan As clsImport, ByVal ImageListe As ImageList, ByVal tPath As String, ByVal ParamObj As Object)
        Action = tAction
        FileManager = FileMan
        ImageLst = ImageListe
        Path = tPath
        ProcessObj = ParamObj
        Result = ResultMods.Result_NoChange
    End Sub

End Class
