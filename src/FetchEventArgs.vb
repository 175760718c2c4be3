' Event data holding a row index, icon index, column name and value.
Imports System

Public Class FetchEventArgs
    Inherits EventArgs

    Public RowIndex As Integer

    Public IconIndex As Integer

    Public Column As String

    Public Value As Object
End Class
