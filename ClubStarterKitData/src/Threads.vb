Imports System.Xml.Serialization
Imports SubSonic
''' <summary>
''' Strongly-typed collection for the Threads class.
''' </summary>
<Serializable()> _
Public Class ThreadsCollection
    Inherits ActiveList(Of Threads, ThreadsCollection)
    Public Sub New()
    End Sub
End Class
''' <summary>
''' This is an ActiveRecord class which wraps the Threads table: a forum thread.
''' </summary>
<Serializable()> _
Public Class Threads
    Inherits ActiveRecord(Of Threads)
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
            schema = New TableSchema.Table("Threads", TableType.Table, DataService.GetInstance("ClubStarterKitData"))
            schema.Columns = New TableSchema.TableColumnCollection()
            schema.SchemaName = "dbo"
            'columns
            Dim colvarThreadid As New TableSchema.TableColumn(schema)
            colvarThreadid.ColumnName = "threadid"
            colvarThreadid.DataType = DbType.Int32
            colvarThreadid.MaxLength = 0
            colvarThreadid.AutoIncrement = True
            colvarThreadid.IsNullable = False
            colvarThreadid.IsPrimaryKey = True
            colvarThreadid.IsForeignKey = False
            colvarThreadid.IsReadOnly = False
            schema.Columns.Add(colvarThreadid)

            BaseSchema = schema
            'add this schema to the provider
            'so we can query it later
            DataService.Providers("ClubStarterKitData").AddSchema("Threads", schema)
        End If
    End Sub
    #End Region

    #Region "Props"
    <XmlAttribute("Threadid")> _
    Public Property Threadid() As Integer
        Get
            Return GetColumnValue(Of Integer)("threadid")
        End Get
        Set(ByVal value As Integer)
            SetColumnValue("threadid", value)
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
        Public Shared Threadid As String = "threadid"
    End Structure
    #End Region
End Class
