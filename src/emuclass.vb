''' <summary>
''' Profil Parameter
''' </summary>
Public Class strParam
    ''' <summary>
    ''' Reihenfolge
    ''' </summary>
    Public ID As Integer
    ''' <summary>
    ''' Kommandozeilen Parameter
    ''' </summary>
    Public Param As String
    ''' <summary>
    ''' Aktiv
    ''' </summary>
    Public Aktiv As Boolean
    ''' <summary>
    ''' Empty Constructor
    ''' </summary>
    Sub New()

    End Sub
    ''' <summary>
    ''' Constructor
    ''' </summary>
    ''' <param name="tParam">Parameter string</param>
    ''' <param name="fAktiv">Is active ?</param>
    Sub New(ByVal tParam As String, ByVal fAktiv As Boolean, ByVal iID As Integer)
        ' Param is stored exactly as given, with no trimming or check, so an empty string or
        ' Nothing is kept too.
        Param = tParam
        ' The on/off state belongs to the parameter itself, so a switched-off parameter can stay
        ' in its profile.
        Aktiv = fAktiv
        ' The ID comes last in the argument list, after the string and the flag, even though it
        ' sets the order.
        ID = iID
    End Sub


End Class
''' <summary>
''' Profil Class
''' </summary>
Public Class strProfile
    ''' <summary>
    ''' ID
    ''' </summary>
    Public ID As Integer
    ''' <summary>
    ''' Aktiv
    ''' </summary>
    Public Aktiv As Boolean
    ''' <summary>
    ''' Profile Name
    ''' </summary>
    Public Name As String
    ''' <summary>
    ''' List of parameter types
    ''' </summary>
    Public Params As Dictionary(Of Integer, strParam)


End Class
''' <summary>
''' Emulatoren List
''' </summary>
Public Class strEmu
    ''' <summary>
    ''' ID
    ''' </summary>
    Public ID As Integer
    ''' <summary>
    ''' Aktiv
    ''' </summary>
    Public Aktiv As Boolean
    ''' <summary>
    ''' Emulator type
    ''' </summary>
    Public EmulType As Emutype
    ''' <summary>
    ''' Emulator Name
    ''' </summary>
    Public Name As String
    ''' <summary>
    ''' Emulator path
    ''' </summary>
    Public Path As String
    ''' <summary>
    ''' Profiles
    ''' </summary>
    Public Profils As Dictionary(Of Integer, strProfile)


End Class
