''' <summary>
''' Keeps an ordered list of SideButton objects and relays their events, so a listener can subscribe
''' once to the collection instead of to every button. Each insert path attaches four button events
''' to the RaiseButton methods, and each removal path detaches them first, which keeps subscriptions
''' in step with the stored buttons. Most list edits then raise Changed with the collection as
''' sender, while relayed events keep the originating button as sender. Items must be SideButton
''' instances, because every insert and removal casts to that type.
''' </summary>
<Serializable()> _
<System.ComponentModel.Browsable(False)> _
<System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
Public Class PrivateSideButtonCollection
  Inherits ArrayList


  Public Event Changed(ByVal sender As Object, ByVal e As System.EventArgs)
  Public Event VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs)
  Public Event EnsureVisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs)
  Public Event AfterAddButton(ByVal sender As Object, ByVal e As System.EventArgs)
  Public Event AfterRemoveButton(ByVal sender As Object, ByVal e As System.EventArgs)
  Public Event ButtonChanged(ByVal sender As Object, ByVal e As SideButton.ButtonChangedEventArgs)


  Public Overrides Function Add(ByVal value As Object) As Integer
    ' The button is stored first and then hooked. Changed comes last, so listeners see the button
    ' already in the list with its events wired.
    Dim retval As Integer = MyBase.Add(value)

    AddButtonHandler(CType(value, SideButton))

    RaiseEvent Changed(Me, New System.EventArgs)
    Return retval
  End Function

  Public Sub RaiseButtonEnsureVisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs)
    RaiseEvent EnsureVisibleChanged(sender, e)
  End Sub

  Public Sub RaiseButtonVisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs)
    RaiseEvent VisibleChanged(sender, e)
  End Sub

  ''' <summary>
  ''' There are two RaiseButtonChanged overloads. AddressOf binds each button event to the overload
  ''' whose parameter types match that event, so Changed and ButtonChanged are relayed separately.
  ''' </summary>
  Public Sub RaiseButtonChanged(ByVal sender As Object, ByVal e As System.EventArgs)
    RaiseEvent Changed(sender, e)
  End Sub

  Public Sub RaiseButtonChanged(ByVal sender As Object, ByVal e As SideButton.ButtonChangedEventArgs)
    RaiseEvent ButtonChanged(sender, e)
  End Sub

  Public Overrides Sub AddRange(ByVal c As System.Collections.ICollection)
    ' Inserting at Count appends the whole collection in one step, in the same order that Add
    ' would use.
    MyBase.InsertRange(Me.Count, c)

    For Each o As Object In c
      AddButtonHandler(CType(o, SideButton))
    Next

    RaiseEvent Changed(Me, New System.EventArgs)
  End Sub

  <System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Content)> _
  Public Overrides Property Item(ByVal index As Integer) As Object
    Get
      Return MyBase.Item(index)
    End Get
    Set(ByVal value As Object)
      ' Replacing an item moves the subscriptions from the old button to the new one and raises
      ' AfterRemoveButton, then AfterAddButton, but it does not raise Changed.
      Dim oldValue As Object = MyBase.Item(index)
      MyBase.Item(index) = value
      RemoveButtonHandler(CType(oldValue, SideButton))
      AddButtonHandler(CType(value, SideButton))
    End Set
  End Property

  'remove handler of button events
  Private Sub RemoveButtonHandler(ByVal obj As SideButton)
    RemoveHandler obj.VisibleChanged, AddressOf Me.RaiseButtonVisibleChanged
    RemoveHandler obj.EnsureVisibleChanged, AddressOf Me.RaiseButtonEnsureVisibleChanged
    RemoveHandler obj.Changed, AddressOf Me.RaiseButtonChanged
    RemoveHandler obj.ButtonChanged, AddressOf Me.RaiseButtonChanged
    ' The sender is the detached button, and the event args here are Nothing, unlike in
    ' AfterAddButton.
    RaiseEvent AfterRemoveButton(obj, Nothing)
  End Sub

  'add handler for button events
  Private Sub AddButtonHandler(ByVal obj As SideButton)
    AddHandler obj.VisibleChanged, AddressOf Me.RaiseButtonVisibleChanged
    AddHandler obj.EnsureVisibleChanged, AddressOf Me.RaiseButtonEnsureVisibleChanged
    AddHandler obj.Changed, AddressOf Me.RaiseButtonChanged
    AddHandler obj.ButtonChanged, AddressOf Me.RaiseButtonChanged
    RaiseEvent AfterAddButton(obj, New System.EventArgs)
  End Sub

  Public Overrides Sub Remove(ByVal obj As Object)
    RemoveButtonHandler(CType(obj, SideButton))
    MyBase.Remove(obj)
    RaiseEvent Changed(Me, New System.EventArgs)
  End Sub

  Public Overrides Sub RemoveAt(ByVal index As Integer)
    ' The item is read before removal because afterwards the index points at a different element.
    RemoveButtonHandler(CType(Me.Item(index), SideButton))
    MyBase.RemoveAt(index)
    RaiseEvent Changed(Me, New System.EventArgs)
  End Sub

  Public Overrides Sub RemoveRange(ByVal index As Integer, ByVal count As Integer)
    ' The loop covers index through index + count - 1. With count 0, for example 2 To 1, the loop
    ' body never runs.
    For number As Integer = index To (index + count - 1)
      RemoveButtonHandler(CType(Me.Item(number), SideButton))
    Next

    MyBase.RemoveRange(index, count)
    RaiseEvent Changed(Me, New System.EventArgs)
  End Sub

  Public Overrides Sub SetRange(ByVal index As Integer, ByVal c As System.Collections.ICollection)
    ' GetRange returns a view over this list, so it is copied into a new ArrayList before SetRange
    ' overwrites those slots; otherwise the loop would see the new buttons instead of the old
    ' ones. For example, index 1 with two new items snapshots the buttons at positions 1 and 2.
    Dim oldItems As New ArrayList(MyBase.GetRange(index, c.Count))
    MyBase.SetRange(index, c)
    For Each o As Object In oldItems
      RemoveButtonHandler(CType(o, SideButton))
    Next
    For Each o As Object In c
      AddButtonHandler(CType(o, SideButton))
    Next
    RaiseEvent Changed(Me, New System.EventArgs)
  End Sub

  Public Overrides Sub InsertRange(ByVal index As Integer, ByVal c As System.Collections.ICollection)
    MyBase.InsertRange(index, c)
    For Each o As Object In c
      AddButtonHandler(CType(o, SideButton))
    Next
    RaiseEvent Changed(Me, New System.EventArgs)
  End Sub

  Public Overrides Sub Insert(ByVal index As Integer, ByVal value As Object)
    MyBase.Insert(index, value)
    AddButtonHandler(CType(value, SideButton))
    RaiseEvent Changed(Me, New System.EventArgs)
  End Sub

  Public Overrides Sub Clear()
    ' Every button is detached while it can still be reached by index, before the base list drops
    ' them.
    For number As Integer = 0 To Me.Count - 1
      RemoveButtonHandler(CType(Me.Item(number), SideButton))
    Next
    MyBase.Clear()
    RaiseEvent Changed(Me, New System.EventArgs)
  End Sub

  ''' <summary>
  ''' This uses MyBase calls, so no handlers change and no Changed event is raised. NewIndex counts
  ''' positions after the removal: for [A, B, C], Move(0, 2) gives [B, C, A].
  ''' </summary>
  Public Sub Move(ByVal Index As Integer, ByVal NewIndex As Integer)
    Dim tempbutton As Object
    tempbutton = Me.Item(Index)
    MyBase.RemoveAt(Index)
    MyBase.Insert(NewIndex, tempbutton)
  End Sub
End Class
