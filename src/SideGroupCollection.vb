' A typed list of SideGroup items built on PrivateSideButtonCollection, with a factory Add and
' lookup by Key. Option Compare Text makes those Key comparisons case-insensitive.
Option Compare Text

Public Class SideGroupCollection
  Inherits PrivateSideButtonCollection

#Region "Construction"
  Public Sub New()
  End Sub
#End Region


#Region "Operations"
  Public Overloads Function Add(ByVal value As SideGroup) As Integer
    Return MyBase.Add(value)
  End Function
  ''' <summary>
  ''' Creates a SideGroup from key, text and image, appends it, and returns the new group instead of
  ''' its index.
  ''' </summary>
  Public Overloads Function Add(ByVal Key As String, ByVal Text As String, Optional ByVal Image As Image = Nothing) As SideGroup
    Dim g As New SideGroup
    g.Text = Text
    g.Key = Key
    g.Image = Image
    MyBase.Add(g)
    Return g
  End Function
  Public Overloads Sub AddRange(ByVal c() As SideGroup)
    MyBase.AddRange(c)
  End Sub
  Public Overloads Sub Remove(ByVal obj As SideGroup)
    MyBase.Remove(obj)
  End Sub
#End Region
#Region "Features"
  Default Public Overloads Property Item(ByVal index As Integer) As SideGroup
    Get
      Return CType(MyBase.Item(index), SideGroup)
    End Get
    Set(ByVal Value As SideGroup)
      MyBase.Item(index) = Value
    End Set
  End Property
  ''' <summary>
  ''' Returns the first group with a matching Key or Nothing; the setter overwrites only the first
  ''' match and ignores keys that are not found.
  ''' </summary>
  Default Public Overloads Property Item(ByVal Key As String) As SideGroup
    Get
      For Each mi As SideGroup In Me
        If mi.Key = Key Then Return mi
      Next
      Return Nothing
    End Get
    Set(ByVal Value As SideGroup)
      For i As Integer = 0 To Count - 1
        If Item(i).Key = Key Then
          Item(i) = Value
          Return
        End If
      Next
    End Set
  End Property
#End Region

End Class
