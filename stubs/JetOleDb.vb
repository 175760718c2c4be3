' Stand-in for Jet OLE DB (System.Data.OleDb with "Provider=Microsoft.Jet.OLEDB.4.0"), through which
' C64Archiv reads the old archives (.mdb) of versions 2.x/3.x. Jet is missing here, so an old archive
' is an SQLite file at the .mdb path that keeps the old tables (Config, Category, C64Files). Names in
' the root namespace come before the Imports, so these classes take the place of System.Data.OleDb's
' in InitDB and frmDBUpdate and read the file with System.Data.SQLite.
Imports System.Data.Common
Imports System.Data.SQLite

Public Class OleDbConnection
    Friend ReadOnly Connection As SQLiteConnection

    ''' <summary>
    ''' Takes the file from "Data Source=" of the Jet connection string; like Jet, Open fails when it is missing.
    ''' </summary>
    Public Sub New(ByVal connectionString As String)
        Dim Jet As New DbConnectionStringBuilder With {.ConnectionString = connectionString}
        Connection = New SQLiteConnection(New SQLiteConnectionStringBuilder With {.DataSource = CStr(Jet("Data Source")), .FailIfMissing = True}.ConnectionString)
    End Sub

    Public Sub Open()
        Connection.Open()
    End Sub

    Public Sub Close()
        Connection.Close()
    End Sub
End Class

Public Class OleDbCommand
    Public Property CommandText As String
    Friend ReadOnly Connection As OleDbConnection

    Public Sub New(ByVal cmdText As String, ByVal connection As OleDbConnection)
        CommandText = cmdText
        Me.Connection = connection
    End Sub

    Public Function ExecuteScalar() As Object
        Using Command As New SQLiteCommand(CommandText, Connection.Connection)
            Return Command.ExecuteScalar
        End Using
    End Function
End Class

''' <summary>
''' Fill reads what SelectCommand's CommandText says at the time of the call.
''' </summary>
Public Class OleDbDataAdapter
    Inherits System.ComponentModel.Component
    Public ReadOnly SelectCommand As OleDbCommand

    Public Sub New(ByVal selectCommand As OleDbCommand)
        Me.SelectCommand = selectCommand
    End Sub

    Public Sub New(ByVal selectCommandText As String, ByVal selectConnection As OleDbConnection)
        Me.New(New OleDbCommand(selectCommandText, selectConnection))
    End Sub

    Public Function Fill(ByVal dataTable As DataTable) As Integer
        Using Adapter As New SQLiteDataAdapter(SelectCommand.CommandText, SelectCommand.Connection.Connection)
            Return Adapter.Fill(dataTable)
        End Using
    End Function

    Public Function Fill(ByVal dataSet As DataSet) As Integer
        Using Adapter As New SQLiteDataAdapter(SelectCommand.CommandText, SelectCommand.Connection.Connection)
            Return Adapter.Fill(dataSet)
        End Using
    End Function
End Class

' Callers also write OleDb.OleDbConnection and OleDb.OleDbDataAdapter.
Namespace OleDb
    Public Class OleDbConnection
        Inherits C64Archiv.OleDbConnection

        Public Sub New(ByVal connectionString As String)
            MyBase.New(connectionString)
        End Sub
    End Class

    Public Class OleDbDataAdapter
        Inherits C64Archiv.OleDbDataAdapter

        Public Sub New(ByVal selectCommandText As String, ByVal selectConnection As C64Archiv.OleDbConnection)
            MyBase.New(selectCommandText, selectConnection)
        End Sub
    End Class
End Namespace
