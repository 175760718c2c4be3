' Event data describing two tables with their keys and aliases, a sort column, a distinct flag,
' and a field for temp-table SQL.
Imports System
Imports System.Windows.Forms

Public Class FetchTempTableArgs
    Inherits System.EventArgs

    Public UseDistinct As Boolean

    ''' <summary>
    ''' Starts as an empty string rather than Nothing, as do SecondTable, SortColumnCase and
    ''' SortColumnTable.
    ''' </summary>
    Public FirstTable As String = ""

    Public FirstTableAlias As String

    Public FirstTablePrimaryKey As String

    Public FirstTablePrimaryKeyAlias As String

    Public FirstTableKeyToSecond As String

    Public SecondTable As String = ""

    Public SecondTablePrimaryKey As String

    Public SecondTablePrimaryKeyAlias As String

    Public SecondTableKeyToFirst As String

    Public SortColumn As String

    Public SortColumnCase As String = ""

    Public SortColumnTable As String = ""

    Public TempTableSql As String

End Class
