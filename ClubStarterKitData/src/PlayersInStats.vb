Imports System.Xml.Serialization
Imports SubSonic
''' <summary>
''' This is an ActiveRecord class which wraps the PlayersInStats table: a player's line in a game; the game and the player together form the key.
''' </summary>
<Serializable()> _
Public Class PlayersInStats
    Inherits ActiveRecord(Of PlayersInStats)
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
            schema = New TableSchema.Table("PlayersInStats", TableType.Table, DataService.GetInstance("ClubStarterKitData"))
            schema.Columns = New TableSchema.TableColumnCollection()
            schema.SchemaName = "dbo"
            'columns
            Dim colvarGameid As New TableSchema.TableColumn(schema)
            colvarGameid.ColumnName = "Gameid"
            colvarGameid.DataType = DbType.Int32
            colvarGameid.MaxLength = 0
            colvarGameid.AutoIncrement = False
            colvarGameid.IsNullable = False
            colvarGameid.IsPrimaryKey = True
            colvarGameid.IsForeignKey = False
            colvarGameid.IsReadOnly = False
            schema.Columns.Add(colvarGameid)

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

            BaseSchema = schema
            'add this schema to the provider
            'so we can query it later
            DataService.Providers("ClubStarterKitData").AddSchema("PlayersInStats", schema)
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
        Public Shared Gameid As String = "Gameid"
        Public Shared PlayerID As String = "PlayerID"
    End Structure
    #End Region
End Class
