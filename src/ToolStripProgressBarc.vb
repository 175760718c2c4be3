''' <summary>
''' Hosts a myCustomProgressBar on a ToolStrip through MyCustomToolStripControlHost and sets it to
''' continuous style when constructed. ProgressBarControl casts the hosted Control back to that
''' type, and Value reads and writes the bar's Value through it.
''' </summary>
Public Class ToolStripProgressBarC
    Inherits MyCustomToolStripControlHost

    Public Sub New()

        ' Call the ToolStripControlHost to do the actual work.
        MyBase.New(New myCustomProgressBar)
        CType(Me.Control, myCustomProgressBar).Style = ProgressBarStyle.Continuous

    End Sub

    Public ReadOnly Property ProgressBarControl() As myCustomProgressBar
        Get
            Return CType(Me.Control, myCustomProgressBar)
        End Get
    End Property

    Public Property Value As Integer
        Set(ByVal value As Integer)
            ProgressBarControl.Value = value
        End Set
        Get
            Return ProgressBarControl.Value
        End Get
    End Property

End Class
