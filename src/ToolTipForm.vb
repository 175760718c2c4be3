Imports System
Imports System.Windows.Forms
Imports System.Drawing

Public Class ToolTipForm
    Inherits Form

    Dim value As Double = 0
    Private iHold As Integer
    Private Fade As Boolean = True

    Private WithEvents t As New Timer
    Private l As New Label

    Public Sub ShowTip(Message As String)
        t.Stop()
        l.Text = Message & " "
        Opacity = 0.1
        Visible = True
        ' Text must be set first: the auto-sized label's new bounds give the window its size.
        Size = New Size(l.Bounds.Width + 2, l.Bounds.Height * 2 + 3)
        Location = New Point(0, Me.ParentForm.Height - Size.Height - 3)
        BringToFront()
        value = 0
        Fade = True
        ' At a 10 ms interval, 200 ticks hold full opacity for about two seconds. Fade-in takes
        ' about 34 ticks (0.03 per tick, from 0 to above 1).
        iHold = 200
        t.Interval = 10
        t.Start()
    End Sub

    Private Sub ToolTipForm_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        t.Stop()
        Me.Opacity = 0
        ' A close by the user is cancelled and the form is only made transparent, so the same
        ' instance can be shown again by ShowTip.
        e.Cancel = (e.CloseReason = CloseReason.UserClosing)
    End Sub

    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles Me.Load

        l.Parent = Me
        l.BorderStyle = BorderStyle.FixedSingle
        l.AutoSize = True
        l.BackColor = Color.Yellow
        l.Location = New Point(0, 0)
        l.Font = New Font(l.Font.FontFamily, 9, FontStyle.Bold)

        Me.Anchor = AnchorStyles.Left Or AnchorStyles.Bottom
        Me.FormBorderStyle = FormBorderStyle.FixedToolWindow
        Me.ControlBox = False
        Me.BackColor = Color.White
        Me.ShowInTaskbar = False
        Visible = True
    End Sub

    Private Sub t_Tick(sender As Object, e As EventArgs) Handles t.Tick
        ' Fade keeps the fade phase across ticks. It turns back to True when ShowTip starts a tip
        ' or once the fade-out ends.

        Me.Opacity = value
        If Fade Then
            value += 0.03
            If value > 1 Then Fade = False
        Else
            If iHold <> 0 Then
                iHold -= 1
            Else
                value -= 0.03
                If value < 0 Then
                    Fade = True
                    t.Stop()
                    Me.Hide()
                End If
            End If
        End If
    End Sub

End Class
