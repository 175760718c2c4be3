' Implements a collapsible side-bar group: a header strip with a list of child buttons below it
' that can scroll and slide open or shut. The Bounds setter lays out the pinned (fixed) buttons,
' then the scrolled ones relative to StartButton, and decides whether the up and down arrow
' buttons appear. Height reports the eased, slide-dependent size a caller can use before assigning
' Bounds. Slide advances miSlidePercent by one step per call and returns True while the animation
' is still running. Paint draws the header, icon and bold text, then the child rows with separator
' lines, and collection events are passed on through the base class's raise methods.
Imports System.Windows.Forms
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.ComponentModel

Public Class SideGroup
    Inherits SideButton

    ''' <summary>
    ''' Child buttons of this group; the event handlers at the end of the class forward its events
    ''' and link added buttons back to this group.
    ''' </summary>
    Private WithEvents mButtons As New SideButtonCollection
    ''' <summary>
    ''' Count of visible children, recounted by both the Bounds setter and the Height getter, so
    ''' Slide and Opened read whichever of those ran last.
    ''' </summary>
    Private miVisibleButtons As Integer = 0
    Private mfOpened As Boolean = True
    Private mContentRect As New Rectangle
    ''' <summary>
    ''' Slide position from 0 (closed) to 100 (fully open); Height maps it through a sine curve
    ''' rather than linearly.
    ''' </summary>
    Private miSlidePercent As Double = 100
    ''' <summary>
    ''' True while closing and False while opening; the Opened setter always sets it to the opposite
    ''' of mfOpened.
    ''' </summary>
    Private mfSlideUp As Boolean = True
    ''' <summary>
    ''' Divided by the visible count to give the step per Slide call, e.g. 50 / 10 buttons = 5
    ''' points; 50 / 20 = 2.5 is raised to the 3.5 minimum.
    ''' </summary>
    Private miSlideTime As Integer = 50
    Private mfRadioMode As Boolean = True
    ''' <summary>
    ''' Number of leading buttons pinned directly under the header that do not move when the list
    ''' scrolls.
    ''' </summary>
    Private miFixedButtons As Integer = 0
    Friend WithEvents ButtonUp As New SideScrollButton(Me, True)
    Friend WithEvents ButtonDown As New SideScrollButton(Me, False)
    ''' <summary>
    ''' Index of the first scrolled row; ShowButton, the Bounds setter, the arrow clicks and button
    ''' removal all adjust it.
    ''' </summary>
    Friend StartButton As Integer = 0
    Friend CanShowButtons As Boolean = False

    Public Event Click As ClickEventHandler

    Delegate Sub ClickEventHandler(ByVal sender As Object, ByVal e As SideBarEventArgs)

    Public Overrides ReadOnly Property IsGroup() As Boolean
        Get
            Return True
        End Get
    End Property

    Friend Sub InvokeClick(ByVal sender As Object, ByVal e As SideBarEventArgs)
        RaiseEvent Click(sender, e)
    End Sub

    ''' <summary>
    ''' Scrolls just far enough that Button lies inside the rows that fit, e.g. with room for 4
    ''' rows, StartButton 0 and Index 6, 0 + 4 &lt;= 6 gives StartButton = 3, so rows 3 to 6 are
    ''' shown.
    ''' </summary>
    Friend Sub ShowButton(ByVal Button As SideButton)
        Dim Index As Integer = mButtons.IndexOf(Button)
        Dim VisibleSize As Integer = (Bounds.Height - DefValue.DefaultGroupHeight) \ DefValue.DefaultButtonHeight
        If Index < StartButton Then
            StartButton = Index
        End If
        If StartButton + VisibleSize <= Index Then
            StartButton = Index - VisibleSize + 1
        End If
    End Sub

    ''' <summary>
    ''' Performs one animation step. With no visible buttons there is nothing to animate, so it
    ''' returns False at once.
    ''' </summary>
    Friend Function Slide(ByVal ControlBounds As Rectangle) As Boolean
        If miVisibleButtons = 0 Then
            Return False
        End If
        Dim Result As Boolean = False
        If mfOpened And Not mfSlideUp Then
            ' When the eased height already exceeds the assigned space plus a header, opening
            ' jumps straight to 100.
            If Height > Bounds.Height + DefValue.DefaultGroupHeight Then
                miSlidePercent = 100
            End If
            If miSlidePercent < 100 Then
                Dim d As Double = miSlideTime / miVisibleButtons
                If d < 3.5 Then d = 3.5
                miSlidePercent += d
            End If
            If miSlidePercent > 100 Then miSlidePercent = 100
            Result = miSlidePercent < 100
        End If
        If Not mfOpened And mfSlideUp Then
            If Bounds.Height > DefValue.DefaultGroupHeight Then
                ' If the group runs past the bottom of the control, the percent is recomputed with
                ' arcsin, which mirrors the sine easing in Height. It uses the ratio of the
                ' content height actually assigned to Height, so closing starts from what is
                ' really visible. Reading Height here also recounts miVisibleButtons.
                If Height + Bounds.Top > ControlBounds.Height Then
                    miSlidePercent = (System.Math.Asin((2 * (Bounds.Height - DefValue.DefaultGroupHeight)) / Height - 1)) * 100 / Math.PI + 50
                End If
            Else
                ' Only the header fits, so the group counts as fully closed.
                miSlidePercent = 0
            End If
            If miSlidePercent > 0 Then
                Dim d As Double = miSlideTime / miVisibleButtons
                If d < 3.5 Then d = 3.5
                miSlidePercent -= d
            End If
            If miSlidePercent < 0 Then miSlidePercent = 0
            Result = (miSlidePercent > 0)
        End If
        Return Result
    End Function

    ''' <summary>
    ''' With more than one button, room for the header, both arrow buttons, 13 px of spacing and the
    ''' pinned rows; otherwise room for the header and one row.
    ''' </summary>
    Friend ReadOnly Property MinHeight() As Integer
        Get
            If mButtons.Count > 1 Then
                Return DefValue.DefaultGroupHeight + ButtonDown.Bounds.Height + ButtonUp.Bounds.Height + 13 + DefValue.DefaultButtonHeight * miFixedButtons
            Else
                Return DefValue.DefaultGroupHeight + DefValue.DefaultButtonHeight
            End If
        End Get
    End Property

    ''' <summary>
    ''' Full unanimated height counting every button, including hidden ones and without the 4 px
    ''' padding that Height adds.
    ''' </summary>
    Friend ReadOnly Property TotalHeight() As Integer
        Get
            Return DefValue.DefaultGroupHeight + mButtons.Count * DefValue.DefaultButtonHeight
        End Get
    End Property

    ''' <summary>
    ''' Only the header strip is returned as the area to repaint.
    ''' </summary>
    Friend Overrides ReadOnly Property UpdateRegion() As Region
        Get
            Dim rect As Rectangle = MyBase.Bounds
            rect.Height = DefValue.DefaultGroupHeight
            Return New Region(rect)
        End Get
    End Property

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Overrides Property Bounds() As Rectangle
        Get
            Return MyBase.Bounds
        End Get
        Set(ByVal Value As Rectangle)
            ' MyBase.Bounds is assigned first, so the Me.Bounds reads further down already see
            ' Value.
            MyBase.Bounds = Value 'Oberflächen-Region anpassen
            ' Number of whole button rows that fit below the header.
            Dim VisibleSize As Integer = (Value.Height - DefValue.DefaultGroupHeight) \ DefValue.DefaultButtonHeight
            ' Pulls the scroll back so no empty rows show at the bottom. This uses the previous
            ' visible count, e.g. 10 visible, StartButton 8 and room for 4 gives 2 < 4, so
            ' StartButton becomes 6.
            If miVisibleButtons - (StartButton) < VisibleSize Then StartButton = (miVisibleButtons - VisibleSize)
            If StartButton < 0 Then StartButton = 0
            miVisibleButtons = 0
            ' Starts StartButton rows above the content top, so each visible row k lands (k -
            ' StartButton) rows below the header and rows scrolled off end up above it.
            Dim iStart As Integer = Value.Y + DefValue.DefaultGroupHeight - (DefValue.DefaultButtonHeight * StartButton)
            Dim i As Integer = 0
            For Each b As SideButton In mButtons
                If b.Visible Then
                    If i < miFixedButtons Then
                        'fixierte Buttons oben anfügen
                        b.Bounds = New Rectangle(6, Value.Y + DefValue.DefaultGroupHeight + (i * DefValue.DefaultButtonHeight), Value.Width - 10, DefValue.DefaultButtonHeight)
                    Else
                        b.Bounds = New Rectangle(6, iStart, Value.Width - 10, DefValue.DefaultButtonHeight)
                    End If
                    i += 1
                    miVisibleButtons += 1
                    iStart += DefValue.DefaultButtonHeight
                End If
            Next
            'Button-Bounds
            Dim ButtonX As Integer = Value.Left + Value.Width - 26
            ' The up arrow sits 26 px in from the right edge, just under the pinned rows; the down
            ' arrow sits 5 px above the bottom.
            ButtonUp.Bounds = New Rectangle(ButtonX, Value.Y + DefValue.DefaultGroupHeight + 6 + DefValue.DefaultButtonHeight * miFixedButtons, ButtonUp.Bounds.Width, ButtonUp.Bounds.Height)
            ButtonDown.Bounds = New Rectangle(ButtonX, Me.Bounds.Bottom - ButtonDown.Bounds.Height - 5, ButtonDown.Bounds.Width, ButtonDown.Bounds.Height)
            ' Arrows are needed only when the visible rows do not all fit below the header.
            Dim ShowButtons As Boolean = (Value.Height < DefValue.DefaultGroupHeight + (DefValue.DefaultButtonHeight * miVisibleButtons))
            If ShowButtons Then
                ButtonUp.Enabled = StartButton > 0
                ButtonDown.Enabled = Me.LastButtonVisible < miVisibleButtons
                ' Arrows are still hidden when the group is no taller than the header plus 21 px
                ' or when the two arrows would overlap.
                ShowButtons = ShowButtons And Value.Height > DefValue.DefaultGroupHeight + 21 And ButtonUp.Bounds.Bottom < ButtonDown.Bounds.Y
            Else
                ' Everything fits, so any previous scroll offset is cleared.
                StartButton = 0
            End If
            ButtonUp.Visible = ShowButtons
            ButtonDown.Visible = ShowButtons
        End Set
    End Property

    ''' <summary>
    ''' Sums one row per visible button plus 4 px of padding, then scales it by f = (sin(p*pi/100 -
    ''' pi/2) + 1) / 2, which gives 0 at 0%, 0.5 at 50% and 1 at 100%. The result never falls below
    ''' the header plus 2 px. It also refreshes miVisibleButtons as a side effect.
    ''' </summary>
    Friend ReadOnly Property Height() As Integer
        Get
            miVisibleButtons = 0
            Dim j As Integer
            For Each b As SideButton In mButtons
                If b.Visible Then
                    j += DefValue.DefaultButtonHeight
                    miVisibleButtons += 1
                End If
            Next
            If miVisibleButtons > 0 Then j += 4
            Dim f As Double = miSlidePercent * Math.PI / 100
            f = (System.Math.Sin(f - Math.PI / 2) + 1) / 2
            j = CInt(DefValue.DefaultGroupHeight + j * f)
            If j < DefValue.DefaultGroupHeight + 2 Then j = DefValue.DefaultGroupHeight + 2
            Return j
        End Get
    End Property

    ''' <summary>
    ''' Not range-checked here; SelectButton and Paint guard their loops over this count with
    ''' mButtons.Count.
    ''' </summary>
    <System.ComponentModel.DefaultValue(0), System.ComponentModel.Description("Gibt an, wieviels Buttons oberhalb der Gruppe stehenbleiben sollen."), System.ComponentModel.Category("C64Archiv")> _
    Public Property FixedButtons() As Integer
        Get
            Return miFixedButtons
        End Get
        Set(ByVal Value As Integer)
            miFixedButtons = Value
        End Set
    End Property

    <System.ComponentModel.DefaultValue(True), System.ComponentModel.Description("Ist RadioMode=True, werden nach jeder Selection alle anderen Buttons auf unchecked gesetzt."), System.ComponentModel.Category("C64Archiv")> _
    Public Property RadioMode() As Boolean
        Get
            Return mfRadioMode
        End Get
        Set(ByVal Value As Boolean)
            mfRadioMode = Value
        End Set
    End Property

    ''' <summary>
    ''' Default indexed property. It reads False whenever no visible buttons were counted, whatever
    ''' the stored flag says.
    ''' </summary>
    <System.ComponentModel.DefaultValue(True), System.ComponentModel.Category("C64Archiv")> _
    Default Public Property Opened(ByVal Sliding As Boolean) As Boolean
        Get
            If miVisibleButtons = 0 Then
                Return False
            Else
                Return mfOpened
            End If
        End Get
        Set(ByVal Value As Boolean)
            mfOpened = Value
            mfSlideUp = Not Value
            ' Without sliding, the percent snaps to its end value; with sliding it is left for
            ' repeated Slide calls to move.
            If Not Sliding Then
                If mfOpened And Not mfSlideUp Then miSlidePercent = 100
                If Not mfOpened And mfSlideUp Then miSlidePercent = 0
            End If
        End Set
    End Property

    <System.ComponentModel.Browsable(True), System.ComponentModel.Description("Liefert das Array aller SideButtons zurück. Zugriff auf die Eigenschaften der SideButtons."), System.ComponentModel.Category("C64Archiv"), System.ComponentModel.DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Content)> _
    Public ReadOnly Property Buttons() As SideButtonCollection
        Get
            Return mButtons
        End Get
    End Property

#Region "Methoden"


    ''' <summary>
    ''' Hit test in priority order: the arrow buttons (which overlap the rows), the pinned rows, the
    ''' scrolled rows from StartButton, then the header. It returns Nothing on a miss.
    ''' </summary>
    Friend Function SelectButton(ByVal X As Integer, ByVal Y As Integer) As SideButton

        If ButtonUp.Visible AndAlso ButtonUp.Bounds.Contains(X, Y) Then Return ButtonUp
        If ButtonDown.Visible AndAlso ButtonDown.Bounds.Contains(X, Y) Then Return ButtonDown
        Dim r As Rectangle
        For iFix As Integer = 0 To miFixedButtons - 1
            If mButtons.Count > iFix Then
                With mButtons(iFix)
                    If .Visible Then
                        r = .Bounds
                        ' Rows whose top lies above the content area are ignored, and the scan
                        ' stops once a row starts below the group.
                        If r.Y >= Bounds.Y + DefValue.DefaultGroupHeight AndAlso r.Contains(X, Y) Then Return mButtons(iFix)
                        If r.Y > Bounds.Bottom Then Exit For
                    End If
                End With
            End If
        Next
        For i As Integer = StartButton To mButtons.Count - 1
            With mButtons(i)
                If .Visible Then
                    r = .Bounds
                    If r.Y >= Bounds.Y + DefValue.DefaultGroupHeight AndAlso r.Contains(X, Y) Then Return mButtons(i)
                    If r.Y > Bounds.Bottom Then Exit For
                End If
            End With
        Next
        r = New Rectangle(Bounds.X, Bounds.Y, Bounds.Width, DefValue.DefaultGroupHeight)
        If r.Contains(X, Y) Then Return Me
        Return Nothing
    End Function

    ''' <summary>
    ''' Shared cache keyed by name: each PNG is loaded from the resources next to the SideBar type
    ''' only on its first request, and all instances reuse the same Bitmap afterwards.
    ''' </summary>
    Friend Shared ReadOnly Property Resources(ByVal FileName As String) As System.Drawing.Bitmap
        Get
            Static Res As New Dictionary(Of String, System.Drawing.Bitmap)
            If Not Res.ContainsKey(FileName) Then
                Res.Add(FileName, New System.Drawing.Bitmap(GetType(SideBar), FileName + ".png"))
            End If
            Return Res(FileName)
        End Get
    End Property

    Friend Overrides Sub Paint(ByVal e As PaintEventArgs, ByVal font As Font, ByVal Scrolling As Boolean, Optional ByVal Enabled As Boolean = True)
        Dim r As New Rectangle(Bounds.Location, Bounds.Size)
        Dim HeadImage As System.Drawing.Image
        Dim HeadImageRight As System.Drawing.Image
        Dim HeadBrush As System.Drawing.TextureBrush
        If ButtonPressed Then
            HeadImage = Resources("Menuehead-press-links")
            HeadImageRight = Resources("Menuehead-press-rechts")
            HeadBrush = mBshRightPressed
        Else
            If ButtonOver Then
                HeadImage = Resources("Menuehead-hover-links")
                HeadImageRight = Resources("Menuehead-hover-rechts")
                HeadBrush = mBshRightOver
            Else
                HeadImage = Resources("Menuehead-links")
                HeadImageRight = Resources("Menuehead-rechts")
                HeadBrush = mBshRightNormal
            End If
        End If
        ' The texture is re-anchored to the header's current top on every paint, so its tiling
        ' follows the group vertically.
        HeadBrush.ResetTransform()
        HeadBrush.TranslateTransform(0, r.Top)
        e.Graphics.DrawImage(HeadImage, r.X, r.Y, HeadImage.Width, HeadImage.Height)
        e.Graphics.FillRectangle(HeadBrush, r.X + HeadImage.Width, r.Y, r.Width - HeadImage.Width, HeadImage.Height)
        ' Text starts 30 px in and is moved further right past the icon when one is drawn.
        Dim r2 As Rectangle = New System.Drawing.Rectangle(r.X + 30, r.Y, r.Width, HeadImage.Height - 6)
        If Not (Me.Image Is Nothing) Then
            ' A zoom of at least 1 only shrinks the icon, e.g. a 64 px wide icon in a 32 px tall
            ' group gives zoom 2 and a 32 px box.
            Dim zoom As Double = Math.Max(1, Math.Max(Me.Image.Width / r.Width, Me.Image.Height / r.Height))
            ' Both sides use the image width, so the icon box is square.
            Dim SquareImage As Rectangle = New System.Drawing.Rectangle(r.Left + 5, r.Top + (HeadImage.Height - Me.Image.Height) \ 2 - 1, CType(Me.Image.Width / zoom, Integer), CType(Me.Image.Width / zoom, Integer))
            r2.X += SquareImage.Width + SquareImage.X
            If Me.Enabled = False Then
                e.Graphics.TranslateTransform(SquareImage.X, SquareImage.Y)
                e.Graphics.ScaleTransform(CType(1 / zoom, Single), CType(1 / zoom, Single))
                ' Disabled icons are drawn greyed through a temporary translate and scale, which
                ' is reset right after.
                ControlPaint.DrawImageDisabled(e.Graphics, Me.Image, 0, 0, SystemColors.ControlLightLight)
                e.Graphics.ResetTransform()
            Else
                Dim r0 As New System.Drawing.RectangleF(0, 0, CType(Me.Image.Width, System.Single), CType(Me.Image.Height, System.Single))
                Dim r1 As New System.Drawing.RectangleF(CType(SquareImage.Left, System.Single), CType(SquareImage.Top, System.Single), CType(SquareImage.Width, System.Single), CType(SquareImage.Height, System.Single))
                e.Graphics.DrawImage(Me.Image, r1, r0, System.Drawing.GraphicsUnit.Pixel)
            End If
        End If
        If Not String.IsNullOrEmpty(Text) Then
            ' The bold font is created per paint and disposed by Using.
            Using BoldFont As New Font(font, FontStyle.Bold)
                System.Windows.Forms.TextRenderer.DrawText(e.Graphics, Text, BoldFont, r2, Color.Black, TextFormatFlags.VerticalCenter)
            End Using
        End If
        ' Static locals in an instance method persist per instance, so each group creates its pens
        ' only once.
        Static PenLight As New Pen(Color.FromArgb(255, 206, 206, 206))
        Static PenDark As New Pen(Color.FromArgb(255, 255, 255, 255))
        r.Y += HeadImage.Height
        Dim VisCount As Integer = 0
        ' At 0% no child rows are painted at all.
        If miSlidePercent > 0 Then
            For iFix As Integer = 0 To miFixedButtons - 1
                If mButtons.Count > iFix Then
                    VisCount += 1
                    mButtons(iFix).Paint(e, font, Scrolling, Me.Enabled)
                    r.Y = r.Y + DefValue.DefaultButtonHeight
                    If iFix < mButtons.Count - 1 Then
                        e.Graphics.DrawLine(PenLight, r.X + 5, r.Y, r.Right - 6, r.Y)
                        e.Graphics.DrawLine(PenDark, r.X + 6, r.Y + 1, r.Right - 5, r.Y + 1)
                    End If
                End If
            Next
            ' Scrolled rows start after the pinned ones; a separator pair is drawn under every row
            ' except the last, and painting stops once a row passes the group's bottom.
            For i As Integer = StartButton + miFixedButtons To mButtons.Count - 1
                Dim b As SideButton = mButtons(i)
                VisCount += 1
                If b.Visible Then
                    b.Paint(e, font, Scrolling, Me.Enabled)
                    r.Y = r.Y + DefValue.DefaultButtonHeight
                    If i < mButtons.Count - 1 Then
                        e.Graphics.DrawLine(PenLight, r.X + 5, r.Y, r.Right - 6, r.Y)
                        e.Graphics.DrawLine(PenDark, r.X + 6, r.Y + 1, r.Right - 5, r.Y + 1)
                    End If
                    If r.Y > Me.Bounds.Bottom Then Exit For
                End If
            Next
        End If
        ' Arrow buttons are left out while Scrolling is set.
        If Not Scrolling Then
            If ButtonUp.Visible Then
                ButtonUp.Paint(e, font, Scrolling, True)
            End If
            If ButtonDown.Visible Then
                ButtonDown.Paint(e, font, Scrolling, True)
            End If
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Index just past the last row that fully fits, relative to StartButton.
    ''' </summary>
    Private Function LastButtonVisible() As Integer
        Return StartButton + (Me.Bounds.Height - DefValue.DefaultGroupHeight) \ DefValue.DefaultButtonHeight
    End Function

    ''' <summary>
    ''' Scrolls one row down while hidden rows remain below; otherwise it only disables the down
    ''' arrow.
    ''' </summary>
    Private Sub ButtonDown_ButtonClicked() Handles ButtonDown.ButtonClicked
        If LastButtonVisible() < miVisibleButtons Then
            StartButton += 1
            ButtonUp.Enabled = True
            Return
        Else
            ButtonDown.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Scrolls one row up unless already at the top, in which case it disables the up arrow.
    ''' </summary>
    Private Sub ButtonUp_ButtonClicked() Handles ButtonUp.ButtonClicked
        If StartButton > 0 Then
            StartButton -= 1
            ButtonDown.Enabled = True
        Else
            ButtonUp.Enabled = False
        End If
    End Sub

    Private Shared bmpScrollUp As New Bitmap(GetType(SideBar), "arrow_up_blue.png")
    Private Shared bmpScrollDown As New Bitmap(GetType(SideBar), "arrow_down_blue.png")

    ''' <summary>
    ''' One texture brush per instance for each header state; Paint resets and translates whichever
    ''' one it uses.
    ''' </summary>
    Private mBshRightPressed As New TextureBrush(Resources("Menuehead-press-rechts"))
    Private mBshRightOver As New TextureBrush(Resources("Menuehead-hover-rechts"))
    Private mBshRightNormal As New TextureBrush(Resources("Menuehead-rechts"))

    Private Sub mButtons_ButtonChanged(ByVal sender As Object, ByVal e As SideButton.ButtonChangedEventArgs) Handles mButtons.ButtonChanged
        RaiseButtonChanged(sender, e)
    End Sub

    Private Sub mButtons_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles mButtons.VisibleChanged
        RaiseVisibleChanged(sender, e)
    End Sub

    Private Sub mButtons_Changed(ByVal sender As Object, ByVal e As System.EventArgs) Handles mButtons.Changed
        RaiseChanged(sender, e)
    End Sub

    Private Sub mButtons_AfterAddButton(ByVal sender As Object, ByVal e As System.EventArgs) Handles mButtons.AfterAddButton
        ' sender is the button just added, and this links it back to its owning group.
        CType(sender, SideButton).mGroup = Me
    End Sub

    Private Sub mButtons_AfterRemoveButton(ByVal sender As Object, ByVal e As System.EventArgs) Handles mButtons.AfterRemoveButton
        ' Moves the scroll window up one row after a removal, but never below 0.
        If StartButton > 0 Then StartButton -= 1
    End Sub

    Private Sub mButtons_EnsureVisible(ByVal sender As Object, ByVal e As System.EventArgs) Handles mButtons.EnsureVisibleChanged
        RaiseEnsureVisible(sender, e)
    End Sub
End Class
