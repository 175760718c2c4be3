' Keeps the state of a side-bar button (text, image, checked, enabled, visible, key, tag, tooltip)
' and paints it into the rectangle given through Bounds. Property setters report changes through
' events: Changed for appearance, VisibleChanged and EnsureVisibleChanged for layout, and the
' public ButtonChanged with a ButtonChangedEventArgs for enable and visibility changes. Outside
' code sets the hover and pressed flags through the Friend ButtonOver and ButtonPressed
' properties. Paint reads those flags to draw a gradient highlight, a scaled image with an
' optional overlay, and clipped text.
Imports System.ComponentModel
Imports System.Drawing.Drawing2D

<global.System.Serializable(), _
ToolboxItem(False), _
DesignTimeVisible(False), _
DefaultProperty("Button")> _
Public Class SideButton
  Inherits System.ComponentModel.Component

#Region " Construction "
  ' Gets set if the Button is part of a Group
  Friend mGroup As SideGroup = Nothing
#End Region

  Private mtKey As String = ""
  Private mtText As String = "", mTag As Object = Nothing
  Private mtToolTip As String = ""
  Private mfVisible As Boolean = True
  Private mfEnabled As Boolean = True
  Private mImage As Image = Nothing
  Private mImageSm As Image = Nothing
  Private mfChecked As Boolean = False
  ''' <summary>
  ''' Holds the Over and Pressed flags behind ButtonOver and ButtonPressed, which Paint reads to
  ''' pick the highlight colours.
  ''' </summary>
  Private Button As State

  ''' <summary>
  ''' Payload of ButtonChanged, naming the button and which ButtonEvent occurred.
  ''' </summary>
  Public Class ButtonChangedEventArgs
    Inherits System.EventArgs
    Public Button As SideButton
    Public [Event] As ButtonEvent

#Region "Construction"
    Public Sub New(ByVal b As SideButton, ByVal e As ButtonEvent)
      [Event] = e
      Button = b
    End Sub
#End Region

  End Class
  Public Enum ButtonEvent
    VisibleChanged = 1
    EnableChanged = 2
    Clicked = 3
  End Enum

  Friend Event VisibleChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
  Friend Event Changed(ByVal sender As System.Object, ByVal e As System.EventArgs)
  Friend Event EnsureVisibleChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
  Public Event ButtonChanged(ByVal sender As Object, ByVal e As ButtonChangedEventArgs)

#Region "Private"
  <Browsable(False)>
  Friend ReadOnly Property Group() As SideGroup
    Get
      Return mGroup
    End Get
  End Property


  <Browsable(False)> _
Public Overridable ReadOnly Property IsGroup() As Boolean
    Get
      Return False
    End Get
  End Property

''' <summary>
''' VB raises an event only inside its declaring class, so these Protected wrappers let derived
''' classes fire the base events.
''' </summary>
Protected Sub RaiseButtonChanged(ByVal sender As Object, ByVal e As SideButton.ButtonChangedEventArgs)
  RaiseEvent ButtonChanged(sender, e)
End Sub
Protected Sub RaiseVisibleChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
  RaiseEvent VisibleChanged(sender, e)
End Sub

Protected Sub RaiseEnsureVisible(ByVal sender As System.Object, ByVal e As System.EventArgs)
  RaiseEvent EnsureVisibleChanged(sender, e)
End Sub

Protected Sub RaiseChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
  RaiseEvent Changed(sender, e)
End Sub

Friend Property ButtonOver() As Boolean
    Get
      Return Button.Over
    End Get
    Set(ByVal Value As Boolean)
      Button.Over = Value
    End Set
  End Property

  Friend Property ButtonPressed() As Boolean
    Get
      Return Button.Pressed
    End Get
    Set(ByVal Value As Boolean)
      Button.Pressed = Value
    End Set
  End Property
#End Region

#Region "Features"
#Region " Position "
  Dim mUpdateArea, mBounds As Rectangle

  <Browsable(False), _
 DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
Public Overridable Property Bounds() As Rectangle
    Get
      Return mBounds
    End Get
    Set(ByVal Value As Rectangle)
      mBounds = Value
    End Set
  End Property

  ''' <summary>
  ''' Grows Bounds by one pixel on every side so that invalidating it also repaints the border; for
  ''' Bounds (0,0,100,30) the region is (-1,-1,102,32).
  ''' </summary>
  Friend Overridable ReadOnly Property UpdateRegion() As Region
    Get
      Dim t As Rectangle = mBounds
      t.Inflate(1, 1)
      Return New Region(t)
    End Get
  End Property
#End Region
#Region " Behaviour "
  <Category("C64Archiv"), DefaultValue(False)> _
Public Property Checked() As Boolean
    Get
      Return mfChecked
    End Get
    Set(ByVal Value As Boolean)
      ' Setters here raise their events on every assignment, even when the value does not change.
      mfChecked = Value
      RaiseEvent Changed(Me, New System.EventArgs)
    End Set
  End Property
  <Category("C64Archiv"), DefaultValue("")> _
Public Property Key() As String
    Get
      Return mtKey
    End Get
    Set(ByVal Value As String)
      mtKey = Value
    End Set
  End Property

  <Category("C64Archiv"), DefaultValue("")> _
Public Property ToolTipText() As String
    Get
      Return mtToolTip
    End Get
    Set(ByVal Value As String)
      mtToolTip = Value
    End Set
  End Property

  <Browsable(False)> _
Public Property Tag() As Object
    Get
      Return mTag
    End Get
    Set(ByVal Value As Object)
      mTag = Value
    End Set
  End Property
  ''' <summary>
  ''' Designer hook under the ShouldSerialize naming convention: Tag is serialized only when it is
  ''' not Nothing.
  ''' </summary>
  Public Function ShouldSerializeTag() As Boolean
    Return (Not Nothing Is Tag)
  End Function

  <Category("C64Archiv"), DefaultValue("")> _
Public Property Text() As String
    Get
      Return mtText
    End Get
    Set(ByVal Value As String)
      mtText = Value
      RaiseEvent Changed(Me, New System.EventArgs)
    End Set
  End Property
  <Category("C64Archiv"), DefaultValue(True)> _
Public Property Enabled() As Boolean
    Get
      Return mfEnabled
    End Get
    Set(ByVal Value As Boolean)
      ' Enabled raises Changed for repainting and ButtonChanged with EnableChanged for public
      ' listeners; Key, ToolTipText and Tag raise no events at all.
      mfEnabled = Value
      RaiseEvent Changed(Me, New System.EventArgs)
      RaiseEvent ButtonChanged(Me, New ButtonChangedEventArgs(Me, ButtonEvent.EnableChanged))
    End Set
  End Property

  <Category("C64Archiv"), DefaultValue(True)> _
Public Property Visible() As Boolean
    Get
      Return mfVisible
    End Get
    Set(ByVal Value As Boolean)
      ' Visibility raises VisibleChanged instead of Changed, so listeners can treat it as a layout
      ' change rather than just a repaint.
      mfVisible = Value
      RaiseEvent VisibleChanged(Me, New System.EventArgs)
      RaiseEvent ButtonChanged(Me, New ButtonChangedEventArgs(Me, ButtonEvent.VisibleChanged))
    End Set
  End Property
  <Category("C64Archiv"), _
  Description("24x24 Shadow"), _
  DefaultValue(GetType(Image), Nothing)> _
  Public Property Image() As Image
      Get
          Return mImage
      End Get
      Set(ByVal Value As Image)
          mImage = Value
          RaiseEvent Changed(Me, New System.EventArgs)
      End Set
  End Property

  ''' <summary>
  ''' Only raises EnsureVisibleChanged; whoever handles that event must bring the button into view.
  ''' </summary>
  Public Sub EnsureVisible()
  RaiseEvent EnsureVisibleChanged(Me, New System.EventArgs)
  End Sub

#End Region

#End Region

#Region "Render"
  Friend Overridable Sub Paint(ByVal e As System.Windows.Forms.PaintEventArgs, ByVal font As System.Drawing.Font, ByVal Scrolling As Boolean, Optional ByVal GroupEnabled As Boolean = True)
      ' The working rectangle is Bounds moved down 2 and shortened by 3, so a 30-pixel-high button
      ' paints within 27 pixels; it is built before the visibility check but used only after it.
      Dim rect As Rectangle = Bounds
      rect.Y += 2
      rect.Height -= 3

      If Not Visible Then Return


      ' Highlight only when both the button and its group are enabled and it is pressed, hovered
      ' or checked. Checked alone fades MintCream to Orange, hover or press makes the lower colour
      ' OrangeRed, and pressing swaps the two so the gradient runs upside down.
      If Enabled AndAlso GroupEnabled AndAlso (ButtonPressed OrElse ButtonOver OrElse mfChecked) Then
          Dim c1 As Color = Color.MintCream
          Dim c2 As Color = Color.Orange
          If ButtonOver And mfChecked Then
              c2 = Color.OrangeRed
          ElseIf ButtonPressed OrElse ButtonOver Then
              c2 = Color.OrangeRed
          End If
          If ButtonPressed Then
              Dim h As Color = c2
              c2 = c1
              c1 = h
          End If
          Using b As LinearGradientBrush = New LinearGradientBrush(rect, c1, c2, LinearGradientMode.Vertical)
              ' The fill is inset one pixel so the gray border drawn next stays visible;
              ' DrawRectangle needs width and height minus one to stay inside rect.
              e.Graphics.FillRectangle(b, rect.Left + 1, rect.Top + 1, rect.Width - 2, rect.Height - 2)
          End Using
          Using p As New Pen(Color.FromArgb(255, 144, 144, 144))
              e.Graphics.DrawRectangle(p, rect.Left, rect.Top, rect.Width - 1, rect.Height - 1)
          End Using
      End If


      ' Moves the image and text area one more pixel down once the highlight is drawn.
      rect.Y += 1

      If Not Image Is Nothing Then
          ' The scale factor only shrinks. A 48x48 image in a 24-pixel-high area gives sc 2 and is
          ' drawn at 24x24, while a 16x16 image keeps sc 1 and is centred with offset (24-16)\2 =
          ' 4. The image always starts 10 pixels from the left edge.
          Dim sc As Double = Math.Max(1, Math.Max(Image.Width / rect.Width, Image.Height / rect.Height))

          Dim rd As New Rectangle(rect.Left + 10, rect.Top + (rect.Height - CInt(Image.Height / sc)) \ 2, CInt(Image.Width / sc), CInt(Image.Height / sc))

          If Not Enabled Then
              ' Disabled images go through a translate-and-scale transform because
              ' DrawImageDisabled only takes a position; ResetTransform afterwards puts the
              ' Graphics back to identity before the text is drawn.
              e.Graphics.TranslateTransform(rd.X, rd.Y)
              e.Graphics.ScaleTransform(1 / sc, 1 / sc)
              ControlPaint.DrawImageDisabled(e.Graphics, Image, 0, 0, SystemColors.ControlLightLight)
              e.Graphics.ResetTransform()
          Else
              Dim rs As New RectangleF(0, 0, Image.Width, Image.Height)
              Dim rd2 = New RectangleF(rd.Left, rd.Top, rd.Width, rd.Height)
              ' The source rectangle is the whole image in pixels, so the destination rectangle
              ' alone sets the scaled size.
              e.Graphics.DrawImage(Image, rd2, rs, GraphicsUnit.Pixel)
              '<----- hinzugefügt, um ein HAKEN an Einzoomen beim zufügen rechts bei Bildern anzeigen zu können ----->
              If mfChecked Then
                  ' dont scale this:
                  rd2 = New RectangleF(rd.Left + 10, rd.Top + 8, rd.Width, rd.Height)
                  ' The overlay uses rd's size as its source rectangle, copying that much of the
                  ' resource at 1:1, offset 10 right and 8 down from the image; Using disposes the
                  ' resource image after drawing.
                  rs = New RectangleF(0, 0, rd.Width, rd.Height)
                  Using addImg As Image = My.Resources.add
                      e.Graphics.DrawImage(addImg, rd2, rs, GraphicsUnit.Pixel)
                  End Using
              End If
          End If
      End If

      ' Text starts 42 pixels in from the left, past the image column, and is clipped with an
      ' ellipsis and centred vertically.
      rect.X += 42
      rect.Width -= 42
      If Not String.IsNullOrEmpty(Text) Then
          TextRenderer.DrawText(e.Graphics, Text, font, rect, Color.Black, TextFormatFlags.EndEllipsis Or TextFormatFlags.VerticalCenter Or TextFormatFlags.PreserveGraphicsClipping)
      End If

  End Sub
#End Region

End Class
