Public Class MyCustomToolStripControlHost
    Inherits ToolStripControlHost

    Public Sub New()
        MyBase.New(New Control())
    End Sub

    Public Sub New(c As Control)
        MyBase.New(c)
    End Sub

End Class

Public Class myCustomProgressBar
    Inherits ProgressBar

    Dim _Text As String

    Public Overrides Property Text As String
        Get
            ' Mono creates the window with Text as its caption and fails on Nothing.
            Return If(_Text, "")
        End Get
        Set(value As String)
            _Text = value
        End Set
    End Property


    Const WmPaint As Integer = 15

    Protected Overrides Sub OnPaint(e As PaintEventArgs)
        ' Mono draws the bar itself and then calls OnPaint, so a Refresh here would repaint without end.
        PaintText()
    End Sub

    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        MyBase.WndProc(m)
        ' The text is drawn after the base handles WM_PAINT (15), so it lies on top of the bar the
        ' control has just painted.
        If m.Msg = WmPaint Then
            PaintText()
        End If
    End Sub

    Private Sub PaintText()
        Dim s As String = Text
        ' Empty Text falls back to the count, e.g. Value 3 and Maximum 10 give "3/10".
        If s = "" Then s = Value.ToString() & "/" & Me.Maximum

        Using g As Graphics = Me.CreateGraphics

            Dim szString As SizeF = g.MeasureString(s, Font)
            ' Centred: a 100-pixel-wide bar with 30-pixel-wide text puts the text at x = 35.
            g.DrawString(s, Font, Brushes.Black, Me.Width / 2 - szString.Width / 2, Me.Height / 2 - szString.Height / 2)
        End Using

    End Sub

End Class
