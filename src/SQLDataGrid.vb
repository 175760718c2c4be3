' SQLDataGrid shows SQLite query results in a virtual-mode DataGridView whose base grid holds only
' as many rows as fit on screen. An external scrollbar supplies the offset of the first visible
' data row, and each cell value is read through a two-page row cache (Cache). A DataRetriever
' fills that cache either by LIMIT paging or by rowid ranges of a sorted temp table. InitDataGrid
' parses the select list into SqlField definitions and builds the columns; LoadDatas then chooses
' a load state, builds or reuses the temp table, counts rows and starts a BackgroundWorker that
' creates the cache. With a cache limit, a first load of only the leading rows is widened to a
' full load when the user nears the end. Descending order comes from reversing indexes rather than
' re-sorting, and selection lives in SelectedRows by display position, painted in RowPrePaint.
Imports System.ComponentModel
Imports System.Data.SQLite

Public Class SQLDataGrid : Inherits DataGridView
    ''' <summary>
    ''' Raised from CellValueNeeded only for columns whose SqlField has FetchContent set; the
    ''' handler may replace the value and the icon index.
    ''' </summary>
    Public Event FetchContent(ByVal sender As Object, ByVal e As FetchEventArgs)
    ''' <summary>
    ''' Raised while columns are rebuilt, after the select list is parsed and before any column
    ''' exists, so the handler can set captions, widths, types and visibility.
    ''' </summary>
    Public Event FetchFieldsProperties(ByVal Fields As Dictionary(Of String, SqlField))
    ''' <summary>
    ''' Raised only when no cache limit is set; a handler can write the row count into RowCount, and
    ''' leaving it at -1 makes the grid run its own COUNT query.
    ''' </summary>
    Public Event FetchRowCount(ByVal sender As Object, ByRef RowCount As Integer)
    ''' <summary>
    ''' Raised before a temp table is created; the handler fills in the table, key, alias and join
    ''' names that the CREATE statement is built from.
    ''' </summary>
    Public Event FetchSQLTempTable(ByVal sender As Object, ByVal e As FetchTempTableArgs)
    ''' <summary>
    ''' Raised when the background load finishes, with the seconds since LoadDatas started and the
    ''' resulting DataCount.
    ''' </summary>
    Public Event LoadingTime(ByVal sender As Object, ByVal Seconds As Double, ByVal RowCount As Integer)

    ''' <summary>
    ''' True at the start of each load; set to False when that load had to build a new temp table.
    ''' </summary>
    Public CachLoad As Boolean
    ''' <summary>
    ''' Field definitions keyed by the SQL expression from the select list; each column's Name is
    ''' that key.
    ''' </summary>
    Public FieldsCol As Dictionary(Of String, SqlField)
    Public FillLastColumn As Boolean = True
    ''' <summary>
    ''' Set while loading and while RowCount changes; the cell value, key, wheel and selection
    ''' handlers do nothing while it is True.
    ''' </summary>
    Public IsLoading As Boolean
    ''' <summary>
    ''' Rows whose first column value is greater than this are painted with red text; -1 turns this
    ''' off and is set again on each connection change.
    ''' </summary>
    Public StartNewFileID As Integer

    Private mConnection As SQLiteConnection
    Private mConnectionPath As String
    ''' <summary>
    ''' The command of the current DataRetriever, handed back through its ByRef constructor argument
    ''' and disposed before the next retriever or connection replaces it.
    ''' </summary>
    Private mCacheCommand As SQLiteCommand

    ''' <summary>
    ''' Key under which TempTables and TempWhereTables store the row count of the last full load,
    ''' next to the per-table state entries.
    ''' </summary>
    Private Const FULLOADED = "FULLOADED"
    ''' <summary>
    ''' Rows per cache page, used for both LIMIT paging and rowid ranges.
    ''' </summary>
    Private Const ROWSCACHECOUNT = 200

    Private mfColumnsInitialized As Boolean = False
    Private mfInClearSelection As Boolean = False
    Private mfMultiSelect As Boolean = False
    ''' <summary>
    ''' True once DataCount is valid for the current query; LoadDatas skips counting when it is
    ''' already True.
    ''' </summary>
    Private mfQueryCounted As Boolean = False

    Private mActLoadState As TableStates = TableStates.START
    ''' <summary>
    ''' Zero means no limit; otherwise the first load of a temp table takes only this many rows.
    ''' </summary>
    Private mCacheLimit As Integer = 0
    ''' <summary>
    ''' Either "" or " Limit n", appended to the temp table CREATE statement.
    ''' </summary>
    Private mLimitSql As String = ""

    Private mDataCount As Integer
    Public mFUllLoadedCount As Integer
    Private mImageList() As System.Drawing.Bitmap
    Private mOrgRecordSource As String
    Private mNewRecordSource As String
    ''' <summary>
    ''' Query text without the filter; with temp tables the filter is already applied when the table
    ''' is built.
    ''' </summary>
    Private mSelectStatement As String
    ''' <summary>
    ''' Scroll position to restore after a reload; LoadDatas clamps it to the new count and then
    ''' resets it to 0.
    ''' </summary>
    Private mActScrollValue As Integer = 0
    Private mTempTable As String
    Private mUseTempTable As Boolean = False
    ''' <summary>
    ''' Last non-empty filter; a different one marks every filtered temp table stale.
    ''' </summary>
    Private mLastWhere As String = ""
    ''' <summary>
    ''' Current filter, "" when unfiltered; it chooses TempWhereTables over TempTables and adds
    ''' "Where" to temp table names.
    ''' </summary>
    Private mActWhere As String
    ''' <summary>
    ''' Re-entry guard for AdjustScrollbar, whose width and RowCount changes raise Resize and
    ''' SelectionChanged again.
    ''' </summary>
    Private mInScrollbar As Boolean
    ''' <summary>
    ''' Set by a mouse press on the grid body and cleared by SelectionChanged, so a click that moved
    ''' the base selection is handled only once.
    ''' </summary>
    Private mMouseDown As Boolean
    Private mSortColumn As String = ""
    Private mSortOrder As SortOrder = SortOrder.Ascending
    Friend ListCache As Cache
    ''' <summary>
    ''' Selection is kept here by display position (grid row plus scroll offset), because the base
    ''' grid only holds the visible rows.
    ''' </summary>
    Public Shadows Property SelectedRows As New SelectedRowClass(Me)

    ''' <summary>
    ''' A cell by column name; the name matches without regard to case as on Windows, where the
    ''' code's names (e.g. "iFiletype") differ in case from the SQL's ("iFileType"); Mono matches
    ''' exactly.
    ''' </summary>
    Default Public Overloads ReadOnly Property Item(ByVal columnName As String, ByVal rowIndex As Integer) As DataGridViewCell
        Get
            Return MyBase.Item(ColumnIndex(columnName), rowIndex)
        End Get
    End Property

    ''' <summary>
    ''' Column lookup that ignores case; First throws InvalidOperationException when no column
    ''' matches.
    ''' </summary>
    Friend Function ColumnIndex(ByVal columnName As String) As Integer
        Return Columns.Cast(Of DataGridViewColumn).First(Function(Column) String.Equals(Column.Name, columnName, StringComparison.OrdinalIgnoreCase)).Index
    End Function

    ''' <summary>
    ''' Builds the Cache off the UI thread; LoadDatas starts it only when it is not busy.
    ''' </summary>
    Private WithEvents BGW As New BackgroundWorker() With {.WorkerSupportsCancellation = True}
    ''' <summary>
    ''' Vertical scrollbar placed on the parent beside the grid; its Value is the offset of the
    ''' first visible data row.
    ''' </summary>
    Private WithEvents VScroll As New VScrollBar
    Private WithEvents TopButton As New Button With {.Height = 17, .Text = "", .FlatStyle = FlatStyle.Flat, .BackColor = SystemColors.Control}
    Private WithEvents DownButton As New Button With {.Height = 17, .Text = "", .FlatStyle = FlatStyle.Flat}
    ''' <summary>
    ''' Started in LoadDatas and stopped when the worker completes, to report LoadingTime.
    ''' </summary>
    Private PerfTimer As New Stopwatch

    ''' <summary>
    ''' Unfiltered temp tables: table name mapped to its load state or -2, plus the FULLOADED count.
    ''' </summary>
    Private TempTables As New SortedList
    ''' <summary>
    ''' The same bookkeeping for temp tables built under a filter.
    ''' </summary>
    Private TempWhereTables As New SortedList
    ''' <summary>
    ''' Keys of fields whose FetchContent flag is set; rebuilt together with the columns.
    ''' </summary>
    Private FetchedFields As SortedList

    ''' <summary>
    ''' Anchor of a Shift range, as a display position; -1 while no range is active.
    ''' </summary>
    Private FirstShiftDataRow As Integer = -1
    ''' <summary>
    ''' Display position of the last row handled by SelectGridRow; -1 after ClearSelection.
    ''' </summary>
    Private LastSelectedRow As Integer = -1

    Public Sub New()
        AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.None
        AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.None
        BackgroundColor = Color.White
        CellBorderStyle = DataGridViewCellBorderStyle.None
        ColumnHeadersHeight = 18
        ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Dim tHeaderStyle As New DataGridViewCellStyle
        tHeaderStyle.BackColor = SystemColors.Control
        tHeaderStyle.Font = New Font("Microsoft Sans Serif", 8.0F)
        ColumnHeadersDefaultCellStyle = tHeaderStyle
        RowTemplate.Height = 17
        Dim tCellStyle As New DataGridViewCellStyle
        tCellStyle.Font = New Font("Microsoft Sans Serif", 8.0F)
        tCellStyle.ForeColor = ForeColor
        ' Selection colors equal the normal ones, so the base grid's own highlight never shows;
        ' RowPrePaint draws the highlight from SelectedRows instead.
        tCellStyle.SelectionBackColor = BackgroundColor
        tCellStyle.SelectionForeColor = ForeColor
        DefaultCellStyle = tCellStyle
        AllowUserToAddRows = False
        AllowUserToDeleteRows = False
        AllowUserToOrderColumns = True
        AllowUserToResizeRows = False
        EditMode = DataGridViewEditMode.EditOnEnter
        MyBase.MultiSelect = False
        RowHeadersVisible = False
        ' Only the horizontal bar is built in; vertical scrolling goes through the external
        ' VScroll.
        ScrollBars = ScrollBars.Horizontal
        SelectionMode = DataGridViewSelectionMode.FullRowSelect
        ' Cell values come from CellValueNeeded rather than from stored rows.
        VirtualMode = True
        modMain.MakeDoubleBuffer(VScroll)
        ' Takes the width of the base grid's child control at index 1.
        VScroll.Width = Me.Controls(1).Width
        TopButton.FlatAppearance.BorderSize = 0
        TopButton.Image = My.Resources.top16
        DownButton.FlatAppearance.BorderSize = 0
        DownButton.Image = My.Resources.navigate_down_icon16
    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    ''' <summary>
    ''' Two-page row cache; each page holds ROWSCACHECOUNT consecutive data rows, and a miss loads
    ''' the page holding that row into the slot chosen by GetIndexToUnusedPage.
    ''' </summary>
    Public Class Cache
        ''' <summary>
        ''' Shared so DataPage's shared boundary functions can read it; each new Cache writes it for
        ''' all instances.
        ''' </summary>
        Private Shared mRowsPerPage As Integer
        Private cachePages() As DataPage
        Private dataSupply As IDataPageRetriever

        Public Sub New(ByVal dataSupplier As IDataPageRetriever, ByVal rowsPerPage As Integer)
            ReDim cachePages(1)
            dataSupply = dataSupplier
            mRowsPerPage = rowsPerPage
            ' Only slot 0 is loaded here; slot 1 stays a default page until the first miss
            ' replaces it.
            LoadFirstTwoPages()
        End Sub

        ''' <summary>
        ''' Returns False and leaves element unchanged when neither page covers the row. The table
        ''' row is rowIndex Mod mRowsPerPage, so with 200 rows per page, row 437 is row 37 of the
        ''' page starting at 400.
        ''' </summary>
        Private Function IfPageCached_ThenSetElement(ByVal rowIndex As Integer, ByVal columnIndex As Integer, _
                                                     ByRef element As String) As Boolean
            If IsRowCachedInPage(0, rowIndex) Then
                element = cachePages(0).table.Rows(rowIndex Mod mRowsPerPage).Item(columnIndex).ToString()
                Return True
            ElseIf IsRowCachedInPage(1, rowIndex) Then
                element = cachePages(1).table.Rows(rowIndex Mod mRowsPerPage).Item(columnIndex).ToString()
                Return True
            End If
        End Function

        ''' <summary>
        ''' Writes only into a cached page, never to the database; an uncached row is not written,
        ''' and the value is lost once its page is replaced or cleared.
        ''' </summary>
        Public Sub SetValueInCache(ByVal DataIndex As Integer, ByVal columnIndex As Integer, ByVal NewValue As String)
            Dim PageIndex As Integer = -1
            If IsRowCachedInPage(0, DataIndex) Then
                PageIndex = 0
            ElseIf IsRowCachedInPage(1, DataIndex) Then
                PageIndex = 1
            End If
            If PageIndex <> -1 Then
                cachePages(PageIndex).table.Rows(DataIndex Mod mRowsPerPage).Item(columnIndex) = NewValue
            End If
        End Sub

        ''' <summary>
        ''' A HighestIndex of -1 makes IsRowCachedInPage fail for every non-negative row, so the
        ''' next reads refetch both pages.
        ''' </summary>
        Public Sub ClearCache()
            cachePages(0).HighestIndex = -1
            If cachePages.Length = 2 Then cachePages(1).HighestIndex = -1
        End Sub

        ''' <summary>
        ''' Page ranges follow page boundaries even when the last page holds fewer rows, so a row at
        ''' or past the row count would index beyond the page's table; callers check against
        ''' DataCount.
        ''' </summary>
        Friend Function RetrieveElement(ByVal DataIndex As Integer, ByVal columnIndex As Integer) As String
            Dim element As String = Nothing
            If IfPageCached_ThenSetElement(DataIndex, columnIndex, element) Then
                Return element
            End If

            Return RetrieveData_CacheIt_ThenReturnElement(DataIndex, columnIndex)
        End Function

        Private Sub LoadFirstTwoPages()
            cachePages(0) = New DataPage(dataSupply.SupplyPageOfData(DataPage.MapToLowerBoundary(0), mRowsPerPage), 0)
        End Sub

        Private Function RetrieveData_CacheIt_ThenReturnElement(ByVal rowIndex As Integer, _
                                                                ByVal columnIndex As Integer) As String
            ' Fetches the page holding the row, stores it, then calls RetrieveElement again, which
            ' now finds it cached.
            Dim data As DataTable = dataSupply.SupplyPageOfData(DataPage.MapToLowerBoundary(rowIndex), mRowsPerPage)
            cachePages(GetIndexToUnusedPage(rowIndex)) = New DataPage(data, rowIndex)
            Return RetrieveElement(rowIndex, columnIndex)
        End Function

        ''' <summary>
        ''' Picks the slot to overwrite. With 200-row pages, slot 0 at 0-199, slot 1 still the
        ''' default page (0-0), and row 250 wanted: offset0 = 51 and offset1 = 250, so slot 1 is
        ''' replaced and 0-199 stays.
        ''' </summary>
        Private Function GetIndexToUnusedPage(ByVal rowIndex As Integer) As Integer
            If rowIndex > cachePages(0).HighestIndex AndAlso rowIndex > cachePages(1).HighestIndex Then
                Dim offset0 As Integer = rowIndex - cachePages(0).HighestIndex
                Dim offset1 As Integer = rowIndex - cachePages(1).HighestIndex
                If offset0 < offset1 Then Return 1
                Return 0
            Else
                Dim offset0 As Integer = cachePages(0).LowestIndex - rowIndex
                Dim offset1 As Integer = cachePages(1).LowestIndex - rowIndex
                If offset0 < offset1 Then Return 1
                Return 0
            End If
        End Function

        Private Function IsRowCachedInPage(ByVal pageNumber As Integer, ByVal rowIndex As Integer) As Boolean
            Return rowIndex <= cachePages(pageNumber).HighestIndex AndAlso _
            rowIndex >= cachePages(pageNumber).LowestIndex
        End Function

        ''' <summary>
        ''' A page's table together with the row range it covers, derived from page boundaries
        ''' rather than from the table's actual length.
        ''' </summary>
        Public Structure DataPage
            Public table As DataTable
            Private lowestIndexValue As Integer
            Private highestIndexValue As Integer

            Public Sub New(ByVal table As DataTable, ByVal rowIndex As Integer)
                Me.table = table
                lowestIndexValue = MapToLowerBoundary(rowIndex)
                highestIndexValue = MapToUpperBoundary(rowIndex)
            End Sub

            Public ReadOnly Property LowestIndex() As Integer
                Get
                    Return lowestIndexValue
                End Get
            End Property

            ''' <summary>
            ''' Writable so ClearCache can invalidate the page.
            ''' </summary>
            Public Property HighestIndex() As Integer
                Set(ByVal value As Integer)
                    highestIndexValue = value
                End Set
                Get
                    Return highestIndexValue
                End Get
            End Property

            ''' <summary>
            ''' Start of the page holding rowIndex; with 200 rows per page, 437 gives (437 \ 200) *
            ''' 200 = 400.
            ''' </summary>
            Public Shared Function MapToLowerBoundary(ByVal rowIndex As Integer) As Integer
                Return (rowIndex \ mRowsPerPage) * mRowsPerPage
            End Function

            ''' <summary>
            ''' Last index of that page; with 200 rows per page, 437 gives 599.
            ''' </summary>
            Private Shared Function MapToUpperBoundary(ByVal rowIndex As Integer) As Integer
                Return MapToLowerBoundary(rowIndex) + mRowsPerPage - 1
            End Function
        End Structure
    End Class

    ''' <summary>
    ''' Supplies the rows of one page, given the page's first row index.
    ''' </summary>
    Public Interface IDataPageRetriever
        Function SupplyPageOfData(ByVal lowerPageBoundary As Integer, ByVal rowsPerPage As Integer) As DataTable
    End Interface

    ''' <summary>
    ''' Fetches pages of the current query, either by LIMIT paging or by rowid ranges of a temp
    ''' table.
    ''' </summary>
    Public Class DataRetriever : Implements IDataPageRetriever, IDisposable
        Private clsCommand As SQLiteCommand
        Private DBadapter As New SQLiteDataAdapter
        Private disposedValue As Boolean = False
        Private TempTable As String

        ''' <summary>
        ''' Creates a fresh command on the connection and hands it back through mCacheCommand, so
        ''' the grid can dispose it before the next load.
        ''' </summary>
        Public Sub New(ByVal ActConnection As SQLiteConnection, ByRef mCacheCommand As SQLiteCommand, ByVal tSql As String, ByVal tSortCol As String, ByVal tTempTable As String)
            mCacheCommand = ActConnection.CreateCommand
            clsCommand = mCacheCommand
            tSortCol = IIf(tSortCol <> "", " order by " & tSortCol, "")
            Dim tLimit As String
            ' Without a temp table, the query is sorted here and paged with SQLite's LIMIT
            ' offset,count.
            If tTempTable = "" Then
                tLimit = tSortCol & " LIMIT @1,@2"
            Else
                ' With a temp table, rowids follow the insertion order of the sorted CREATE ... AS
                ' SELECT. A rowid range is therefore a range of sort positions and needs no ORDER
                ' BY.
                tLimit = " where " & tTempTable & ".Rowid Between @1 And @2"
            End If
            clsCommand.CommandText = tSql & tLimit
            TempTable = tTempTable
        End Sub

        ''' <summary>
        ''' Parameters are rebuilt on each call, and the adapter fills a new table every time.
        ''' </summary>
        Public Function SupplyPageOfData(ByVal lowerPageBoundary As Integer, ByVal rowsPerPage As Integer) As System.Data.DataTable Implements IDataPageRetriever.SupplyPageOfData
            With clsCommand.Parameters
                .Clear()
                If TempTable = "" Then
                    .AddWithValue("@1", lowerPageBoundary)
                    .AddWithValue("@2", rowsPerPage)
                Else
                    ' Rowids start at 1, so a page starting at 200 with 200 rows reads rowids 201
                    ' to 400, whereas LIMIT offsets start at 0.
                    .AddWithValue("@1", CStr(lowerPageBoundary + 1))
                    .AddWithValue("@2", CStr(lowerPageBoundary + rowsPerPage))
                End If
            End With
            DBadapter.SelectCommand = clsCommand
            Dim data As New DataTable
            data.Locale = System.Globalization.CultureInfo.InvariantCulture
            DBadapter.Fill(data)

            Return data
        End Function

        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            If Not disposedValue Then
                If Not IsNothing(DBadapter) Then DBadapter.Dispose()
            End If
            disposedValue = True
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub
    End Class

    ''' <summary>
    ''' Display settings for one select-list field, created by ExtractFieldsFromSQL and completed by
    ''' the FetchFieldsProperties handler.
    ''' </summary>
    Public Class SqlField
        Public Align As DataGridViewContentAlignment = DataGridViewContentAlignment.MiddleLeft
        Public Caption As String = Nothing
        Public ColumnTyp As ColumnTypes = ColumnTypes.Normal
        Public FetchContent As Boolean = False
        Public DefaultFont As Font = Nothing
        Public Key As String
        Public Table As String
        Public MinWidth As Integer = 50
        Public MaxWidth As Integer = 3000

        Private m_Width As Integer
        Private m_Hidden As HiddenMode
        Private m_ImageField As String
        Private m_Order As Integer = -1
        Private m_OrgPos As Integer

        Public Sub New()
        End Sub

        ''' <summary>
        ''' Chains to the three-argument constructor, then sets the caption.
        ''' </summary>
        Public Sub New(ByVal Key As String, ByVal Width As Integer, ByVal Hidden As HiddenMode, ByVal Caption As String)
            Me.new(Key, Width, Hidden)
            Me.Caption = Caption
        End Sub

        ''' <summary>
        ''' Width is stored as given here, without the MinWidth/MaxWidth clamping of the Width
        ''' property.
        ''' </summary>
        Public Sub New(ByVal Key As String, ByVal Width As Integer, ByVal Hidden As HiddenMode)
            Me.Key = Key
            m_Width = Width
            m_Hidden = Hidden
        End Sub

        ''' <summary>
        ''' The setter clamps to MinWidth..MaxWidth; with the defaults, 20 becomes 50 and 5000
        ''' becomes 3000.
        ''' </summary>
        Public Property Width() As Integer
            Set(ByVal value As Integer)
                value = Math.Max(MinWidth, value)
                value = Math.Min(MaxWidth, value)
                If Not m_Width = value Then
                    Dim tDiff As Integer = value - m_Width
                    m_Width = value
                End If
            End Set
            Get
                Return m_Width
            End Get
        End Property

        Public Property Hidden() As HiddenMode
            Set(ByVal value As HiddenMode)
                If m_Hidden <> value Then
                    m_Hidden = value
                End If
            End Set
            Get
                Return m_Hidden
            End Get
        End Property

        Public Property ImageField() As String
            Set(ByVal value As String)
                m_ImageField = value
            End Set
            Get
                Return m_ImageField
            End Get
        End Property

        ''' <summary>
        ''' Display position; InitDataGrid applies it as DisplayIndex only when it lies from 0 to
        ''' the field count minus one.
        ''' </summary>
        Public Property Order() As Integer
            Get
                Return m_Order
            End Get
            Set(ByVal value As Integer)
                If m_Order <> value Then
                    m_Order = value
                End If
            End Set
        End Property

        ''' <summary>
        ''' Position in the parsed select list; only code in this assembly can set it.
        ''' </summary>
        Public Property OrgPos() As Integer
            Get
                Return m_OrgPos
            End Get
            Friend Set(ByVal value As Integer)
                m_OrgPos = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Set of selected display positions held in a SortedList, so keys come out in ascending order;
    ''' the values are unused.
    ''' </summary>
    Public Class SelectedRowClass
        Private m_DGV As SQLDataGrid
        Public m_SortedList As New SortedList
        Private m_Cell As SelectedCellClass

        Public Sub New(ByVal DGV As SQLDataGrid)
            m_DGV = DGV
            m_Cell = New SelectedCellClass(DGV)
        End Sub

        Public Sub Add(ByVal key As Integer)
            ' SortedList.Add throws ArgumentException when the key is already present.
            m_SortedList.Add(key, 0)
        End Sub

        Public Function ContainsKey(ByVal key As Integer) As Boolean
            Return m_SortedList.Contains(key)
        End Function

        Public Sub Clear()
            m_SortedList.Clear()
        End Sub

        Public ReadOnly Property Count() As Integer
            Get
                Return m_SortedList.Count
            End Get
        End Property

        ''' <summary>
        ''' Returns the one shared SelectedCellClass, re-pointed at the iIndex-th selected row on
        ''' each call, so a caller must read it before the next Item call. CheckSortIndex turns the
        ''' display position into a data index.
        ''' </summary>
        Default Public ReadOnly Property Item(ByVal iIndex As Integer) As SelectedCellClass
            Get
                m_Cell.DataRow = m_DGV.CheckSortIndex(CInt(m_SortedList.GetKey(iIndex)))
                Return m_Cell
            End Get
        End Property

        Public Function Remove(ByVal key As Integer) As Boolean
            m_SortedList.Remove(key)
        End Function
    End Class

    ''' <summary>
    ''' Reads values of one data row through the grid's cache, by column name.
    ''' </summary>
    Public Class SelectedCellClass
        Private m_DGV As SQLDataGrid
        Public DataRow As Integer

        Public Sub New(ByVal DGV As SQLDataGrid)
            m_DGV = DGV
        End Sub

        Default Public ReadOnly Property Item(ByVal DataColumn As String) As String
            Get
                ' DataRow is a data index rather than a grid row, so no scroll offset is added
                ' here.
                Return m_DGV.ListCache.RetrieveElement(DataRow, m_DGV.ColumnIndex(DataColumn))
            End Get
        End Property
    End Class

    Public Enum ColumnTypes
        CheckBox
        Normal
        Link
        Image
        ImageAndText
    End Enum

    Public ReadOnly Property ActTableState() As TableStates
        Get
            Return mActLoadState
        End Get
    End Property

    ''' <summary>
    ''' Raising an existing limit, or setting 0, invalidates temp tables and reloads a view that is
    ''' not fully loaded. Lowering the limit, or setting it from 0, is only stored for the next
    ''' load: 500 to 1000 reloads, 1000 to 500 does not.
    ''' </summary>
    Public Property CacheLimit() As Integer
        Get
            Return mCacheLimit
        End Get
        Set(ByVal value As Integer)
            If value <> mCacheLimit Then
                If value = 0 OrElse mCacheLimit > 0 AndAlso value > mCacheLimit Then
                    mCacheLimit = value
                    ' Fully loaded tables hold every row whatever the limit, so only the other
                    ' entries are marked -2.
                    ChangeTempTables(TempTables, "", TableStates.FULLLOADED)
                    ChangeTempTables(TempWhereTables, "", TableStates.FULLLOADED)
                    If mActLoadState <> TableStates.FULLLOADED Then
                        mActLoadState = TableStates.START
                        LoadDatas(False)
                    End If
                Else
                    mCacheLimit = value
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Returns the full row count as text only when a full load with at least the configured
    ''' CacheLimit rows is recorded, unfiltered first, then filtered; otherwise it returns a quoted,
    ''' translated hint.
    ''' </summary>
    Public ReadOnly Property CacheLimitMaxCount() As String
        Get
            Dim tResult As String
            If mActWhere.Length = 0 AndAlso TempTables.Contains(FULLOADED) AndAlso CInt(TempTables(FULLOADED)) >= modMain.GetIntConfig("CacheLimit") Then
                tResult = TempTables(FULLOADED).ToString
            ElseIf TempWhereTables.Contains(FULLOADED) AndAlso CInt(TempWhereTables(FULLOADED)) >= modMain.GetIntConfig("CacheLimit") Then
                tResult = TempWhereTables(FULLOADED).ToString
            Else
                tResult = """" & modLanguage.TranslateText("Nach unten scrollen für Gesamtanzahl") & """"
            End If
            Return tResult
        End Get
    End Property

    ''' <summary>
    ''' Shadows the base method so SelectedRows and the Shift anchors are cleared as well;
    ''' mfInClearSelection stops the SelectionChanged handler from reselecting meanwhile.
    ''' </summary>
    Public Shadows Sub ClearSelection()
        mfInClearSelection = True
        If SelectedRows.Count > 0 Then
            MyBase.ClearSelection()
        End If
        SelectedRows.Clear()
        LastSelectedRow = -1
        FirstShiftDataRow = -1
        mfInClearSelection = False
    End Sub

    ''' <summary>
    ''' Setting a path closes the old connection and forgets all temp tables, which SQLite drops
    ''' along with the connection that created them.
    ''' </summary>
    Public Property ConnectionPath() As String
        Get
            Return mConnectionPath
        End Get
        Set(ByVal value As String)
            If Not IsNothing(mConnection) Then
                If Not IsNothing(mCacheCommand) Then
                    mCacheCommand.Dispose()
                    mCacheCommand = Nothing
                End If
                If Not IsNothing(ListCache) Then
                    ListCache = Nothing
                End If
                mConnection.Close()
                mConnection.Dispose()
            End If
            ' Reset because the threshold belongs to the previous database.
            StartNewFileID = -1
            TempTables.Clear()
            TempWhereTables.Clear()
            mTempTable = ""
            mConnectionPath = value
            mConnection = New SQLiteConnection(value)
            mConnection.Open()
            ' temp_store=2 keeps temp tables in memory; a negative cache_size is counted in KiB,
            ' here about 8000 KiB.
            Using tCommand As New SQLiteCommand("PRAGMA temp_store=2", mConnection)
                tCommand.ExecuteNonQuery()
                tCommand.CommandText = "PRAGMA cache_size=-8000"
                tCommand.ExecuteNonQuery()
            End Using
            ' Forces a fresh count on the next load.
            mfQueryCounted = False
        End Set
    End Property

    Public Property DataCount() As Integer
        Get
            Return mDataCount
        End Get
        Set(ByVal value As Integer)
            ' The selection survives a count change only while the view is limited-loaded; any
            ' other state clears it.
            If ActTableState <> TableStates.LIMITEDLOADED Then
                ClearSelection()
            End If
            If value = 0 Then
                mDataCount = value
            Else
                mDataCount = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Copies each image into a Bitmap; CellPainting draws entry k-1 for a stored icon index k.
    ''' </summary>
    Public WriteOnly Property ImageContainer() As ImageList
        Set(ByVal value As ImageList)
            ReDim mImageList(value.Images.Count - 1)
            For i As Integer = 0 To value.Images.Count - 1
                mImageList(i) = New Bitmap(value.Images(i))
            Next
        End Set
    End Property

    ''' <summary>
    ''' Shadows the base property, which stays False; this flag only enables Ctrl and Shift handling
    ''' in SelectGridRow.
    ''' </summary>
    Public Shadows Property Multiselect() As Boolean
        Get
            Return mfMultiSelect
        End Get
        Set(ByVal value As Boolean)
            mfMultiSelect = value
        End Set
    End Property

    Public Property UseTempTable() As Boolean
        Get
            Return mUseTempTable
        End Get
        Set(ByVal value As Boolean)
            ' Clearing the name makes the next LoadDatas derive it again.
            mUseTempTable = value
            mTempTable = ""
        End Set
    End Property

    ''' <summary>
    ''' LoadDatas does nothing while hidden but still sets mfQueryCounted to its argument. An
    ''' InitDataGrid run while hidden therefore leaves it False, and the first showing loads the
    ''' data.
    ''' </summary>
    Protected Overrides Sub OnVisibleChanged(ByVal e As System.EventArgs)
        MyBase.OnVisibleChanged(e)
        If Visible AndAlso mfColumnsInitialized AndAlso Not mfQueryCounted Then
            LoadDatas(mfQueryCounted)
        ElseIf Visible Then
            AdjustScrollbar()
        Else
            ' The scroll controls sit on the parent, so they are hidden separately from the grid.
            TopButton.Visible = False
            DownButton.Visible = False
            VScroll.Visible = False
        End If
    End Sub

    Public Shadows Property SortOrder() As SortOrder
        Get
            Return mSortOrder
        End Get
        Set(ByVal value As SortOrder)
            mSortOrder = value
        End Set
    End Property

    ''' <summary>
    ''' Setting the current column again toggles the order; another column starts ascending.
    ''' </summary>
    Public Property SortColumn() As String
        Get
            Return mSortColumn
        End Get
        Set(ByVal value As String)
            Dim fOnlyRefresh As Boolean = False
            If mSortColumn = value Then
                If mSortOrder = SortOrder.Ascending Then
                    mSortOrder = SortOrder.Descending
                Else
                    mSortOrder = SortOrder.Ascending
                End If
                Dim fChanged As Boolean
                ' A -2 value under a key starting with the column's temp table name means that
                ' table was marked stale.
                Dim tKey As String = MakeColKey(SortColumn, False)
                If mActWhere = "" Then
                    fChanged = SearchKeyValueInTable(TempTables, tKey) = -2
                Else
                    fChanged = SearchKeyValueInTable(TempWhereTables, tKey) = -2
                End If
                ' A fully loaded view holds every row, and GetDataRowIndex reverses indexes for
                ' descending order, so toggling only needs a repaint. A limited view holds only
                ' the leading rows of one order and must reload.
                If mActLoadState = TableStates.FULLLOADED AndAlso Not fChanged Then
                    fOnlyRefresh = True
                ElseIf mCacheLimit > 0 AndAlso mActLoadState = TableStates.LIMITEDLOADED OrElse fChanged Then
                    mActLoadState = TableStates.START
                End If
            Else
                ' Clears the old header glyph; before columns exist there is nothing to clear.
                If mSortColumn <> "" AndAlso mfColumnsInitialized Then
                    Columns(mSortColumn).HeaderCell.SortGlyphDirection = SortOrder.None
                End If
                mSortColumn = value
                mSortOrder = SortOrder.Ascending
                If mCacheLimit > 0 Then
                    mActLoadState = TableStates.START
                End If
            End If
            If mfColumnsInitialized Then
                Columns(mSortColumn).HeaderCell.SortGlyphDirection = mSortOrder
                ' IsLoading keeps scrolling to the top and clearing the selection from triggering
                ' selection handling.
                If fOnlyRefresh Then
                    IsLoading = True
                    SetScrollBarValue(0)
                    ClearSelection()
                    IsLoading = False
                    Refresh()
                Else
                    ' A fully loaded view reuses its stored count.
                    LoadDatas(mActLoadState = TableStates.FULLLOADED)
                End If
            End If
        End Set
    End Property

    Public ReadOnly Property QueryInitialized() As Boolean
        Get
            Return mfQueryCounted
        End Get
    End Property

    ''' <summary>
    ''' Rebuilds columns only on the first call or when the parsed field keys differ from FieldsCol;
    ''' otherwise only the query and filter change before data reloads.
    ''' </summary>
    Public Sub InitDataGrid(ByVal tSQL As String, ByVal tWhere As String, ByVal iUnvisibleCols As Integer)
        Dim iCol As Integer
        Dim iImgCol As Integer
        Dim fDifferentFields As Boolean = False
        Dim tFields As Dictionary(Of String, SqlField) = Nothing
        ' mNewRecordSource is Nothing before the first call, so the comparison is skipped then.
        If Not IsNothing(mNewRecordSource) AndAlso Not IsNothing(FieldsCol) Then
            ExtractFieldsFromSQL(tFields, tSQL & tWhere)
            If tFields.Count = FieldsCol.Count Then
                For Each tField As KeyValuePair(Of String, SqlField) In FieldsCol
                    If Not tFields.ContainsKey(tField.Value.Key) Then
                        fDifferentFields = True
                        Exit For
                    End If
                Next
            Else
                fDifferentFields = True
            End If
        End If
        mOrgRecordSource = tSQL & tWhere
        mNewRecordSource = mOrgRecordSource
        ' An empty filter leaves mLastWhere unchanged, so returning to the same filter after an
        ' unfiltered view keeps its tables.
        If tWhere <> "" AndAlso tWhere <> mLastWhere Then
            mLastWhere = tWhere
            ChangeTempTables(TempWhereTables, "")
        End If
        mActWhere = tWhere

        ' Each new query starts a fresh load cycle, which is limited first when a cache limit
        ' applies.
        mActLoadState = TableStates.START

        If Not mfColumnsInitialized OrElse fDifferentFields Then
            mfColumnsInitialized = False
            mSelectStatement = tSQL

            Columns.Clear()
            If fDifferentFields Then
                FieldsCol = tFields
            Else
                ExtractFieldsFromSQL(FieldsCol, mOrgRecordSource)
            End If
            ' The handler sees the parsed fields before any column exists, so its settings are
            ' used below.
            RaiseEvent FetchFieldsProperties(FieldsCol)
            FetchedFields = New SortedList
            For Each tField As KeyValuePair(Of String, SqlField) In FieldsCol
                If tField.Value.FetchContent Then FetchedFields.Add(tField.Value.Key, "")
            Next
            ' Columns are added in dictionary order, so a column's index follows its select-list
            ' position.
            For Each tField As KeyValuePair(Of String, SqlField) In FieldsCol
                Select Case tField.Value.ColumnTyp
                    Case ColumnTypes.CheckBox
                        iImgCol = Columns.Add(New DataGridViewCheckBoxColumn())
                    Case ColumnTypes.Normal
                        iImgCol = Columns.Add(New DataGridViewTextBoxColumn())
                    Case ColumnTypes.Link
                        Dim tLink As New DataGridViewLinkColumn
                        iImgCol = Columns.Add(tLink)
                        tLink.Text = tField.Value.Caption
                        tLink.TrackVisitedState = False
                        tLink.DefaultCellStyle.SelectionForeColor = Color.White
                    Case ColumnTypes.ImageAndText
                        iImgCol = Columns.Add(New DataGridViewTextBoxColumn())
                        With Columns(iImgCol)
                            .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
                            ' The left padding leaves room for the icon that CellPainting draws 4
                            ' pixels from the left edge.
                            .DefaultCellStyle.Padding = New Padding(24, 0, 0, 0)
                        End With
                End Select
                With Columns(iImgCol)
                    If tField.Value.ColumnTyp <> ColumnTypes.CheckBox Then .ReadOnly = True
                    .DefaultCellStyle.Alignment = tField.Value.Align
                    If Not IsNothing(tField.Value.DefaultFont) Then .DefaultCellStyle.Font = tField.Value.DefaultFont
                    ' Strips one outer bracket pair, so "[Top]" becomes "Top".
                    If tField.Value.Caption.StartsWith("[") Then tField.Value.Caption = tField.Value.Caption.Substring(1, tField.Value.Caption.Length - 2)
                    .HeaderText = tField.Value.Caption
                    .Name = tField.Value.Key
                    .MinimumWidth = tField.Value.MinWidth
                    .SortMode = DataGridViewColumnSortMode.Programmatic
                    ' iImgCol is the column index, so the first iUnvisibleCols select-list fields
                    ' are hidden in every mode.
                    If iImgCol < iUnvisibleCols Then tField.Value.Hidden = HiddenMode.Allways
                    .Visible = tField.Value.Hidden = HiddenMode.None
                    ' A width below the minimum (0 for a column without saved settings) gets the
                    ' minimum.
                    .Width = Math.Max(tField.Value.Width, .MinimumWidth)
                End With

            Next
            For Each tField As KeyValuePair(Of String, SqlField) In FieldsCol
                If tField.Value.Order >= 0 AndAlso tField.Value.Order < FieldsCol.Count Then
                    Columns(tField.Value.Key).DisplayIndex = tField.Value.Order
                End If
            Next
            ' The column with the highest DisplayIndex, visible or not, fills the remaining width.
            If FillLastColumn Then
                Dim iLast As Integer
                For iCol = 0 To Columns.Count - 1
                    If Columns(iCol).DisplayIndex > Columns(iLast).DisplayIndex Then
                        iLast = iCol
                    End If
                Next
                Columns(iLast).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
            End If
            ' Defaults to the first column that is not forced hidden; mfColumnsInitialized is
            ' still False, so this setter does not load.
            If SortColumn = "" Then
                SortColumn = Columns(iUnvisibleCols).Name
            Else
                Columns(mSortColumn).HeaderCell.SortGlyphDirection = mSortOrder
            End If
            mfColumnsInitialized = True
        End If
        LoadDatas(False)

    End Sub

    ''' <summary>
    ''' Decides the next load state, builds or reuses the temp table for the sort column and counts
    ''' rows unless the count is known. It then starts the worker that builds the cache, sizes the
    ''' scrollbar and records the new state. Nothing runs while hidden, before columns exist or
    ''' while the worker is busy.
    ''' </summary>
    Private Sub LoadDatas(ByVal SkipQueryCount As Boolean)
        mfQueryCounted = SkipQueryCount
        Dim tCount As Integer
        Dim tNewState As TableStates
        Dim tCommand As SQLiteCommand = Nothing
        ' mfQueryCounted has already been set above, even when this block is skipped.
        If Visible AndAlso mfColumnsInitialized AndAlso Not BGW.IsBusy Then
            tCount = DataCount
            tNewState = TableStates.START
            Cursor = Cursors.WaitCursor
            IsLoading = True
            ' Dropped so that CellValueNeeded, which checks for Nothing, reads nothing from the
            ' old query until the worker sets a new cache.
            If ListCache IsNot Nothing Then
                ListCache = Nothing
            End If
            SetControls(False)
            PerfTimer.Reset()
            PerfTimer.Start()
            CachLoad = True
            ' Without a limit or temp tables, every load is a full load; otherwise START leads to
            ' a limited load and LIMITEDLOADED to a full one. From FULLLOADED with a limit,
            ' tNewState stays START and mLimitSql keeps its last value.
            If mCacheLimit = 0 OrElse Not mUseTempTable Then
                tNewState = TableStates.FULLLOADED
                mLimitSql = ""
            ElseIf mActLoadState = TableStates.START Then
                tNewState = TableStates.LIMITEDLOADED
                mLimitSql = " Limit " & mCacheLimit.ToString
                mfQueryCounted = False
            ElseIf mActLoadState = TableStates.LIMITEDLOADED Then
                tNewState = TableStates.FULLLOADED
                mLimitSql = ""
                mfQueryCounted = False
            End If
            Dim tCountSql As String
            Dim tTables As SortedList
            Dim fWhere As Boolean = mActWhere <> ""
            If fWhere Then
                tTables = TempWhereTables
            Else
                tTables = TempTables
            End If
            Try
                If mUseTempTable Then
                    Dim tOrder As String = "asc"
                    ' The name depends on sort column and filter; "F.Name" with a filter gives
                    ' "tmpF_NameWhere".
                    mTempTable = MakeColKey(SortColumn, False)
                    If mCacheLimit > 0 Then
                        ' A fully loaded table in ascending order serves both directions, so it is
                        ' reused without a suffix. Otherwise "asc" or "desc" is appended, since a
                        ' limited table holds only the leading rows of one direction.
                        If tTables.ContainsKey(mTempTable) AndAlso CheckState(CInt(tTables(mTempTable)), TableStates.FULLLOADED) Then
                            tNewState = TableStates.FULLLOADED
                            mLimitSql = ""
                        Else
                            If mSortOrder = SortOrder.Descending Then tOrder = "desc"
                            mTempTable &= tOrder
                        End If
                    End If
                    If tTables.ContainsKey(mTempTable) Then
                        ' A table is dropped for rebuilding when its stored state is CHANGED, or
                        ' when it holds only limited rows and a full load is wanted.
                        If CheckState(CInt(tTables(mTempTable)), TableStates.CHANGED) OrElse CheckState(CInt(tTables(mTempTable)), TableStates.LIMITEDLOADED) AndAlso tNewState = TableStates.FULLLOADED Then
                            tCommand = New SQLiteCommand("Drop Table " & mTempTable, mConnection)
                            tCommand.ExecuteNonQuery()
                            tCommand.Dispose()
                            tTables.Remove(mTempTable)
                        End If
                    End If
                    ' Widening a limited view to a full load targets the suffix-free table name,
                    ' in ascending order.
                    If mCacheLimit > 0 AndAlso mActLoadState = TableStates.LIMITEDLOADED Then
                        mTempTable = mTempTable.Substring(0, mTempTable.Length - tOrder.Length)
                        tOrder = "asc"
                        If tTables.ContainsKey(mTempTable) AndAlso CheckState(CInt(tTables(mTempTable)), TableStates.CHANGED) Then
                            tCommand = New SQLiteCommand("Drop Table " & mTempTable, mConnection)
                            tCommand.ExecuteNonQuery()
                            tCommand.Dispose()
                            tTables.Remove(mTempTable)
                        End If
                    End If
                    ' Builds the temp table as one column holding the first table's primary key in
                    ' sort order, so rowids become sort positions.
                    If Not tTables.ContainsKey(mTempTable) Then
                        Dim iBaseTable As Integer = -1
                        Dim tSelect As String
                        Dim tSuffix As String = ""
                        Dim tCreate As String
                        Dim tArgs As New FetchTempTableArgs
                        tArgs.SortColumn = SortColumn
                        tArgs.FirstTableAlias = "t1"
                        Dim fReverse As Boolean
                        RaiseEvent FetchSQLTempTable(Me, tArgs)
                        If tArgs.UseDistinct Then
                            tSelect = "Select Distinct "
                        Else
                            tSelect = "Select "
                        End If
                        tSelect = tSelect & tArgs.FirstTableAlias & "." & tArgs.FirstTablePrimaryKey & " as [" & tArgs.FirstTablePrimaryKeyAlias & "] From " & tArgs.FirstTable & " as " & tArgs.FirstTableAlias
                        If tArgs.SecondTable <> "" Then
                            tSelect = tSelect & "," & tArgs.SecondTable & " as t2 on " & tArgs.FirstTableAlias & "." & tArgs.FirstTableKeyToSecond & "=t2." & tArgs.SecondTableKeyToFirst
                        End If
                        ' A limited descending table is first built descending under a "1" suffix
                        ' and then copied in reverse, so its rowids run ascending like every other
                        ' table's.
                        fReverse = tOrder = "desc" AndAlso tNewState = TableStates.LIMITEDLOADED
                        If fReverse Then
                            tSuffix = "1"
                        End If
                        If fWhere Then
                            For i As Integer = 0 To tTables.Count - 1
                                ' With a filter, the first filtered table whose stored state is
                                ' FULLLOADED becomes the row source; the FULLOADED entry holds a
                                ' count, not a state. It is joined back to the first table by
                                ' primary key, and the WHERE is not applied again. A missing
                                ' FULLOADED entry reads as Nothing and converts to 0; a stored
                                ' count of 1000000 or more disables this path.
                                If tTables.GetKey(i).ToString <> FULLOADED AndAlso CInt(tTables(tTables.GetKey(i))) = TableStates.FULLLOADED Then
                                    If CInt(tTables(FULLOADED)) >= 1000000 Then
                                        Exit For
                                    End If
                                    iBaseTable = i
                                    Exit For
                                End If
                            Next
                        End If
                        ' Without a usable fully loaded filtered table, the filter text is
                        ' appended to the select and applied here.
                        If Not fWhere OrElse fWhere AndAlso iBaseTable = -1 Then
                            tCreate = "Create Temp Table " & mTempTable & tSuffix & " as " & tSelect & mActWhere
                        Else
                            tCreate = "Create Temp Table " & mTempTable & tSuffix & " as Select " & tArgs.FirstTablePrimaryKeyAlias & " From " & tTables.GetKey(iBaseTable).ToString & "," & tArgs.FirstTable & " as " & tArgs.FirstTableAlias
                            Dim tWhereSql As String = " where " & tArgs.FirstTablePrimaryKeyAlias & "=" & tArgs.FirstTableAlias & "." & tArgs.FirstTablePrimaryKey
                            If tArgs.SecondTable <> "" AndAlso tArgs.SortColumnTable <> "" Then
                                tCreate = tCreate & "," & tArgs.SecondTable & " as t2 "
                                tWhereSql = tWhereSql & " And " & tArgs.FirstTableAlias & "." & tArgs.FirstTableKeyToSecond & "=t2." & tArgs.SecondTableKeyToFirst
                            End If
                            tCreate &= tWhereSql
                        End If
                        ' With SortColumn Name, descending and limit 500, the statement ends
                        ' "order by Name desc Limit 500" and fills tmpNamedesc1.
                        tCommand = New SQLiteCommand(tCreate & " order by " & SortColumn & tArgs.SortColumnCase & " " & tOrder & mLimitSql, mConnection)
                        tCommand.ExecuteNonQuery()
                        If fReverse Then
                            tCommand.Dispose()
                            ' Rowid 1 of tmpNamedesc then holds the smallest of those 500 rows, so
                            ' GetDataRowIndex's reversal shows the largest first.
                            tCommand = New SQLiteCommand("Create Temp Table " & mTempTable & " as Select * from " & mTempTable & tSuffix & " order by rowid desc", mConnection)
                            tCommand.ExecuteNonQuery()
                            tCommand.Dispose()
                            tCommand = New SQLiteCommand("Drop Table " & mTempTable & tSuffix, mConnection)
                            tCommand.ExecuteNonQuery()
                        End If
                        ' Stored with the state this load aims for; a limited table that turns out
                        ' complete is upgraded below.
                        tTables.Add(mTempTable, tNewState)
                        ' Tells readers of CachLoad that this load built a new table.
                        CachLoad = False
                    End If
                    ' The full query text with the placeholder replaced, used for counting and,
                    ' without temp tables, for paging.
                    mNewRecordSource = mOrgRecordSource.Replace("@TempTable", mTempTable)
                End If
                ' The count does not depend on sort order, so a stored full count is reused for
                ' any column unless it is marked -2.
                If mUseTempTable AndAlso tNewState = TableStates.FULLLOADED AndAlso tTables.Contains(FULLOADED) AndAlso CInt(tTables(FULLOADED)) <> -2 Then
                    tCount = CInt(tTables(FULLOADED))
                    mfQueryCounted = True
                End If
                If Not mfQueryCounted Then
                    tCount = -1
                    ' FetchRowCount is raised only without a cache limit; with a filter, the grid
                    ' counts even when the handler answered.
                    If mCacheLimit = 0 Then
                        RaiseEvent FetchRowCount(Me, tCount)
                    End If
                    If tCount = -1 OrElse mActWhere <> "" Then
                        ' The count query reuses the FROM part. A query starting exactly with
                        ' "SELECT Distinct" counts distinct F.ID, and a temp table is counted
                        ' directly.
                        tCountSql = mNewRecordSource.Substring(mNewRecordSource.ToUpper.IndexOf("FROM "))
                        If mNewRecordSource.StartsWith("SELECT Distinct") Then
                            tCountSql = "SELECT COUNT(Distinct F.ID) " & tCountSql
                        ElseIf mTempTable = "" Then
                            tCountSql = "SELECT COUNT(*) " & tCountSql
                        Else
                            tCountSql = "SELECT COUNT(*) From " & mTempTable
                        End If
                        Using tCountCommand As New SQLiteCommand(tCountSql, mConnection)
                            tCount = CInt(tCountCommand.ExecuteScalar())
                        End Using
                    End If
                End If
                ' DoWork builds the DataRetriever and Cache; the completion handler restores
                ' cursor and controls.
                BGW.RunWorkerAsync()
            Catch ex As Exception
                ' On failure the count becomes 0 and the UI is released here, because the worker
                ' never started.
                MessageBox.Show("Error-LoadDatas: " & ex.Message, Name, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                tCount = 0
                Cursor = Cursors.Default
                SetControls(True)
                IsLoading = False
            End Try
            If Not IsNothing(tCommand) Then tCommand.Dispose()
            DataCount = tCount
            ' Maximum is the last data index, so Value ranges over first-row offsets.
            If DataCount = 0 Then
                VScroll.Maximum = 0
            Else
                VScroll.Maximum = DataCount - 1
                If mActLoadState = TableStates.START OrElse mActScrollValue <> 0 Then
                    ' Clamps the restored offset to the new count. With 960 rows, Maximum 959 and
                    ' RowCount 20, a saved 950 exceeds 939 and becomes 940.
                    If mActScrollValue <> 0 AndAlso mActScrollValue > VScroll.Maximum - RowCount Then
                        mActScrollValue = VScroll.Maximum - RowCount + 1
                        If mActScrollValue < 0 Then mActScrollValue = 0
                    End If
                    VScroll.Value = mActScrollValue
                End If
            End If
            mActScrollValue = 0
            AdjustScrollbar()
            ' A limited load that returned at least mCacheLimit rows stays limited. A limited
            ' query that returned fewer is complete, so its table entry becomes FULLLOADED: with
            ' limit 500, a 320-row result is marked full.
            If mCacheLimit = 0 OrElse Not UseTempTable Then
                mActLoadState = TableStates.FULLLOADED
            ElseIf mActLoadState = TableStates.START AndAlso DataCount >= mCacheLimit AndAlso tNewState <> TableStates.FULLLOADED Then
                mActLoadState = TableStates.LIMITEDLOADED
            Else
                If mActLoadState = TableStates.START AndAlso tTables.Contains(mTempTable) Then
                    tTables(mTempTable) = TableStates.FULLLOADED
                End If
                mActLoadState = TableStates.FULLLOADED
            End If
            ' The FULLOADED entry then holds the total row count, which later loads and
            ' CacheLimitMaxCount reuse.
            If mActLoadState = TableStates.FULLLOADED Then
                If tTables.Contains(FULLOADED) Then
                    tTables(FULLOADED) = DataCount
                Else
                    tTables.Add(FULLOADED, DataCount)
                End If
            End If
            mfQueryCounted = True
        End If
    End Sub

    ''' <summary>
    ''' Headers of always-hidden fields are left as they are.
    ''' </summary>
    Public Sub RefreshColumnCaptions()
        For Each tField As KeyValuePair(Of String, SqlField) In FieldsCol
            If tField.Value.Hidden <> HiddenMode.Allways Then
                Columns(tField.Value.Key).HeaderText = tField.Value.Caption
            End If
        Next
    End Sub

    ''' <summary>
    ''' Drops cached pages but keeps the count and temp tables, so the refresh re-reads the visible
    ''' rows from the same query.
    ''' </summary>
    Public Sub RequeryActView()
        If Not IsNothing(ListCache) Then
            ListCache.ClearCache()
            If Visible Then Refresh()
        End If
    End Sub

    ''' <summary>
    ''' Starts a fresh load cycle from the top and marks every temp table stale; with fReloadData
    ''' False, the tables are only marked.
    ''' </summary>
    Public Sub Requery(ByVal fReloadData As Boolean)
        mActLoadState = TableStates.START
        mActScrollValue = 0
        MakeRequery(fReloadData)
    End Sub

    ''' <summary>
    ''' Keeps the scroll position for LoadDatas to restore. With a limit, a limited view is reloaded
    ''' limited, and a full view is set to LIMITEDLOADED so that LoadDatas performs a full load
    ''' again.
    ''' </summary>
    Public Sub RequeryKeepListPos()
        mActScrollValue = VScroll.Value
        If mCacheLimit > 0 Then
            If mActLoadState = TableStates.LIMITEDLOADED Then
                mActLoadState = TableStates.START
            ElseIf mActLoadState = TableStates.FULLLOADED Then
                mActLoadState = TableStates.LIMITEDLOADED
                ClearSelection()
            End If
        End If
        MakeRequery(True)
    End Sub

    Private Sub MakeRequery(ByVal fReloadData As Boolean)
        Dim tCursor As Cursor = Cursor.Current
        Cursor.Current = Cursors.WaitCursor
        ' Every entry of both lists is marked -2, including the FULLOADED counts, so the rows are
        ' counted again.
        ChangeTempTables(TempTables, "")
        ChangeTempTables(TempWhereTables, "")
        If fReloadData Then LoadDatas(False)
        Cursor.Current = tCursor
    End Sub

    ''' <summary>
    ''' Builds "tmp" plus the column name with dots turned into underscores, plus "Where" when a
    ''' filter is active.
    ''' </summary>
    Private Function MakeColKey(ByVal ColumnName As String, ByVal KeyWithCacheLimit As Boolean) As String
        Dim tKey As String = "tmp" & CStr(IIf(ColumnName.Contains("."), ColumnName.Replace(".", "_"), ColumnName))
        If mActWhere <> "" Then
            tKey &= "Where"
        End If
        Return tKey
    End Function

    ''' <summary>
    ''' An empty key marks every table. Otherwise every name starting with that column's key is
    ''' marked, such as its asc and desc variants, and so is any other column whose name begins with
    ''' the same text.
    ''' </summary>
    Public Sub RequeryColumn(ByVal ColumnKey As String)
        Dim tKey As String
        If ColumnKey = "" Then
            tKey = ""
        Else
            tKey = MakeColKey(ColumnKey, False)
        End If
        ChangeTempTables(TempTables, tKey)
        ChangeTempTables(TempWhereTables, tKey)
    End Sub

    ''' <summary>
    ''' Returns the stored value of the first key, in sorted order, that starts with Key, or -1 when
    ''' none does.
    ''' </summary>
    Private Function SearchKeyValueInTable(ByVal tTables As SortedList, ByVal Key As String) As Integer
        Dim tResult As Integer = -1
        With tTables
            For i As Integer = 0 To .Count - 1
                If .GetKey(i).ToString.StartsWith(Key) Then
                    tResult = CInt(.Item(.GetKey(i)))
                    Exit For
                End If
            Next
        End With
        Return tResult
    End Function

    ''' <summary>
    ''' Opens the column selection dialog at the mouse position with this grid attached, then
    ''' repaints.
    ''' </summary>
    Public Sub ShowColumnDialog(ByVal x As Integer, ByVal y As Integer)
        Using tDialog As New frmSelectColumns
            tDialog.Location = New Point(MousePosition.X, MousePosition.Y)
            With tDialog
                .dgv = Me
                .ShowInTaskbar = False
                .ShowDialog()
            End With
        End Using
        Refresh()
        AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.None
    End Sub

    Private Sub SetValue(ByVal rowIndex As Integer, ByVal ColumnName As String, ByVal NewValue As String)
        SetValue(rowIndex, Columns(ColumnName).Index, NewValue)
    End Sub

    ''' <summary>
    ''' Maps the grid row to a data index and changes only the cached value.
    ''' </summary>
    Public Sub SetValue(ByVal rowIndex As Integer, ByVal columnIndex As Integer, ByVal NewValue As String)
        Dim iDataIndex As Integer = GetDataRowIndex(rowIndex)
        ListCache.SetValueInCache(iDataIndex, columnIndex, NewValue)
    End Sub

    ''' <summary>
    ''' Writes -2 into every entry whose key starts with ColToChange (all entries for ""). When
    ''' ExcludeState is given, entries whose value equals it are skipped.
    ''' </summary>
    Private Sub ChangeTempTables(ByVal tTables As SortedList, ByVal ColToChange As String, Optional ByVal ExcludeState As TableStates = Nothing)
        With tTables
            For i As Integer = 0 To .Count - 1
                If ColToChange = "" OrElse .GetKey(i).ToString.StartsWith(ColToChange) Then
                    If ExcludeState = Nothing OrElse Not CheckState(.GetByIndex(i), ExcludeState) Then
                        .Item(.GetKey(i)) = -2
                    End If
                End If
            Next
        End With
    End Sub

    Private Function CheckState(ByVal TableState As Integer, ByVal State As TableStates) As Boolean
        Return TableState = State
    End Function

    ''' <summary>
    ''' Reverses a display position into a data index for descending order; with 1000 rows, position
    ''' 0 is data index 999.
    ''' </summary>
    Friend Function CheckSortIndex(ByVal DataIndex As Integer) As Integer
        If mSortOrder = SortOrder.Descending Then
            Return DataCount - DataIndex - 1
        Else
            Return DataIndex
        End If
    End Function

    ''' <summary>
    ''' A limited view is widened to the full result before scrolling to its end.
    ''' </summary>
    Private Sub LoadAllIfLimited()
        If mActLoadState = TableStates.LIMITEDLOADED Then
            Cursor.Current = Cursors.WaitCursor
            LoadDatas(False)
            Cursor.Current = Cursors.Default
        End If
    End Sub

    Public Function GetCacheValue(ByVal GridRowIndex As Integer, ByVal ColumnName As String) As String
        Dim iCol As Integer = ColumnIndex(ColumnName)
        Dim i As Integer = GetDataRowIndex(GridRowIndex)
        Dim zValue As String = ListCache.RetrieveElement(i, iCol)
        Return zValue
    End Function


    ''' <summary>
    ''' Splits the select list on commas outside parentheses and brackets, then splits each item on
    ''' " AS " into key and caption. "SELECT F.ID, Max(a,b) AS [Top] FROM T" gives keys "F.ID" and
    ''' "Max(a,b)" with captions "F.ID" and "[Top]". A duplicate key makes Dictionary.Add throw.
    ''' </summary>
    Private Sub ExtractFieldsFromSQL(ByRef ActFieldCol As Dictionary(Of String, SqlField), ByVal SQLQuery As String)
        Dim aSplit() As String = Nothing
        Dim tSQL As String = SQLQuery
        Dim iFieldPos As Integer
        Dim sepBrackets As Integer
        Dim i As Integer
        Dim tBuilder As New System.Text.StringBuilder()
        Dim tField As SqlField
        Dim tChar As String

        ' ByRef so that a Nothing dictionary is created and handed back; an existing one is
        ' cleared and refilled in place.
        If ActFieldCol Is Nothing Then
            ActFieldCol = New Dictionary(Of String, SqlField)
        Else
            ActFieldCol.Clear()
        End If

        ' Only the first occurrence is removed, compared without regard to case.
        tSQL = Replace(tSQL, "SELECT", "", 1, 1, CompareMethod.Text)
        tSQL = Replace(tSQL, " DISTINCTROW ", "", 1, 1, CompareMethod.Text)
        tSQL = Replace(tSQL, " DISTINCT ", "", 1, 1, CompareMethod.Text)

        ' Keeps only the text before the first " FROM ".
        tSQL = Split(tSQL, " FROM ", -1, CompareMethod.Text)(0)

        While tSQL Like "*  *"
            tSQL = Replace(tSQL, "  ", " ", 1, -1, CompareMethod.Text)
        End While
        tSQL = Replace(tSQL, " ,", ",", 1, -1, CompareMethod.Text)


        ' Expects a non-empty select list, because Substring throws on an empty one.
        Do
            tChar = tSQL.Substring(i, 1)
            Select Case tChar
                Case "(", "["
                    sepBrackets += 1
                Case ")", "]"
                    sepBrackets -= 1
            End Select

            ' AndAlso binds tighter than Or, so an item ends at a top-level comma or at the last
            ' character, which is appended first.
            If tChar = "," AndAlso sepBrackets = 0 Or i = tSQL.Length - 1 Then
                If i = tSQL.Length - 1 Then tBuilder.Append(tChar)

                aSplit = Split(Trim(tBuilder.ToString), " AS ", -1, CompareMethod.Text)

                tField = New SqlField
                tField.Key = aSplit(0)
                If aSplit.Length = 2 Then
                    tField.Caption = aSplit(1)
                Else
                    tField.Caption = aSplit(0)
                End If

                tField.Order = iFieldPos
                tField.OrgPos = iFieldPos
                ActFieldCol.Add(tField.Key, tField)
                tBuilder.Clear()
                iFieldPos += 1
            Else
                tBuilder.Append(tChar)
            End If
            i += 1
        Loop Until i = tSQL.Length

    End Sub


#Region "BGW"

    ''' <summary>
    ''' Runs on the worker thread. With a temp table, the unfiltered statement reads that table by
    ''' rowid; without one, the full query is paged in ascending order, and descending order comes
    ''' from index reversal.
    ''' </summary>
    Private Sub BGW_DoWork(ByVal sender As Object, ByVal e As DoWorkEventArgs) Handles BGW.DoWork
        Dim tSQL As String
        Dim oDummy As String = ""
        If mUseTempTable Then
            tSQL = mSelectStatement.Replace("@TempTable", mTempTable)
        Else
            tSQL = mNewRecordSource
            oDummy = SortColumn & " asc"
        End If
        ' The previous retriever's command is disposed before the constructor replaces
        ' mCacheCommand.
        If Not IsNothing(mCacheCommand) Then mCacheCommand.Dispose()
        Dim tRetriever As New DataRetriever(mConnection, mCacheCommand, tSQL, oDummy, mTempTable)
        ' The Cache constructor loads its first page at once, so that query also runs on the
        ' worker thread.
        ListCache = New Cache(tRetriever, ROWSCACHECOUNT)
    End Sub

    Private Sub BGW_RunWorkerCompleted(ByVal sender As Object, ByVal e As RunWorkerCompletedEventArgs) Handles BGW.RunWorkerCompleted
        Cursor = Cursors.Default
        SetControls(True)
        Invalidate()
        IsLoading = False
        PerfTimer.Stop()
        ' An exception thrown in DoWork arrives here instead of propagating.
        If e.Error IsNot Nothing Then
            MessageBox.Show("Error-LoadDatas: " & e.Error.Message, Name, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End If
        RaiseEvent LoadingTime(Me, PerfTimer.Elapsed.TotalSeconds, DataCount)
    End Sub

#End Region

#Region "Scrollbar"

    ''' <summary>
    ''' Shows the external scroll controls only when the rows do not all fit. The base grid then
    ''' gets exactly as many rows as fit, and the scroll offset decides which data rows they show.
    ''' </summary>
    Private Sub AdjustScrollbar()
        If Not mInScrollbar AndAlso Visible Then
            mInScrollbar = True

            Dim HScrollHeight As Integer
            If HorizontalScrollBar.Visible Then HScrollHeight = HorizontalScrollBar.Height
            ' Counts the rows that fit: with height 360, header 18, no horizontal bar and row
            ' height 17, floor(342 / 17) = 20.
            Dim iMax As Integer = CInt(Math.Floor(CDec(Me.Height - ColumnHeadersHeight - HScrollHeight) / RowTemplate.Height))

            If iMax >= DataCount Then
                If Width <> Parent.ClientRectangle.Width Then
                    Width = Parent.ClientRectangle.Width
                End If
                RowCount = DataCount
                TopButton.Visible = False
                DownButton.Visible = False
                VScroll.Visible = False
            Else
                ' The controls are attached once; after both Add calls each belongs to Parent,
                ' since a control has a single parent.
                If IsNothing(VScroll.Parent) Then
                    TopLevelControl.Controls.Add(TopButton)
                    Parent.Controls.Add(TopButton)
                    TopButton.Anchor = AnchorStyles.Top Or AnchorStyles.Right
                    ' The top button covers the header row height; the scrollbar starts 18 pixels
                    ' down and ends above the down button.
                    TopButton.Location = New Point(Width - VScroll.Width, Top)
                    TopButton.Width = 16
                    TopButton.BringToFront()

                    TopLevelControl.Controls.Add(DownButton)
                    Parent.Controls.Add(DownButton)
                    DownButton.Location = New Point(Width - VScroll.Width, Top + Height - DownButton.Height - 1)
                    DownButton.Anchor = AnchorStyles.Bottom Or AnchorStyles.Right
                    DownButton.Width = 16
                    DownButton.BringToFront()

                    TopLevelControl.Controls.Add(VScroll)
                    Parent.Controls.Add(VScroll)
                    VScroll.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Right
                    VScroll.Location = New Point(Width - VScroll.Width, Top + 18)
                    VScroll.Height = Me.Height - 36
                    VScroll.BringToFront()
                    VScroll.Minimum = 0
                End If
                ' The grid narrows by the scrollbar's width so that the bar sits at its right
                ' edge.
                If Width <> Parent.ClientRectangle.Width - VScroll.Width Then
                    Width = Parent.ClientRectangle.Width - VScroll.Width
                End If
                TopButton.Visible = True
                DownButton.Visible = True
                VScroll.Visible = True

                ' A page is the visible rows, and Value is pulled back so the last page stays
                ' full: Maximum 999, 20 rows and Value 990 give 980.
                VScroll.LargeChange = iMax
                If iMax + VScroll.Value > VScroll.Maximum + 1 Then
                    VScroll.Value = VScroll.Maximum - iMax + 1
                End If
                Dim tWasLoading As Boolean = IsLoading
                ' IsLoading suppresses the cell and selection handlers while the base grid adds or
                ' removes rows.
                IsLoading = True
                RowCount = iMax
                IsLoading = tWasLoading
            End If
            mInScrollbar = False
        End If

    End Sub

    ''' <summary>
    ''' Repaints only the body below the headers, so CellValueNeeded runs again with the new offset.
    ''' </summary>
    Private Sub DisplayValues()
        Dim HScrollHeight As Integer
        If HorizontalScrollBar.Visible Then HScrollHeight = HorizontalScrollBar.Height
        Dim nRect As New Rectangle(0, ColumnHeadersHeight + 1, Me.Width, Me.Height - HScrollHeight - ColumnHeadersHeight)

        Me.Invalidate(nRect)
    End Sub

#End Region

    ''' <summary>
    ''' Adds the scroll offset when the bar is shown, then reverses for descending order. With 1000
    ''' rows, offset 40 and grid row 3 give 43, or 956 when descending.
    ''' </summary>
    Private Function GetDataRowIndex(ByVal iGridRow As Integer) As Integer
        If VScroll.Visible Then iGridRow += VScroll.Value
        If mSortOrder = SortOrder.Descending Then
            Return DataCount - iGridRow - 1
        Else
            Return iGridRow
        End If
    End Function

    ''' <summary>
    ''' Offset without reversal, because selections are kept by display position.
    ''' </summary>
    Private Function GetSelectionRowIndex() As Integer
        If VScroll.Visible Then
            Return VScroll.Value
        Else
            Return 0
        End If
    End Function

    ''' <summary>
    ''' Updates SelectedRows for a click or key on a grid row. Ctrl toggles one row, Shift selects
    ''' from the anchor to the row, and a right click inside a multi-row selection keeps it; any
    ''' other click selects just that row.
    ''' </summary>
    Private Sub SelectGridRow(ByVal NewRowIndex As Integer, ByVal ActMouseButton As MouseButtons)
        Dim iRangeEnd As Integer
        Dim iRangeStart As Integer
        Dim fAddRange As Boolean = False
        If mfQueryCounted AndAlso RowCount <> 0 AndAlso Not IsLoading Then
            Dim iDataRow As Integer = NewRowIndex + GetSelectionRowIndex()
            If mfMultiSelect AndAlso (My.Computer.Keyboard.CtrlKeyDown OrElse My.Computer.Keyboard.ShiftKeyDown) OrElse _
               ActMouseButton = MouseButtons.Right AndAlso SelectedRows.Count > 1 AndAlso SelectedRows.ContainsKey(iDataRow) Then
                If My.Computer.Keyboard.ShiftKeyDown AndAlso _
                   (SelectedRows.Count > 1 OrElse SelectedRows.Count = 1 AndAlso iDataRow <> LastSelectedRow) Then
                    ' The first Shift click fixes the anchor at the previously selected row and
                    ' drops other Ctrl selections.
                    If FirstShiftDataRow = -1 Then
                        If SelectedRows.Count > 1 Then
                            SelectedRows.Clear()
                            SelectedRows.Add(LastSelectedRow)
                        End If
                        FirstShiftDataRow = LastSelectedRow
                    End If
                    ' With anchor 10 and last row 15, clicking 8 selects 8-10, clicking 20 adds
                    ' 16-20, and clicking 12 removes 13-15.
                    If iDataRow <= FirstShiftDataRow Then
                        iRangeStart = iDataRow
                        iRangeEnd = FirstShiftDataRow
                        SelectedRows.Clear()
                        FirstShiftDataRow = iRangeEnd
                        fAddRange = True
                    ElseIf iDataRow >= LastSelectedRow Then
                        ' The range lay before the anchor, so it is rebuilt from the anchor to the
                        ' target.
                        If LastSelectedRow < FirstShiftDataRow Then
                            iRangeStart = FirstShiftDataRow
                            iRangeEnd = iDataRow
                            SelectedRows.Clear()
                            FirstShiftDataRow = iRangeStart
                            fAddRange = True
                        Else
                            iRangeStart = LastSelectedRow + 1
                            iRangeEnd = iDataRow
                            fAddRange = True
                        End If
                    ElseIf LastSelectedRow - iDataRow > 1000 Then
                        iRangeStart = FirstShiftDataRow
                        SelectedRows.Clear()
                        FirstShiftDataRow = iRangeStart
                        iRangeEnd = iDataRow
                        fAddRange = True
                    Else
                        For i As Integer = iDataRow + 1 To LastSelectedRow
                            SelectedRows.Remove(i)
                        Next
                    End If
                    If fAddRange Then
                        Dim tCursor As Cursor = Me.Cursor
                        ' Ranges of more than 100000 rows show a wait cursor while they are added.
                        If iRangeEnd - iRangeStart > 100000 Then
                            Me.Cursor = Cursors.WaitCursor
                        End If
                        For i As Integer = iRangeStart To iRangeEnd
                            SelectedRows.Add(i)
                        Next
                        Invalidate()
                        Me.Cursor = tCursor
                    End If
                Else
                    If SelectedRows.ContainsKey(iDataRow) Then
                        ' A right click never deselects, and a row that is the only one selected
                        ' is never removed.
                        If SelectedRows.Count > 1 AndAlso ActMouseButton <> MouseButtons.Right Then
                            SelectedRows.Remove(iDataRow)
                        End If
                    Else
                        SelectedRows.Add(iDataRow)
                    End If
                    FirstShiftDataRow = -1
                End If
            Else
                FirstShiftDataRow = -1
                ' Repeating a click on the sole selected row changes nothing and avoids a repaint.
                If LastSelectedRow <> iDataRow OrElse SelectedRows.Count > 1 Then
                    SelectedRows.Clear()
                    SelectedRows.Add(iDataRow)
                    Invalidate()
                End If
            End If
            LastSelectedRow = iDataRow
        End If
    End Sub

    Private Sub SetControls(ByVal Enabled As Boolean)
        DownButton.Enabled = Enabled
        TopButton.Enabled = Enabled
        VScroll.Enabled = Enabled
    End Sub

    ''' <summary>
    ''' Header cells draw their own sort image in place of the base glyph. Image-and-text cells get
    ''' the icon whose index comes from the field's ImageField column in the same row.
    ''' </summary>
    Private Sub SQLDataGrid_CellPainting(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellPaintingEventArgs) Handles Me.CellPainting
        Dim tRow As Integer = e.RowIndex
        If tRow < 0 Then
            Dim nSorting As SortOrder = Columns(e.ColumnIndex).HeaderCell.SortGlyphDirection
            If nSorting <> SortOrder.None Then
                e.Paint(e.CellBounds, DataGridViewPaintParts.Background Or DataGridViewPaintParts.Border Or
                        DataGridViewPaintParts.ContentForeground Or DataGridViewPaintParts.Focus)
                Dim img As Image
                If nSorting = SortOrder.Ascending Then
                    ' SortDown marks ascending and SortUp marks descending, drawn at the cell's
                    ' right edge.
                    img = My.Resources.SortDown()
                Else
                    img = My.Resources.SortUp()
                End If
                Dim y As Integer = CInt(e.CellBounds.Top + (e.CellBounds.Height - img.Height) / 2)
                e.Graphics.DrawImageUnscaled(img, e.CellBounds.X + e.CellBounds.Width - img.Width + 4, y)
                e.Handled = True
            End If
        Else
            If FieldsCol(Columns(e.ColumnIndex).Name).ColumnTyp = ColumnTypes.ImageAndText Then
                ' In virtual mode, reading Value goes through CellValueNeeded for the image
                ' column.
                Dim iIconIndex As Integer = Me.Item(FieldsCol(Columns(e.ColumnIndex).Name).ImageField, tRow).Value
                e.Handled = True
                e.PaintBackground(e.CellBounds, (e.State And DataGridViewElementStates.Selected) > 0)
                ' Stored indexes are 1-based, so 0 or a value above the list length draws no icon.
                If iIconIndex > 0 AndAlso iIconIndex <= mImageList.Length Then
                    iIconIndex -= 1
                    Dim img As Image = mImageList(iIconIndex)
                    Dim y As Integer = CInt(e.CellBounds.Top + (e.CellBounds.Height - img.Height) / 2)
                    e.Graphics.DrawImageUnscaled(img, e.CellBounds.X + 4, y)
                End If
                e.PaintContent(e.CellBounds)

            End If
        End If
    End Sub

    Private Sub SQLDataGrid_CellValueNeeded(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellValueEventArgs) Handles Me.CellValueNeeded
        ' If the requested value is already in the cache, 
        ' use it.

        If BGW.IsBusy OrElse IsLoading OrElse IsNothing(ListCache) Then Exit Sub
        ' Only data indexes from 0 to DataCount - 1 are read from the cache; other rows leave the
        ' cell empty.
        Dim rowIndex As Integer = GetDataRowIndex(e.RowIndex)
        If rowIndex >= 0 AndAlso rowIndex <= DataCount - 1 Then
            e.Value = ListCache.RetrieveElement(rowIndex, _
                          e.ColumnIndex)
        End If
        '************ Fetch Data from other Sources ************+
        If FetchedFields.Count = 0 OrElse Not FetchedFields.ContainsKey(Columns(e.ColumnIndex).Name) Then Exit Sub
        ' The handler gets the grid row, the cached value and the current icon index, and may
        ' replace either.
        Dim tFE As New FetchEventArgs
        tFE.Column = Columns(e.ColumnIndex).Name
        tFE.RowIndex = e.RowIndex
        tFE.Value = e.Value
        Dim tImgField As String = FieldsCol.Item(Columns(e.ColumnIndex).Name).ImageField
        Dim tOrgImgIndex As Integer
        If tImgField <> "" Then
            tOrgImgIndex = Item(tImgField, e.RowIndex).Value
            tFE.IconIndex = tOrgImgIndex
        End If
        RaiseEvent FetchContent(Me, tFE)
        ' A changed icon index is written into the cache so that later paints of that row read it.
        If tImgField <> "" AndAlso tFE.IconIndex <> tOrgImgIndex Then SetValue(e.RowIndex, tImgField, tFE.IconIndex.ToString)
        e.Value = tFE.Value
    End Sub

    ''' <summary>
    ''' After columns are reordered, keeps Fill mode on the visible column with the highest display
    ''' index.
    ''' </summary>
    Private Sub SQLDataGrid_ColumnDisplayIndexChanged(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewColumnEventArgs) Handles Me.ColumnDisplayIndexChanged
        Dim LastCol As Integer
        If FillLastColumn AndAlso mfColumnsInitialized Then
            If e.Column.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill Then
                e.Column.AutoSizeMode = DataGridViewAutoSizeColumnMode.None
            End If
            LastCol = Columns.Cast(Of DataGridViewColumn).Where(Function(c) c.Visible).Max(Function(c) c.DisplayIndex)
            If e.Column.DisplayIndex = LastCol Then
                e.Column.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
            End If
        End If

    End Sub

    Private Sub SQLDataGrid_ColumnHeaderMouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs) _
        Handles Me.ColumnHeaderMouseClick
        ' A right click does not sort; clicking the sorted column again toggles its order.
        If e.Button <> System.Windows.Forms.MouseButtons.Right Then SortColumn = Columns(e.ColumnIndex).Name

    End Sub

    ''' <summary>
    ''' The base grid holds only the visible rows, so moving past its first or last row scrolls the
    ''' external bar instead. OnSelectionChanged then records the selection at the new offset.
    ''' </summary>
    Private Sub SQLDataGrid_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If IsNothing(CurrentCell) OrElse IsLoading Then Exit Sub
        Dim zInvalidate As Boolean
        If e.KeyCode = System.Windows.Forms.Keys.Down Then
            If CurrentCell.RowIndex >= RowCount - 1 Then
                ' One step before the end of a limited view, the full result is loaded.
                If VScroll.Value + 1 = VScroll.Maximum - RowCount Then LoadAllIfLimited()
                If VScroll.Value + RowCount <= VScroll.Maximum Then
                    VScroll.Value += 1
                    Dim e1 As New System.EventArgs()
                    OnSelectionChanged(e1)
                End If
                zInvalidate = True
                e.Handled = True
            End If
            If Not zInvalidate Then
                Rows(CurrentCell.RowIndex + 1).Selected = True
            End If
        ElseIf e.KeyCode = System.Windows.Forms.Keys.Up Then
            If CurrentCell.RowIndex = 0 Then
                If VScroll.Value > 0 Then
                    VScroll.Value -= 1
                    Dim e1 As New System.EventArgs()
                    OnSelectionChanged(e1)
                End If
                zInvalidate = True
                e.Handled = True
            End If
            If Not zInvalidate Then
                Rows(CurrentCell.RowIndex - 1).Selected = True
            End If
        ElseIf e.KeyCode = System.Windows.Forms.Keys.PageDown Then
            If CurrentCell.RowIndex = RowCount - 1 Then
                ' With Maximum 999, page 20 and Value 950, the view moves to 970; from 965 it
                ' jumps to the last page at 980 and selects its last row.
                If VScroll.Value + VScroll.LargeChange <= VScroll.Maximum - VScroll.LargeChange Then
                    VScroll.Value += VScroll.LargeChange
                    Dim e1 As New System.EventArgs()
                    OnSelectionChanged(e1)
                    zInvalidate = True
                    e.Handled = True
                Else 'Gehe ganz nach unten
                    LoadAllIfLimited()
                    SetScrollBarValue(VScroll.Maximum - VScroll.LargeChange + 1)
                    Rows(RowCount - 1).Selected = True
                End If
            Else 'Gehe zur letzten Zeile!
                Rows(RowCount - 1).Selected = True
            End If
        ElseIf e.KeyCode = System.Windows.Forms.Keys.PageUp Then
            If CurrentCell.RowIndex = 0 Then
                If VScroll.Value - VScroll.LargeChange >= 0 Then
                    VScroll.Value -= VScroll.LargeChange
                    Dim e1 As New System.EventArgs()
                    OnSelectionChanged(e1)
                    zInvalidate = True
                    e.Handled = True
                Else
                    VScroll.Value = 0
                    Rows(0).Selected = True
                End If
            Else
                Rows(0).Selected = True
            End If
        End If

    End Sub

    ''' <summary>
    ''' Grid rows show different data rows as the view scrolls, so each row's style is set on every
    ''' paint from SelectedRows and StartNewFileID.
    ''' </summary>
    Private Sub SQLDataGrid_RowPrePaint(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewRowPrePaintEventArgs) Handles Me.RowPrePaint
        Dim tRow As Integer = e.RowIndex
        Dim iIndex As Integer = GetDataRowIndex(tRow)
        Dim fNewFile As Boolean
        ' The first column's value, read as an integer, marks rows above StartNewFileID; it is not
        ' read while loading or when no cache exists.
        If StartNewFileID <> -1 AndAlso iIndex < DataCount AndAlso Not IsNothing(ListCache) AndAlso Not BGW.IsBusy _
        AndAlso CInt(ListCache.RetrieveElement(iIndex, 0)) > StartNewFileID Then fNewFile = True
        If SelectedRows.ContainsKey(tRow + GetSelectionRowIndex()) Then
            If fNewFile Then
                Rows(tRow).DefaultCellStyle = New DataGridViewCellStyle With {
                    .BackColor = SystemColors.Highlight,
                    .ForeColor = Color.Red,
                    .SelectionBackColor = SystemColors.Highlight,
                    .SelectionForeColor = Color.Red}
            Else
                With Rows(e.RowIndex).DefaultCellStyle
                    .BackColor = SystemColors.Highlight
                    .ForeColor = SystemColors.HighlightText
                    .SelectionBackColor = SystemColors.Highlight
                    .SelectionForeColor = SystemColors.HighlightText
                End With
            End If
        Else
            With Rows(e.RowIndex).DefaultCellStyle
                .BackColor = BackgroundColor
                .SelectionBackColor = BackgroundColor
                If fNewFile Then
                    .ForeColor = Color.Red
                    .SelectionForeColor = Color.Red
                Else
                    .ForeColor = ForeColor
                    .SelectionForeColor = ForeColor
                End If
            End With
        End If
    End Sub

    ''' <summary>
    ''' Only a press on the body, outside loading, arms the mouse-up selection.
    ''' </summary>
    Private Sub SQLDataGrid_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDown
        Dim hti As HitTestInfo = HitTest(e.X, e.Y)
        If Not IsLoading AndAlso hti.Type <> DataGridViewHitTestType.ColumnHeader Then mMouseDown = True
    End Sub

    ''' <summary>
    ''' Handles clicks that the base grid does not report as a selection change, such as Ctrl-clicks
    ''' on the current row; SelectionChanged clears mMouseDown when it has already handled the
    ''' click.
    ''' </summary>
    Private Sub SQLDataGrid_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseUp
        If Not mMouseDown OrElse IsNothing(CurrentRow) Then Exit Sub
        Dim hti As HitTestInfo = HitTest(e.X, e.Y)
        If hti.RowIndex >= 0 Then SelectGridRow(hti.RowIndex, e.Button)
    End Sub

    ''' <summary>
    ''' Scrolling down moves one page at a time. Near the end, the first pass widens a limited view,
    ''' and the second checks again and jumps to the last page if still needed.
    ''' </summary>
    Private Sub SQLDataGrid_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseWheel
        If IsLoading Then Exit Sub
        If e.Delta < 0 Then 'Known as 120
            Dim tCount As Integer = 0
            Do
                If VScroll.Value + RowCount < VScroll.Maximum - VScroll.LargeChange + 1 Then
                    VScroll.Value += RowCount
                    Exit Sub
                Else
                    If tCount = 0 Then
                        LoadAllIfLimited()
                    Else
                        SetScrollBarValue(VScroll.Maximum - VScroll.LargeChange + 1)
                    End If
                End If
                tCount += 1
            Loop Until tCount > 1
        Else
            If VScroll.Value - RowCount > 0 Then
                VScroll.Value -= RowCount
            Else
                VScroll.Value = 0
            End If
        End If
    End Sub

    ''' <summary>
    ''' The row count and the scroll controls follow the new size.
    ''' </summary>
    Private Sub SQLDataGrid_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        AdjustScrollbar()
    End Sub

    ''' <summary>
    ''' Skipped while the scroll layout changes, during ClearSelection and while loading.
    ''' </summary>
    Private Sub SQLDataGrid_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.SelectionChanged
        If mInScrollbar OrElse mfInClearSelection OrElse IsLoading Then Exit Sub
        mMouseDown = False
        SelectGridRow(CurrentRow.Index, MouseButtons)
    End Sub

#Region "Vscroll"

    Private Sub VScroll_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles VScroll.ValueChanged
        ' Static guard against re-entry while repainting.
        Static fInValueChanged As Boolean
        If fInValueChanged Then Exit Sub
        If IsLoading Then Exit Sub
        ' Scrolling to within one screen of a limited view's end loads everything and jumps to the
        ' end.
        If ActTableState = TableStates.LIMITEDLOADED AndAlso _
        VScroll.Value >= VScroll.Maximum - RowCount Then ScrollToEnd()
        fInValueChanged = True
        DisplayValues()
        fInValueChanged = False

    End Sub

#End Region

    Private Sub DownButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles DownButton.Click
        ' Jumps to the last page unless it is already shown.
        If VScroll.Value <= VScroll.Maximum - RowCount Then ScrollToEnd()
    End Sub

    Private Sub ScrollToEnd()
        LoadAllIfLimited()
        ' Maximum - RowCount + 1 makes the last screen end at the last data row.
        SetScrollBarValue(VScroll.Maximum - RowCount + 1)
    End Sub

    Private Sub SetScrollBarValue(ByVal Value As Integer)
        VScroll.Value = Value
    End Sub

    Private Sub TopButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles TopButton.Click
        SetScrollBarValue(0)
    End Sub

End Class
