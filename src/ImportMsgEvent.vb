''' <summary>
''' A message of the import. FileTyp is the icon index shown with it (a FileType, ICON_Error or 0).
''' </summary>
Public Class ImportMsgEvent
    Public Message As String
    Public FileTyp As Integer
    Public MessageTyp As ImportMessageTyp

    Public Sub New(ByVal Message As String, ByVal FileTyp As Integer, ByVal MessageTyp As ImportMessageTyp)
        Me.Message = Message
        Me.FileTyp = FileTyp
        Me.MessageTyp = MessageTyp
    End Sub
End Class
