Option Strict On
Option Explicit On

Namespace My.Resources

    ''' <summary>
    ''' The program's images and texts (My Project/Resources.resx).
    ''' </summary>
    <Global.Microsoft.VisualBasic.HideModuleName()> _
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager
        Private resourceCulture As Global.System.Globalization.CultureInfo

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then
                    resourceMan = New Global.System.Resources.ResourceManager("C64Archiv.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set(ByVal value As Global.System.Globalization.CultureInfo)
                resourceCulture = value
            End Set
        End Property

        Friend ReadOnly Property Start16() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Start16", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Start24() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Start24", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Main48() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Main48", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Explorer() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Explorer", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Delete16() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Delete16", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Filter() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Filter", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Database() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Database", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Play() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Play", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Pause() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Pause", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property OpenDatabase() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("OpenDatabase", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Import() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Import", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property find() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("find", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Edit() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Edit", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property text_code() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("text_code", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property data_down() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("data_down", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property logic_and() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("logic_and", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property clipboard() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("clipboard", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property SingleList() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("SingleList", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property NewFiles24() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("NewFiles24", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Category() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Category", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Chronic() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Chronic", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Preview24() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Preview24", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Options() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Options", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property _Stop() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Stop", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Views() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Views", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property AddFilter48() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("AddFilter48", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property data_table() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("data_table", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property top16() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("top16", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property navigate_down_icon16() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("navigate_down_icon16", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property SortUp() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("SortUp", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property SortDown() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("SortDown", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property add() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("add", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        ''' <summary>
        ''' The BASIC token table of the viewer.
        ''' </summary>
        Friend ReadOnly Property tokens() As String
            Get
                Return ResourceManager.GetString("tokens", resourceCulture)
            End Get
        End Property

    End Module
End Namespace
