Imports System.Xml.Serialization
Imports SubSonic
''' <summary>
''' Strongly-typed collection for the PlayersInTeams class.
''' </summary>
<Serializable()> _
Public Class PlayersInTeamsCollection
    Inherits ActiveList(Of PlayersInTeams, PlayersInTeamsCollection)
    Public Sub New()
    End Sub
End Class
''' <summary>
''' This is an ActiveRecord class which wraps the PlayersInTeams table: a player on a team.
''' </summary>
<Serializable()> _
Public Class PlayersInTeams
    Inherits ActiveRecord(Of PlayersInTeams)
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
            schema = New TableSchema.Table("PlayersInTeams", TableType.Table, DataService.GetInstance("ClubStarterKitData"))
            schema.Columns = New TableSchema.TableColumnCollection()
            schema.SchemaName = "dbo"
            'columns
            Dim colvarPlayerID As New TableSchema.TableColumn(schema)
            colvarPlayerID.ColumnName = "PlayerID"
            colvarPlayerID.DataType = DbType.Int32
            colvarPlayerID.MaxLength = 0
            colvarPlayerID.AutoIncrement = False
            colvarPlayerID.IsNullable = False
            colvarPlayerID.IsPrimaryKey = True
            colvarPlayerID.IsForeignKey = False
            colvarPlayerID.IsReadOnly = False
            schema.Columns.Add(colvarPlayerID)

            Dim colvarTeamID As New TableSchema.TableColumn(schema)
            colvarTeamID.ColumnName = "TeamID"
            colvarTeamID.DataType = DbType.Int32
            colvarTeamID.MaxLength = 0
            colvarTeamID.AutoIncrement = False
            colvarTeamID.IsNullable = False
            colvarTeamID.IsPrimaryKey = True
            colvarTeamID.IsForeignKey = False
            colvarTeamID.IsReadOnly = False
            schema.Columns.Add(colvarTeamID)

            BaseSchema = schema
            'add this schema to the provider
            'so we can query it later
            DataService.Providers("ClubStarterKitData").AddSchema("PlayersInTeams", schema)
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
        Public Shared PlayerID As String = "PlayerID"
        Public Shared TeamID As String = "TeamID"
    End Structure
    #End Region
End Class
