' Form whose controls InitializeComponent creates when it is constructed.
Imports System.Windows.Forms
Partial Public Class frmAskFileOverwrite
    Inherits Form

    Public Sub New()
        InitializeComponent()
    End Sub
End Class
