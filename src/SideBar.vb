' Draws and drives a vertical sidebar control made of collapsible groups of buttons. SetupHeaders
' stacks the visible groups from top to bottom in the client area, and it runs again after every
' size, visibility, content or animation change; painting then clips each group to the bounds it
' computed. Mouse down, move and up track the hovered and pressed button. A click released on the
' button where it was pressed then scrolls, checks a radio button, or expands or collapses a
' group, collapsing other groups when there is not enough room. Two timers work on this shared
' state: one advances group slide animations until nothing moves, and the other repeats scrolling
' while a scroll button is held.
Option Compare Text
Option Explicit On
Imports System.Drawing.Drawing2D
Imports System.ComponentModel
Imports System.Windows.Forms.Design
Imports System.Drawing.Text

<ToolboxBitmap(GetType(SideBar), "SideBar.bmp")> _
    Public Class SideBar
    Inherits System.Windows.Forms.Control
    'A: Locals
    Private WithEvents mSideGroups As New SideGroupCollection
    ''' <summary>
    ''' Button under the pointer, set again on every mouse move, down and up; Nothing when the
    ''' pointer is over no visible, enabled group.
    ''' </summary>
    Private mSelectedButton As SideButton = Nothing
    ''' <summary>
    ''' Set in OnMouseDown and cleared on every mouse up; Click is raised only when the release
    ''' lands on this same button.
    ''' </summary>
    Private mPressedButton As SideButton = Nothing
    Private mfDoubleBuffer As Boolean = True
    Private mfShowTooltips As Boolean = True
    ''' <summary>
    ''' Passed as the sliding flag when a click expands or collapses a group; the Layout setter
    ''' passes False regardless.
    ''' </summary>
    Private mfSliding As Boolean = True
    ''' <summary>
    ''' On each tick every group advances its slide by one step, and the timer stops itself once no
    ''' group reports movement.
    ''' </summary>
    Private WithEvents mSliding As New Timer
    ''' <summary>
    ''' Auto-repeat for scroll buttons: OnMouseDown starts it at 140 ms and OnMouseUp stops it.
    ''' </summary>
    Private WithEvents mScrolling As New Timer
    'A: Events
    Public Event ButtonChanged(ByVal sender As Object, ByVal e As SideButton.ButtonChangedEventArgs)
    Private mfDisposed As Boolean = False
    ''' <summary>
    ''' Set by BeginUpdate; while it is True, OnPaint, OnPaintBackground and UpdateButton do
    ''' nothing.
    ''' </summary>
    Private mfInUpdate As Boolean = False
    Public Event Click(ByVal sender As Object, ByVal e As SideBarEventArgs)
    'A: Methods
    Sub New()
        'Create Design-Time components
        InitializeComponent()
        'Set Styles
        SetStyle(ControlStyles.DoubleBuffer, mfDoubleBuffer)
        ' Both styles follow the same flag, so all drawing happens in OnPaint into an off-screen
        ' buffer; OnPaintBackground is overridden as well so it can stay silent during updates.
        SetStyle(ControlStyles.AllPaintingInWmPaint, mfDoubleBuffer)
        ' The control never takes keyboard focus when it is clicked.
        SetStyle(ControlStyles.Selectable, False)
        ' Slide animation steps run every 10 ms.
        mSliding.Interval = 10
    End Sub
    Private Sub mScrolling_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mScrolling.Tick
        ' A Tick carries no mouse data, so the pointer is read from the screen and mapped to
        ' client coordinates. Scrolling repeats only while the pointer still rests on the pressed
        ' visible button. Each tick shortens the interval by 10 ms, down to a floor of 10, so
        ' holding the button speeds up from 140 ms to 130, 120 and onward.
        Dim Point As Point = MyBase.PointToClient(MousePosition)
        'Scroll Button if it is pressed
        If mSelectedButton IsNot Nothing AndAlso mSelectedButton Is SelectButton(Point.X, Point.Y) AndAlso _
            mSelectedButton.Visible Then Scroll()
        'Reduce Interval
        If mScrolling.Interval > 10 Then mScrolling.Interval -= 10
    End Sub
    'Reacts on EnsureVisibleChanged
    Private Sub mSideGroups_EnsureVisibleChanged(ByVal sender As Object, ByVal e As EventArgs) Handles mSideGroups.EnsureVisibleChanged
        If mfDisposed Then Exit Sub
        Dim Button As SideButton
        ' The sender is the button to bring into view; a button that belongs to no group is
        ' ignored.
        Button = CType(sender, SideButton)
        If Button.Group Is Nothing Then Exit Sub
        'Unselect the selected button (it is someone else)
        If Not Button.Group(True) Or Not Button.Group.CanShowButtons Then
            ' Runs the group through the click path without animation, so its buttons can be laid
            ' out at once.
            SelectButton(Button.Group, False)
        End If
        'Show the Button
        SetupHeaders()
        ' Layout runs before ShowButton so the group's bounds are current, and runs again
        ' afterwards so every group reflects whatever ShowButton changed.
        Button.Group.ShowButton(sender)
        SetupHeaders()
        'Redraw the group
        Invalidate(Button.Group.Bounds)
    End Sub
    Protected Overrides Sub OnPaintBackground(ByVal pevent As PaintEventArgs)
        ' Skipping here and in OnPaint leaves the previous image on screen while BeginUpdate is in
        ' effect.
        If mfInUpdate Then Exit Sub
        MyBase.OnPaintBackground(pevent)
    End Sub
    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        If mfDisposed OrElse mfInUpdate Then Exit Sub
        ' Static, so one pen is created on the first paint and reused by every later paint of this
        ' instance.
        Static Border As Pen = New Pen(Color.FromArgb(255, 144, 144, 144))
        Dim BackRect As Rectangle = ClientRectangle
        'Make space for border
        BackRect.Inflate(-1, -1)
        'Paint Background
        Dim Brush As New SolidBrush(BackColor)
        ' The fill covers the client area minus one pixel on each side, which leaves room for the
        ' frame drawn last.
        e.Graphics.FillRectangle(Brush, BackRect)
        Brush.Dispose()
        'Paint only visible rectangles
        For Each Group As SideGroup In mSideGroups
            If Group.Visible Then
                ' Each group is clipped to its own bounds, so its drawing cannot spill into a
                ' neighbour. The slide timer's Enabled state tells the group whether an animation
                ' is running.
                e.Graphics.SetClip(Group.Bounds)
                Group.Paint(e, Font, mSliding.Enabled, True)
            End If
        Next
        'Paint outer border
        e.Graphics.ResetClip()
        ' Width - 1 and Height - 1 are used because DrawRectangle includes the right and bottom
        ' edges, so the frame stays inside the client area.
        e.Graphics.DrawRectangle(Border, 0, 0, ClientRectangle.Width - 1, ClientRectangle.Height - 1)
    End Sub
    Protected Overrides Sub OnSizeChanged(ByVal e As System.EventArgs)
        ' Static locals keep the previous client size between calls, one copy per instance. Both
        ' start at 0, so the first call invalidates the whole new area.
        Static miOldHeight As Integer = 0
        Static miOldWidth As Integer = 0
        MyBase.OnSizeChanged(e)
        ' Holds each group's bounds from before the relayout, to be compared with the new bounds
        ' afterwards.
        Dim OldBounds(mSideGroups.Count) As Rectangle
        If mfDisposed Then Exit Sub
        'Reorder Buttons and adjust bounds
        'If any of the groups change bounds from the previous setting.
        'If so, invalidate update rectangle for Height
        Dim r As Region
        ' Strip invalidated for a height change. Shrinking from 200 to 150 gives YHeight 50 and
        ' clamps the old height to 150, so the strip starts at y 140 and runs 60 pixels, covering
        ' the old bottom frame and 9 pixels above it. Growing from 150 to 200 yields the same
        ' strip.
        Dim YHeight As Integer = System.Math.Abs(miOldHeight - ClientSize.Height)
        Dim XWidth As Integer = System.Math.Abs(miOldWidth - ClientSize.Width)
        If miOldHeight > ClientSize.Height Then miOldHeight = ClientSize.Height
        Const BorderWidth As Integer = 1
        r = New Region(New RectangleF(0, miOldHeight - (BorderWidth + 9), ClientSize.Width, YHeight + (BorderWidth + 9)))
        miOldHeight = ClientSize.Height
        'Calculate horizontal invalidate rectangle
        If miOldWidth > ClientSize.Width Then miOldWidth = ClientSize.Width
        ' Same for width, with a 30-pixel margin: growing from 100 to 120 invalidates x 70 to 120
        ' over the full height.
        r.Union(New RectangleF(miOldWidth - 30, 0, XWidth + 30, ClientSize.Height))
        miOldWidth = ClientSize.Width
        'Add rectangle of up & down button
        For Each GroupButton As SideGroup In mSideGroups
            ' Scroll buttons are repainted at their old positions, so they disappear if the
            ' relayout hides them.
            If GroupButton.ButtonUp.Visible Then r.Union(GroupButton.ButtonUp.Bounds)
            If GroupButton.ButtonDown.Visible Then r.Union(GroupButton.ButtonDown.Bounds)
        Next
        'Fill Bounds array
        For i As Integer = 0 To mSideGroups.Count - 1
            OldBounds(i) = mSideGroups.Item(i).Bounds
        Next
        ' Recomputes all group bounds; the loop below compares them with the snapshot.
        Call SetupHeaders()
        'Compare old bounds with new bounds
        Dim iMaxHeight As Integer = 0
        For i As Integer = 0 To mSideGroups.Count - 1
            Dim Group As SideGroup
            Group = mSideGroups(i)
            'Add rectangle of up & down button
            If Group.ButtonUp.Visible Then r.Union(Group.ButtonUp.Bounds)
            ' Scroll buttons are also repainted at their new positions.
            If Group.ButtonDown.Visible Then r.Union(Group.ButtonDown.Bounds)
            'If a group bounds differs?
            Dim NewBounds As Rectangle = Group.Bounds
            ' At the first group whose bottom moved, everything from the higher of its old and new
            ' tops down to the control's bottom is added. Later groups are not checked because
            ' they lie inside that area.
            If NewBounds.Bottom <> OldBounds(i).Bottom Then
                'Add rectangle from the min y to the down of the sidebar
                Dim iTop As Integer = System.Math.Min(NewBounds.Y, OldBounds(i).Y)
                If iMaxHeight < MyBase.ClientSize.Height - iTop Then _
                    iMaxHeight = MyBase.ClientSize.Height - iTop
                r.Union(New RectangleF(0, iTop, ClientSize.Width, ClientSize.Height - iTop))
                'Exit Loop
                Exit For
            End If
        Next
        ' The union is invalidated once, so the change repaints in a single pass.
        Invalidate(r)
        r.Dispose()
    End Sub
    Private Sub UpdateButton(ByVal Button As SideButton)
        If mfDisposed OrElse mfInUpdate OrElse Button Is Nothing Then Exit Sub
        ' Invalidate followed by Update repaints just this button's region synchronously, so a
        ' pressed or hover state shows before the handler returns.
        Invalidate(Button.UpdateRegion)
        Update()
    End Sub
    Private Sub mSliding_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mSliding.Tick
        'Slide all groups
        Dim fSliding As Boolean = False
        Dim TrackY As Integer = 0
        For Each Group As SideGroup In mSideGroups
            ' Slide returns True while a group is still moving; the loop visits every group, so
            ' each one advances a step per tick.
            If Group.Slide(ClientRectangle) Then
                fSliding = True
                'Get max. top value
                If TrackY < Group.Bounds.Top Then TrackY = Group.Bounds.Top
            End If
        Next
        'Kill Timer if no groups are sliding anymore
        If Not fSliding Then mSliding.Stop()
        'Recalculate headers
        SetupHeaders()
        'Redraw
        Invalidate()
        ' Processes pending window messages, which lets the invalidated frame paint before the
        ' next tick.
        Application.DoEvents()
    End Sub
    'Reacts on ButtonChanged of the mSideGroups-Collection
    Private Sub mSideGroups_ButtonChanged(ByVal sender As Object, ByVal e As SideButton.ButtonChangedEventArgs) Handles mSideGroups.ButtonChanged
        'Fire this event to the outside
        RaiseEvent ButtonChanged(sender, e)
    End Sub
    'Reacts on VisibleChanged of the mSideGroups-Collection
    Private Sub mSideGroups_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles mSideGroups.VisibleChanged
        If mfDisposed Then Exit Sub
        Call SetupHeaders()
        Invalidate(ClientRectangle)
    End Sub
    'Reacts on [Updating] Changed
    Private Sub mSideGroups_Changed(ByVal sender As Object, ByVal e As EventArgs) Handles mSideGroups.Changed
        If mfDisposed Then Exit Sub
        ' A change on a single button repaints only that button; any other sender causes a
        ' relayout and a repaint of the whole client area.
        If TypeOf sender Is SideButton Then
            UpdateButton(DirectCast(sender, SideButton))
        Else
            Call SetupHeaders()
            Invalidate(ClientRectangle)
        End If
    End Sub
    'Reacts on its own VisibleChanged
    Protected Overrides Sub OnVisibleChanged(ByVal e As System.EventArgs)
        If mfDisposed Then Exit Sub
        ' Layout is redone before the base class raises VisibleChanged, so handlers see the final
        ' bounds.
        Call SetupHeaders()
        MyBase.OnVisibleChanged(e)
    End Sub
    'Physically selects a Button at its Coordinates
    Private Function SelectButton(ByVal X As Integer, ByVal Y As Integer) As SideButton
        If mfDisposed Then Return Nothing
        For Each Group As SideGroup In mSideGroups
            If Group.Visible AndAlso Group.Enabled Then
                ' The first visible, enabled group containing the point decides the result, and
                ' that group picks which of its buttons (if any) is returned. Hidden and disabled
                ' groups never yield a button.
                If Group.Bounds.Contains(X, Y) Then Return Group.SelectButton(X, Y)
            End If
        Next
        Return Nothing
    End Function
    'Deselects a Button
    Private Sub DeSelectButton(ByVal Button As SideButton)
        If mfDisposed = False And Button IsNot Nothing Then
            ' Clears both the pressed and the hover look, then repaints; Nothing is ignored.
            Button.ButtonPressed = False
            Button.ButtonOver = False
            UpdateButton(Button)
        End If
    End Sub
    Protected Overrides Sub OnMouseMove(ByVal e As System.Windows.Forms.MouseEventArgs)
        Dim lastButton As SideButton
        MyBase.OnMouseMove(e)
        lastButton = mSelectedButton
        ' Work happens only when the button under the pointer differs from the previous one.
        mSelectedButton = SelectButton(e.X, e.Y)
        'Selection attributes have changed?
        If lastButton IsNot mSelectedButton Then
            DeSelectButton(lastButton)
            If mSelectedButton IsNot Nothing Then
                mSelectedButton.ButtonOver = True
                ' Moving onto a button with the left button held shows it pressed, but
                ' mPressedButton is not changed, so Click still needs the press to have started on
                ' this button.
                mSelectedButton.ButtonPressed = e.Button = Windows.Forms.MouseButtons.Left
                UpdateButton(mSelectedButton)
                ' The tooltip is replaced only when the hovered button changes.
                SetToolTip(mSelectedButton.ToolTipText)
            Else
                SetToolTip("")
            End If
        End If
    End Sub
    Private Sub SetToolTip(ByVal Text As String)
        ' All tooltips are removed first, so turning ShowToolTips off leaves none showing.
        ToolTip.RemoveAll()
        If mfShowTooltips Then ToolTip.SetToolTip(Me, Text)
    End Sub
    Protected Overrides Sub OnMouseLeave(ByVal e As System.EventArgs)
        Call MyBase.OnMouseLeave(e)
        ' Leaving the control clears the hover state, so no button stays highlighted.
        DeSelectButton(mSelectedButton)
        mSelectedButton = Nothing
    End Sub
    Protected Overrides Sub OnMouseUp(ByVal e As System.Windows.Forms.MouseEventArgs)
        Dim WasSelectedButton As SideButton
        Call MyBase.OnMouseUp(e)
        WasSelectedButton = mSelectedButton
        mSelectedButton = SelectButton(e.X, e.Y)
        ' Auto-repeat stops on any release, wherever the pointer ends up.
        mScrolling.Stop()
        If WasSelectedButton IsNot Nothing Then
            WasSelectedButton.ButtonPressed = False
            UpdateButton(WasSelectedButton)
        End If
        ' Releasing over nothing, or over a different button than the one pressed, cancels the
        ' click.
        If mSelectedButton Is Nothing Or Not mPressedButton Is mSelectedButton Then
            mPressedButton = Nothing
            Exit Sub
        End If
        ' A right click still raises Click but does not check a button or expand or collapse a
        ' group.
        If e.Button <> Windows.Forms.MouseButtons.Right Then SelectButton(mSelectedButton, mfSliding)
        ' Scroll buttons only scroll and never raise Click.
        If Not TypeOf mSelectedButton Is SideScrollButton Then
            'Raise Click
            Dim SideBarEventArgs As New SideBarEventArgs(mSelectedButton, e.Button, e.X, e.Y)
            RaiseEvent Click(Me, SideBarEventArgs)
            'Raise Click in Group
            For Each Group As SideGroup In mSideGroups
                If Group.Buttons.Contains(mSelectedButton) Then
                    Group.InvokeClick(Me, SideBarEventArgs)
                    Exit For
                End If
            Next
        End If
        mPressedButton = Nothing
    End Sub

    Private Sub SelectButton(ByVal Button As SideButton, ByVal Sliding As Boolean)
        If mfDisposed Then Exit Sub
        ' In radio mode the clicked button is checked here; its checked siblings are cleared
        ' further down.
        If Button.Group IsNot Nothing AndAlso Button.Group.RadioMode Then Button.Checked = True
        'Expand/Collapse Group
        If TypeOf Button Is SideGroup AndAlso CType(Button, SideGroup).Buttons.Count > 0 Then
            Dim Group As SideGroup
            Dim FreeSpace As Integer
            Dim DesiredHeight As Integer
            Dim UpdateRect As Rectangle
            Group = CType(Button, SideGroup)
            ' FreeSpace starts as the unused height below the last group in the collection.
            FreeSpace = MyBase.ClientSize.Height - mSideGroups(mSideGroups.Count - 1).Bounds.Bottom
            ' A group shorter than its MinHeight takes the expand path; any other group has its
            ' state toggled directly.
            If Group.MinHeight > Group.Bounds.Height Then
                'Expand Group
                If (Group.MinHeight - Group.Bounds.Height) <= FreeSpace Then
                    'Desired group has enough space without collapsing others
                    Group(Sliding) = Not Group(True)
                Else
                    'Desired group needs collapsing (start with last level group)
                    For i As Integer = mSideGroups.Count - 1 To 0 Step -1
                        ' Read before any group is changed, so it reflects the state at the start
                        ' of this pass. The loop runs from the last group upward. It collapses
                        ' other expanded groups whose surplus above MinHeight is no more than the
                        ' target still needs. Each expanded visible group that can show buttons
                        ' adds its height minus a collapsed header to FreeSpace, and the loop
                        ' stops once the growth fits. Example with a header of 20: FreeSpace 10
                        ' and a need of 80; a last group 150 high adds 129, giving 139, and the
                        ' loop stops.
                        Dim ExpandedNow As Boolean = mSideGroups(i)(True)
                        'Close all others then the desired group
                        If mSideGroups.IndexOf(Group) <> i Then
                            'Just close groups until the desired group is expanded
                            If ExpandedNow Then
                                'Min Height auf Desired Height setzen
                                If (mSideGroups(i).Bounds.Height - mSideGroups(i).MinHeight) <= Group.TotalHeight - Group.Bounds.Height Then
                                    mSideGroups(i)(Sliding) = False
                                End If
                            End If
                        End If
                        'If Group Closing,CanShowButtons ... *is expanded* *can show buttons* *is visible* and closable
                        If mSideGroups(i).Visible And Group IsNot mSideGroups(i) And mSideGroups(i).CanShowButtons And ExpandedNow Then
                            'Add free space
                            FreeSpace += (mSideGroups(i).Bounds.Height - (DefValue.DefaultGroupHeight + 1))
                            'Exit if the expanded group has enough free space to expand without collapsing
                            If (Group.MinHeight - Group.Bounds.Height) < FreeSpace Then Exit For
                        End If
                    Next
                    ' Expands the target once enough room is freed or every group has been
                    ' visited.
                    Group(Sliding) = True
                End If
            Else
                'Collapse Group
                Group(Sliding) = Not Group(True)
            End If
            'Redraw
            UpdateRect = Button.Bounds
            ' Everything from the header's top to the control's bottom is repainted at full width,
            ' because every group below shifts.
            UpdateRect.X = 0
            UpdateRect.Width = ClientSize.Width
            UpdateRect.Height = ClientSize.Height - UpdateRect.Y
            Invalidate(UpdateRect)
            'Redraw
            mSliding.Start()
        Else
            ' Scroll buttons need no repaint here; OnMouseUp has already repainted them.
            If TypeOf Button IsNot SideScrollButton Then
                'Unselect last in radio mode
                If TypeOf Button IsNot SideGroup AndAlso Button.Group.RadioMode Then
                    ' Clears and repaints every other checked button in the group, so only the
                    ' clicked one stays checked.
                    For Each OtherButton As SideButton In Button.Group.Buttons
                        If Not OtherButton Is Button And OtherButton.Checked Then
                            OtherButton.Checked = False
                            UpdateButton(OtherButton)
                        End If
                    Next
                End If
                UpdateButton(Button)
            End If
        End If
    End Sub
    Private Sub Scroll()
        If mSelectedButton IsNot Nothing And TypeOf mSelectedButton Is SideScrollButton Then
            ' The scroll button's Click shifts its group's contents; then layout is recomputed and
            ' only that group is repainted.
            DirectCast(mSelectedButton, SideScrollButton).Click()
            SetupHeaders()
            Dim Group As SideGroup = DirectCast(mSelectedButton, SideScrollButton).Group
            Invalidate(Group.Bounds)
        End If
    End Sub
    Protected Overrides Sub OnMouseDown(ByVal e As System.Windows.Forms.MouseEventArgs)
        MyBase.OnMouseDown(e)
        mSelectedButton = SelectButton(e.X, e.Y)
        If mSelectedButton IsNot Nothing Then
            ' A disabled button counts as none, so it gets no pressed look, no Click and no
            ' scrolling.
            If Not mSelectedButton.Enabled Then mSelectedButton = Nothing
        End If
        If mSelectedButton IsNot Nothing Then
            ' The press is recorded only if the button is not already shown pressed.
            If Not mSelectedButton.ButtonPressed Then
                mSelectedButton.ButtonPressed = True
                mPressedButton = mSelectedButton
                UpdateButton(mSelectedButton)
            End If
            If TypeOf mSelectedButton Is SideScrollButton Then
                ' The first scroll step happens at once; the timer repeats it after 140 ms and
                ' speeds up on each tick.
                Scroll()
                mScrolling.Interval = 140
                mScrolling.Start()
            End If
        End If
    End Sub
    'Calculates the bounds of all buttons
    Private Sub SetupHeaders()
        ' Top starts at 1, just below the one-pixel frame.
        Dim Top As Integer = 1
        Dim NewHeight As Integer
        Dim OutVal As Integer
        Dim Rows As Integer
        If mfDisposed = False Then
            ' Visible groups are counted first, so header room can be reserved for every visible
            ' group after the current one.
            For Each Group As SideGroup In mSideGroups
                If Group.Visible Then
                    Rows += 1
                End If
            Next
            For Each Group As SideGroup In mSideGroups
                If Group.Visible Then
                    NewHeight = Group.Height
                    ' OutVal is the room left for this group after 1 pixel of bottom frame and
                    ' DefaultGroupHeight + 1 for each later visible group. Example with a header
                    ' of 20, a client height of 300 and three groups wanting 200 each: the first
                    ' gets 200, the second is capped at 78, and the third gets 22.
                    OutVal = ClientSize.Height - Top - 1
                    OutVal -= (DefValue.DefaultGroupHeight + 1) * (Rows - 1)
                    If NewHeight > OutVal Then NewHeight = OutVal
                    If NewHeight < DefValue.DefaultGroupHeight + 1 Then NewHeight = DefValue.DefaultGroupHeight + 1
                    ' Buttons are shown only when the group is expanded and received more than
                    ' header height.
                    Group.CanShowButtons = Group(True) And NewHeight > DefValue.DefaultGroupHeight + 1
                    ' The height is NewHeight - 1 and Top advances by the same amount, so each
                    ' group begins exactly where the previous one ends.
                    Group.Bounds = New Rectangle(ClientRectangle.X + 1, Top, ClientSize.Width - 2, NewHeight - 1)
                    'Increment Top and decrement rows
                    Top += NewHeight - 1
                    Rows -= 1
                End If
            Next
        End If
    End Sub
    ''' <summary>
    ''' One-pixel padding on every side matches the frame drawn in OnPaint.
    ''' </summary>
    Private mDefaultPadding As New Padding(1)
    Protected Overrides ReadOnly Property DefaultPadding() As System.Windows.Forms.Padding
        Get
            Return mDefaultPadding
        End Get
    End Property
    <Browsable(False), EditorBrowsable(EditorBrowsableState.Never), _
    DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Overrides Property BackColor() As Color
        Get
            Return MyBase.BackColor
        End Get
        Set(ByVal Value As Color)
            MyBase.BackColor = Value
        End Set
    End Property
    ''' <summary>
    ''' Always False, so BackColor is never written to designer code.
    ''' </summary>
    Private Shadows Function ShouldSerializeBackColor() As Boolean
        Return False
    End Function
    'Design-Time Properties
    <Category("C64Archiv"), DefaultValue(True)> _
        Property Sliding() As Boolean
        Get
            Return mfSliding
        End Get
        Set(ByVal Value As Boolean)
            mfSliding = Value
        End Set
    End Property
    <Category("C64Archiv"), DefaultValue(True)> _
        Property DoubleBuffer() As Boolean
        Get
            Return mfDoubleBuffer
        End Get
        Set(ByVal Value As Boolean)
        End Set
    End Property
    <Category("C64Archiv"), DefaultValue(True)> _
       Property ShowToolTips() As Boolean
        Get
            Return mfShowTooltips
        End Get
        Set(ByVal Value As Boolean)
            mfShowTooltips = Value
        End Set
    End Property
    <Category("C64Archiv"), DesignerSerializationVisibility(DesignerSerializationVisibility.Content), _
        Description("Liefert das Array aller SideButtons zurück. Zugriff auf die Eigenschaften " & _
        "der SideButtons."), Browsable(True)> _
        ReadOnly Property Groups() As SideGroupCollection
        Get
            Return mSideGroups
        End Get
    End Property
    <Category("C64Archiv"), DesignerSerializationVisibility(DesignerSerializationVisibility.Content), _
        Description("Gibt den ersten Button mit dem gefundenen Key zurück. Nothing falls er nicht existiert."), _
        Browsable(True)> _
        Default ReadOnly Property Button(ByVal Key As String) As SideButton
        Get
            ' Groups are searched in collection order, and the first group whose Buttons contains
            ' the key wins.
            For Each Group As SideGroup In mSideGroups
                If Group.Buttons(Key) IsNot Nothing Then Return Group.Buttons(Key)
            Next
            Return Nothing
        End Get
    End Property
    <Browsable(False), _
     DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), _
     DefaultValue("")> _
     Property Layout() As String
        Get
            ' Each keyed group is written as Key=1 or Key=0 according to its Boolean default
            ' property read with True. For example, groups A (1) and B (0) give "A=1;B=0"; groups
            ' with an empty Key are left out, and the leading separator is removed.
            Dim Temp As String = ""
            For Each Group As SideGroup In Groups
                If Group.Key <> "" Then
                    Temp &= ";" & Group.Key & "=" & If(Group(True), 1, 0)
                End If
            Next
            If Len(Temp) > 0 Then Temp = Temp.Substring(1)
            Return Temp
        End Get
        Set(ByVal Value As String)
            On Error Resume Next
            ' Only parts with exactly one "=" whose key names an existing group are applied. A
            ' value of "1" sets the group's Boolean default property (indexed with False) to True,
            ' and any other value sets it to False; On Error Resume Next skips parts that raise.
            Dim Parts() As String = Split(Value, ";", , CompareMethod.Text)
            For Each Part As String In Parts
                Dim Key() As String = Split(Part, "=", , CompareMethod.Text)
                If Groups(Key(0)) IsNot Nothing And UBound(Key) = 1 Then _
                 Groups(Key(0))(False) = Key(1) = "1"
            Next
            ' Layout is recomputed, then the slide timer moves the groups toward their new states.
            SetupHeaders()
            mSliding.Start()
        End Set
    End Property
    Overrides Property Text() As String
        Get
            Return MyBase.Text
        End Get
        Set(ByVal Value As String)
            MyBase.Text = Value
        End Set
    End Property
    Function ShouldSerializeText() As Boolean
        ' Text is serialized only when it is not empty and does not start with the type name, so
        ' designer default names are not persisted.
        Return Not Me.Text.StartsWith(Me.GetType.Name) And Text <> ""
    End Function

    Public Sub BeginUpdate()
        ' Calls are not counted: a single EndUpdate ends any number of BeginUpdate calls.
        mfInUpdate = True
    End Sub

    Public Sub EndUpdate()
        mfInUpdate = False
        ' A full invalidate repaints everything that changed while painting was suppressed.
        Invalidate()
    End Sub
End Class
