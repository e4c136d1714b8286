' Maps the dbo.Players table onto a SubSonic active record; the table holds an identity id and a
' MemKey Guid. Constructors make sure the shared schema is built and registered once, then mark
' the record new or load it by key or by a column value. PlayersInStatsRecords and
' PlayersInTeamsRecords query the related tables by this player's Id. The shared Insert and Update
' save a record under the current user's name.
Imports System
Imports System.Xml.Serialization
Imports SubSonic
Imports SubSonic.Utilities

''' <summary>
''' Table: Players
''' Primary Key: Id
''' </summary>

<Serializable()> _
Public Class Players
	Inherits ActiveRecord(Of Players)
	#Region ".ctors and Default Settings"
       Public Sub New()
           SetSQLProps()
           InitSetDefaults()
           MarkNew()
       End Sub

       ''' <summary>
       ''' When True, ForceDefaults runs in place of SetDefaults; when False, no defaults are
       ''' applied.
       ''' </summary>
       Public Sub New(ByVal useDatabaseDefaults As Boolean)
           SetSQLProps()
           If useDatabaseDefaults Then
               ForceDefaults
           End If
           MarkNew()
       End Sub

	Public Sub New(ByVal keyID as Object)
           SetSQLProps()
		InitSetDefaults()
		LoadByKey( keyID )
	End Sub

	Public Sub New(ByVal columnName as String, ByVal columnValue as Object)
           SetSQLProps()
		InitSetDefaults()
		LoadByParam(columnName,columnValue)
	End Sub

	Private Sub InitSetDefaults()
		SetDefaults()
	End Sub

       Protected Shared Sub SetSQLProps()
           GetTableSchema()
       End Sub
	#End Region

	#Region "Schema and Query Accessor"
	Public Shared ReadOnly Property Schema() As TableSchema.Table
		Get
			If BaseSchema Is Nothing Then
	            SetSQLProps()
			End If
			Return BaseSchema
		End Get
	End Property

	Private Shared sub GetTableSchema()
	    ' Runs only until IsSchemaInitialized is set; constructors after that skip straight past
	    ' it.
	    If(Not IsSchemaInitialized)Then
			Dim schema as TableSchema.Table
               schema = New TableSchema.Table("Players", TableType.Table, DataService.GetInstance("ClubStarterKitData"))
	        schema.Columns = new TableSchema.TableColumnCollection()
			schema.SchemaName = "dbo"
			'columns
			Dim colvarId as TableSchema.TableColumn
			colvarId = New TableSchema.TableColumn(schema)
			colvarId.ColumnName = "id"
			colvarId.DataType = DbType.Int32
			colvarId.MaxLength = 0
			' Identity key assigned by the database, so Insert sets only MemKey.
			colvarId.AutoIncrement = True
			colvarId.IsNullable = false
			colvarId.IsPrimaryKey = true
			colvarId.IsForeignKey = false
			colvarId.IsReadOnly = false
			schema.Columns.Add(colvarId)
			
			Dim colvarMemKey as TableSchema.TableColumn
			colvarMemKey = New TableSchema.TableColumn(schema)
			' MemKey keeps its mixed case here, in Columns.MemKey and in the property, and all
			' three strings must stay identical.
			colvarMemKey.ColumnName = "MemKey"
			colvarMemKey.DataType = DbType.Guid
			colvarMemKey.MaxLength = 0
			colvarMemKey.AutoIncrement = False
			colvarMemKey.IsNullable = False
			colvarMemKey.IsPrimaryKey = False
			colvarMemKey.IsForeignKey = False
			colvarMemKey.IsReadOnly = False
			schema.Columns.Add(colvarMemKey)
			
               BaseSchema = schema
			'add this schema to the provider
			'so we can query it later
			DataService.Providers("ClubStarterKitData").AddSchema("Players",schema)
		End If
	End Sub
	#End Region

	#Region "Query Accessor"
	Public Shared Function CreateQuery() As Query
		Return New Query(Schema)
	End Function
	#End Region
	
	#Region "Columns Struct"
	Public Structure Columns
		''' <summary>
		''' x only satisfies VB's rule that a structure declare an instance member.
		''' </summary>
		Dim x As Integer
		Public Shared Id As String = "id"
		Public Shared MemKey As String = "MemKey"
	End Structure
	#End Region
	
	#Region "Props"
 		<XmlAttribute("Id")> _
	Public Property Id As Integer 
		Get 
			Return GetColumnValue(Of Integer)("id")
		End Get 
		Set (value As Integer)
			SetColumnValue("id", value)
		End set 
	End Property
  		
	<XmlAttribute("MemKey")> _
	Public Property MemKey As Guid 
		Get 
			Return GetColumnValue(Of Guid)("MemKey")
		End Get 
		Set (value As Guid)
			SetColumnValue("MemKey", value)
		End set 
	End Property
  	
	#End Region
	
	#Region "ForeignKey Properties"

	''' <summary>
	''' Runs a new query on each call, filtering PlayersInStats on PlayerID equal to this player's
	''' Id; the result is empty when no rows match.
	''' </summary>
	Public Function PlayersInStatsRecords() As PlayersInStatsCollection
		Return New PlayersInStatsCollection().Where(PlayersInStats.Columns.PlayerID, Id).Load()
	End Function
		
	''' <summary>
	''' Same pattern as PlayersInStatsRecords, against PlayersInTeams by PlayerID.
	''' </summary>
	Public Function PlayersInTeamsRecords() As PlayersInTeamsCollection
		Return New PlayersInTeamsCollection().Where(PlayersInTeams.Columns.PlayerID, Id).Load()
	End Function
		
	#End Region	

       ''' <summary>
       ''' Inserts a record, can be used with the Object Data Source
       ''' </summary>
       Public Shared Sub Insert(varMemKey As Guid)
           ' The constructor marks the record new, so Save inserts a row.
           Dim item As New Players()

           item.MemKey = varMemKey

           If Not System.Web.HttpContext.Current Is Nothing Then
               item.Save(System.Web.HttpContext.Current.User.Identity.Name)
           Else
               item.Save(System.Threading.Thread.CurrentPrincipal.Identity.Name)
           End If
       End Sub

       ''' <summary>
       ''' Updates a record, can be used with the Object Data Source
       ''' </summary>
       Public Shared Sub Update(varId As Integer, varMemKey As Guid)
           Dim item As New Players()

           item.Id = varId

           item.MemKey = varMemKey

           ' Clearing IsNew makes Save update the row with varId; MemKey is overwritten without
           ' the row being read first.
           item.IsNew = False
           If Not System.Web.HttpContext.Current Is Nothing Then
               item.Save(System.Web.HttpContext.Current.User.Identity.Name)
           Else
               item.Save(System.Threading.Thread.CurrentPrincipal.Identity.Name)
           End If
       End Sub

End Class
