Imports System.Drawing.Drawing2D

Namespace LabelGradient
    ''' <summary>
    ''' Caption label with a gradient background. With XButton set it shows a small close button
    ''' at the right edge; a click on it raises ClosedButtonClick.
    ''' </summary>
    Public Class LabelGradient
        Inherits Label

        Public Event ClosedButtonClick(sender As Object)

        Private mColorOne As Color = Color.White
        Private mColorTwo As Color = Color.Gray
        Private mGradientMode As LinearGradientMode = LinearGradientMode.Vertical
        Private mXButton As Boolean
        Private mBorderStyle As Border3DStyle = Border3DStyle.Flat

        Public Sub New()
            ' The whole label is painted in OnPaint, so a resize must repaint it all.
            SetStyle(ControlStyles.ResizeRedraw Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.UserPaint, True)
        End Sub

        Public Property GradientColorOne As Color
            Get
                Return mColorOne
            End Get
            Set(value As Color)
                mColorOne = value
                Invalidate()
            End Set
        End Property
        Public Property GradientColorTwo As Color
            Get
                Return mColorTwo
            End Get
            Set(value As Color)
                mColorTwo = value
                Invalidate()
            End Set
        End Property
        Public Property GradientMode As LinearGradientMode
            Get
                Return mGradientMode
            End Get
            Set(value As LinearGradientMode)
                mGradientMode = value
                Invalidate()
            End Set
        End Property
        Public Property XButton As Boolean
            Get
                Return mXButton
            End Get
            Set(value As Boolean)
                mXButton = value
                Invalidate()
            End Set
        End Property
        Public Shadows Property BorderStyle As Border3DStyle
            Get
                Return mBorderStyle
            End Get
            Set(value As Border3DStyle)
                mBorderStyle = value
                Invalidate()
            End Set
        End Property

        ''' <summary>
        ''' Square at the right edge, vertically centred, at most 13 pixels.
        ''' </summary>
        Private ReadOnly Property ButtonRect As Rectangle
            Get
                Dim iSize As Integer = Math.Min(13, Height - 4)
                Return New Rectangle(Width - iSize - 3, (Height - iSize) \ 2, iSize, iSize)
            End Get
        End Property

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            Dim rcText As Rectangle = ClientRectangle
            ' LinearGradientBrush throws on an empty rectangle, e.g. inside a collapsed panel.
            If rcText.Width <= 0 OrElse rcText.Height <= 0 Then Exit Sub
            Using br As New LinearGradientBrush(rcText, mColorOne, mColorTwo, mGradientMode)
                e.Graphics.FillRectangle(br, rcText)
            End Using

            If mXButton Then
                Dim rcButton As Rectangle = ButtonRect
                rcText.Width = rcButton.Left - 2
                rcButton.Inflate(-3, -3)
                Using pen As New Pen(ForeColor, 2)
                    e.Graphics.DrawLine(pen, rcButton.Left, rcButton.Top, rcButton.Right, rcButton.Bottom)
                    e.Graphics.DrawLine(pen, rcButton.Left, rcButton.Bottom, rcButton.Right, rcButton.Top)
                End Using
            End If

            ' ContentAlignment is a bit set: &H70 are the Middle values, &H700 the Bottom values,
            ' &H222 the Center values and &H444 the Right values.
            Dim flags As TextFormatFlags = TextFormatFlags.SingleLine Or TextFormatFlags.EndEllipsis Or TextFormatFlags.NoPrefix
            If (TextAlign And &H70) <> 0 Then flags = flags Or TextFormatFlags.VerticalCenter
            If (TextAlign And &H700) <> 0 Then flags = flags Or TextFormatFlags.Bottom
            If (TextAlign And &H222) <> 0 Then flags = flags Or TextFormatFlags.HorizontalCenter
            If (TextAlign And &H444) <> 0 Then flags = flags Or TextFormatFlags.Right
            TextRenderer.DrawText(e.Graphics, Text, Font, rcText, ForeColor, flags)

            ControlPaint.DrawBorder3D(e.Graphics, ClientRectangle, mBorderStyle)
        End Sub

        Protected Overrides Sub OnMouseClick(e As MouseEventArgs)
            MyBase.OnMouseClick(e)
            If mXButton AndAlso e.Button = MouseButtons.Left AndAlso ButtonRect.Contains(e.Location) Then RaiseEvent ClosedButtonClick(Me)
        End Sub
    End Class
End Namespace
