Imports System.Xml.Serialization
Imports SubSonic
''' <summary>
''' This is an ActiveRecord class which wraps the PollVotes table: a vote in a poll.
''' </summary>
<Serializable()> _
Public Class PollVotes
    Inherits ActiveRecord(Of PollVotes)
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
            schema = New TableSchema.Table("PollVotes", TableType.Table, DataService.GetInstance("ClubStarterKitData"))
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

            BaseSchema = schema
            'add this schema to the provider
            'so we can query it later
            DataService.Providers("ClubStarterKitData").AddSchema("PollVotes", schema)
        End If
    End Sub
    #End Region

    #Region "Columns Struct"
    Public Structure Columns
        ''' <summary>
        ''' A Visual Basic structure must declare at least one instance member; the shared fields hold
        ''' the column names.
        ''' </summary>
        Dim x As Integer
        Public Shared Id As String = "id"
    End Structure
    #End Region
End Class
