Imports System.Xml.Serialization
Imports SubSonic
''' <summary>
''' Strongly-typed collection for the Teams class.
''' </summary>
<Serializable()> _
Public Class TeamsCollection
    Inherits ActiveList(Of Teams, TeamsCollection)
    Public Sub New()
    End Sub
End Class
''' <summary>
''' This is an ActiveRecord class which wraps the Teams table: a team of one season.
''' </summary>
<Serializable()> _
Public Class Teams
    Inherits ActiveRecord(Of Teams)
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
            schema = New TableSchema.Table("Teams", TableType.Table, DataService.GetInstance("ClubStarterKitData"))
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

            Dim colvarSeasonID As New TableSchema.TableColumn(schema)
            colvarSeasonID.ColumnName = "SeasonID"
            colvarSeasonID.DataType = DbType.Int32
            colvarSeasonID.MaxLength = 0
            colvarSeasonID.AutoIncrement = False
            colvarSeasonID.IsNullable = False
            colvarSeasonID.IsPrimaryKey = False
            colvarSeasonID.IsForeignKey = False
            colvarSeasonID.IsReadOnly = False
            schema.Columns.Add(colvarSeasonID)

            Dim colvarTeamName As New TableSchema.TableColumn(schema)
            colvarTeamName.ColumnName = "TeamName"
            colvarTeamName.DataType = DbType.String
            colvarTeamName.MaxLength = 50
            colvarTeamName.AutoIncrement = False
            colvarTeamName.IsNullable = False
            colvarTeamName.IsPrimaryKey = False
            colvarTeamName.IsForeignKey = False
            colvarTeamName.IsReadOnly = False
            schema.Columns.Add(colvarTeamName)

            BaseSchema = schema
            'add this schema to the provider
            'so we can query it later
            DataService.Providers("ClubStarterKitData").AddSchema("Teams", schema)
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
    #End Region

    #Region "Columns Struct"
    Public Structure Columns
        ''' <summary>
        ''' A Visual Basic structure must declare at least one instance member; the shared fields hold
        ''' the column names.
        ''' </summary>
        Dim x As Integer
        Public Shared Id As String = "id"
        Public Shared SeasonID As String = "SeasonID"
        Public Shared TeamName As String = "TeamName"
    End Structure
    #End Region
End Class
