Imports System.Xml.Serialization
Imports SubSonic
''' <summary>
''' Strongly-typed collection for the Downloads class.
''' </summary>
<Serializable()> _
Public Class DownloadsCollection
    Inherits ActiveList(Of Downloads, DownloadsCollection)
    Public Sub New()
    End Sub
End Class
''' <summary>
''' This is an ActiveRecord class which wraps the Downloads table: a file offered for download.
''' </summary>
<Serializable()> _
Public Class Downloads
    Inherits ActiveRecord(Of Downloads)
    #Region ".ctors"
    ''' <summary>
    ''' Builds the schema first, then applies defaults and marks the record new so Save inserts it.
    ''' </summary>
    Public Sub New()
        SetSQLProps()
        SetDefaults()
        MarkNew()
    End Sub

    Protected Shared Sub SetSQLProps()
        GetTableSchema()
    End Sub
    #End Region

    #Region "Schema Accessor"
    Public Shared ReadOnly Property Schema() As TableSchema.Table
        Get
            If BaseSchema Is Nothing Then
                SetSQLProps()
            End If
            Return BaseSchema
        End Get
    End Property

    Private Shared Sub GetTableSchema()
        ' The schema is built and registered with the provider only once.
        If Not IsSchemaInitialized Then
            Dim schema As TableSchema.Table
            schema = New TableSchema.Table("Downloads", TableType.Table, DataService.GetInstance("ClubStarterKitData"))
            schema.Columns = New TableSchema.TableColumnCollection()
            schema.SchemaName = "dbo"
            'columns
            Dim colvarId As New TableSchema.TableColumn(schema)
            colvarId.ColumnName = "id"
            colvarId.DataType = DbType.Int32
            colvarId.MaxLength = 0
            colvarId.AutoIncrement = True
            colvarId.IsNullable = False
            colvarId.IsPrimaryKey = True
            colvarId.IsForeignKey = False
            colvarId.IsReadOnly = False
            schema.Columns.Add(colvarId)

            Dim colvarUrl As New TableSchema.TableColumn(schema)
            colvarUrl.ColumnName = "url"
            colvarUrl.DataType = DbType.String
            colvarUrl.MaxLength = 500
            colvarUrl.AutoIncrement = False
            colvarUrl.IsNullable = False
            colvarUrl.IsPrimaryKey = False
            colvarUrl.IsForeignKey = False
            colvarUrl.IsReadOnly = False
            schema.Columns.Add(colvarUrl)

            Dim colvarTitle As New TableSchema.TableColumn(schema)
            colvarTitle.ColumnName = "title"
            colvarTitle.DataType = DbType.String
            colvarTitle.MaxLength = 500
            colvarTitle.AutoIncrement = False
            colvarTitle.IsNullable = False
            colvarTitle.IsPrimaryKey = False
            colvarTitle.IsForeignKey = False
            colvarTitle.IsReadOnly = False
            schema.Columns.Add(colvarTitle)

            BaseSchema = schema
            'add this schema to the provider
            'so we can query it later
            DataService.Providers("ClubStarterKitData").AddSchema("Downloads", schema)
        End If
    End Sub
    #End Region

    #Region "Props"
    <XmlAttribute("Id")> _
    Public Property Id() As Integer
        Get
            Return GetColumnValue(Of Integer)("id")
        End Get
        Set(ByVal value As Integer)
            SetColumnValue("id", value)
        End Set
    End Property

    <XmlAttribute("Url")> _
    Public Property Url() As String
        Get
            Return GetColumnValue(Of String)("url")
        End Get
        Set(ByVal value As String)
            SetColumnValue("url", value)
        End Set
    End Property

    <XmlAttribute("Title")> _
    Public Property Title() As String
        Get
            Return GetColumnValue(Of String)("title")
        End Get
        Set(ByVal value As String)
            SetColumnValue("title", value)
        End Set
    End Property
    #End Region

    #Region "Columns Struct"
    Public Structure Columns
        ''' <summary>
        ''' A Visual Basic structure must declare at least one instance member; the shared fields hold
        ''' the column names.
        ''' </summary>
        Dim x As Integer
        Public Shared Id As String = "id"
        Public Shared Url As String = "url"
        Public Shared Title As String = "title"
    End Structure
    #End Region
End Class
