' Maps the Games table onto a SubSonic ActiveRecord, with each match between two Teams rows
' carrying a date, two text scores, an optional news id and a completion flag. Every constructor
' first calls SetSQLProps, which builds the column schema once and registers it with the
' "ClubStarterKitData" provider, so Schema, CreateQuery and the typed properties all read column
' names from that shared table. The shared Insert and Update methods and GamesController's
' data-source methods each build a fresh Games, copy every column in, and call Save with the
' current user's name. Update marks the object as not new, so Save writes an update rather than an
' insert.
Imports SubSonic
Imports System.ComponentModel
Imports System.Xml.Serialization


''' <summary>
''' This is an ActiveRecord class which wraps the Games table.
''' </summary>
<Serializable()> _
Public Class Games
	Inherits ActiveRecord(Of Games)
	
	#Region ".ctors and Default Settings"
	
	''' <summary>
	''' Builds a blank record: the schema must exist before SetDefaults and MarkNew, so the schema
	''' is loaded first and the object is flagged new so Save inserts it.
	''' </summary>
	Public Sub New()
	  SetSQLProps()
	  InitSetDefaults()
	  MarkNew()
	End Sub
	
	''' <summary>
	''' Skips SetDefaults and calls ForceDefaults only when useDatabaseDefaults is True, so passing
	''' False leaves columns unset; the record is still marked new.
	''' </summary>
	Public Sub New(ByVal useDatabaseDefaults As Boolean)
		SetSQLProps()
		If useDatabaseDefaults
			ForceDefaults()
		End If
		MarkNew()
	End Sub

	''' <summary>
	''' Loads an existing row by primary key after defaults are applied, so values read from the row
	''' replace the defaults.
	''' </summary>
	Public Sub New(ByVal keyID As Object)
		SetSQLProps()
		InitSetDefaults()
		LoadByKey(keyID)
	End Sub
	
	''' <summary>
	''' Same as the key constructor but matches on any column; columnName should be one of the
	''' strings in Columns.
	''' </summary>
	Public Sub New(ByVal columnName As String, ByVal columnValue As Object)
		SetSQLProps()
		InitSetDefaults()
		LoadByParam(columnName, columnValue)
	End Sub
	
	Private Sub InitSetDefaults()
		SetDefaults()
	End Sub
	
	''' <summary>
	''' Shared so the Schema property can call it without an instance; every constructor runs it
	''' first.
	''' </summary>
	Protected Shared Sub SetSQLProps()
		GetTableSchema()
	End Sub
	
	#End Region
	
	#Region "Schema and Query Accessor"
	''' <summary>
	''' Lazily builds the schema when nothing has set BaseSchema yet, so shared callers such as
	''' CreateQuery and GamesController work before any Games is constructed.
	''' </summary>
	Public Shared ReadOnly Property Schema() As TableSchema.Table
		Get
	If BaseSchema Is Nothing
		SetSQLProps
	End If
		Return BaseSchema
		End Get
	End Property
	
	''' <summary>
	''' The IsSchemaInitialized guard makes repeat calls from every constructor cheap, since the
	''' table and its columns are built only while the schema is not yet initialized.
	''' </summary>
	Private Shared Sub GetTableSchema()
		If Not IsSchemaInitialized
		'Schema declaration
		Dim schemaTable As New TableSchema.Table("Games", TableType.Table, DataService.GetInstance("ClubStarterKitData"))
		schemaTable.Columns = New TableSchema.TableColumnCollection()
		schemaTable.SchemaName = "dbo"
		'columns
		
		Dim colvarId As New TableSchema.TableColumn(schemaTable)
		colvarId.ColumnName = "id"
		colvarId.DataType = DbType.Int32
		colvarId.MaxLength = 0
		' Auto-increment primary key, which is why the Insert methods never assign Id and only
		' Update sets it.
		colvarId.AutoIncrement = true
		colvarId.IsNullable = false
		colvarId.IsPrimaryKey = true
		colvarId.IsForeignKey = false
		colvarId.IsReadOnly = false
		
			schemaTable.Columns.Add(colvarId)
			
		Dim colvarTeam1id As New TableSchema.TableColumn(schemaTable)
		colvarTeam1id.ColumnName = "team1id"
		colvarTeam1id.DataType = DbType.Int32
		colvarTeam1id.MaxLength = 0
		colvarTeam1id.AutoIncrement = false
		colvarTeam1id.IsNullable = false
		colvarTeam1id.IsPrimaryKey = false
		colvarTeam1id.IsForeignKey = true
		colvarTeam1id.IsReadOnly = false
		
		' Both team1id and team2id point at Teams, so a game links two rows of the same table; the
		' Teams and TeamsToTeam2id properties resolve them.
		colvarTeam1id.ForeignKeyTableName = "Teams"
			schemaTable.Columns.Add(colvarTeam1id)
			
		Dim colvarTeam2id As New TableSchema.TableColumn(schemaTable)
		colvarTeam2id.ColumnName = "team2id"
		colvarTeam2id.DataType = DbType.Int32
		colvarTeam2id.MaxLength = 0
		colvarTeam2id.AutoIncrement = false
		colvarTeam2id.IsNullable = false
		colvarTeam2id.IsPrimaryKey = false
		colvarTeam2id.IsForeignKey = true
		colvarTeam2id.IsReadOnly = false
		
		colvarTeam2id.ForeignKeyTableName = "Teams"
			schemaTable.Columns.Add(colvarTeam2id)
			
		Dim colvarDte As New TableSchema.TableColumn(schemaTable)
		colvarDte.ColumnName = "Dte"
		colvarDte.DataType = DbType.DateTime
		colvarDte.MaxLength = 0
		colvarDte.AutoIncrement = false
		colvarDte.IsNullable = false
		colvarDte.IsPrimaryKey = false
		colvarDte.IsForeignKey = false
		colvarDte.IsReadOnly = false
		
			schemaTable.Columns.Add(colvarDte)
			
		Dim colvarTeam1score As New TableSchema.TableColumn(schemaTable)
		colvarTeam1score.ColumnName = "team1score"
		' Scores are stored as text up to 50 characters, not numbers, so any arithmetic on them
		' requires parsing.
		colvarTeam1score.DataType = DbType.String
		colvarTeam1score.MaxLength = 50
		colvarTeam1score.AutoIncrement = false
		colvarTeam1score.IsNullable = false
		colvarTeam1score.IsPrimaryKey = false
		colvarTeam1score.IsForeignKey = false
		colvarTeam1score.IsReadOnly = false
		
			schemaTable.Columns.Add(colvarTeam1score)
			
		Dim colvarTeam2score As New TableSchema.TableColumn(schemaTable)
		colvarTeam2score.ColumnName = "team2score"
		colvarTeam2score.DataType = DbType.String
		colvarTeam2score.MaxLength = 50
		colvarTeam2score.AutoIncrement = false
		colvarTeam2score.IsNullable = false
		colvarTeam2score.IsPrimaryKey = false
		colvarTeam2score.IsForeignKey = false
		colvarTeam2score.IsReadOnly = false
		
			schemaTable.Columns.Add(colvarTeam2score)
			
		Dim colvarNewsID As New TableSchema.TableColumn(schemaTable)
		colvarNewsID.ColumnName = "newsID"
		colvarNewsID.DataType = DbType.Int32
		colvarNewsID.MaxLength = 0
		colvarNewsID.AutoIncrement = false
		' newsID is the only nullable column here, which is why its property is Nullable(Of
		' Integer).
		colvarNewsID.IsNullable = true
		colvarNewsID.IsPrimaryKey = false
		colvarNewsID.IsForeignKey = false
		colvarNewsID.IsReadOnly = false
		
			schemaTable.Columns.Add(colvarNewsID)
			
		Dim colvarIsComplete As New TableSchema.TableColumn(schemaTable)
		colvarIsComplete.ColumnName = "IsComplete"
		colvarIsComplete.DataType = DbType.Boolean
		colvarIsComplete.MaxLength = 0
		colvarIsComplete.AutoIncrement = false
		colvarIsComplete.IsNullable = false
		colvarIsComplete.IsPrimaryKey = false
		colvarIsComplete.IsForeignKey = false
		colvarIsComplete.IsReadOnly = false
		
			schemaTable.Columns.Add(colvarIsComplete)
			
			' BaseSchema is set before registering with the provider so Schema returns this table
			' on every later call.
			BaseSchema = schemaTable
			'add this schema to the provider
			'so we can query it later
			DataService.Providers("ClubStarterKitData").AddSchema("Games",schemaTable)
		End If
	End Sub
	#End Region
	
	#Region "Query Accessor"
''' <summary>
''' Returns a Query bound to the Games schema, building it first through Schema if needed.
''' </summary>
Public Shared Function CreateQuery() As Query
	Return New Query(Schema)
End Function
#End Region

#Region "Props"
  
	<XmlAttribute("Id")> _
	Public Property Id() As Integer
	Get
		' The column strings in these accessors must match the ColumnName values above exactly,
		' including the lowercase "id".
		Return GetColumnValue(Of Integer)("id")
	End Get
	Set
		SetColumnValue("id", value)
	End Set
	End Property
	
	<XmlAttribute("Team1id")> _
	Public Property Team1id() As Integer
	Get
		Return GetColumnValue(Of Integer)("team1id")
	End Get
	Set
		SetColumnValue("team1id", value)
	End Set
	End Property
	
	<XmlAttribute("Team2id")> _
	Public Property Team2id() As Integer
	Get
		Return GetColumnValue(Of Integer)("team2id")
	End Get
	Set
		SetColumnValue("team2id", value)
	End Set
	End Property
	
	<XmlAttribute("Dte")> _
	Public Property Dte() As Date
	Get
		Return GetColumnValue(Of Date)("Dte")
	End Get
	Set
		SetColumnValue("Dte", value)
	End Set
	End Property
	
	<XmlAttribute("Team1score")> _
	Public Property Team1score() As String
	Get
		Return GetColumnValue(Of String)("team1score")
	End Get
	Set
		SetColumnValue("team1score", value)
	End Set
	End Property
	
	<XmlAttribute("Team2score")> _
	Public Property Team2score() As String
	Get
		Return GetColumnValue(Of String)("team2score")
	End Get
	Set
		SetColumnValue("team2score", value)
	End Set
	End Property
	
	<XmlAttribute("NewsID")> _
	Public Property NewsID() As System.Nullable(Of Integer)
	Get
		' Returns Nothing when the row's newsID is null rather than zero.
		Return GetColumnValue(Of System.Nullable(Of Integer))("newsID")
	End Get
	Set
		SetColumnValue("newsID", value)
	End Set
	End Property
	
	<XmlAttribute("IsComplete")> _
	Public Property IsComplete() As Boolean
	Get
		Return GetColumnValue(Of Boolean)("IsComplete")
	End Get
	Set
		SetColumnValue("IsComplete", value)
	End Set
	End Property
	
	
	#End Region
	
	#Region "Columns Struct"
	''' <summary>
	''' Column-name constants for use in Where clauses and LoadByParam, keeping query strings in
	''' step with the schema.
	''' </summary>
	Public Structure Columns
	 
	 ''' <summary>
	 ''' A Visual Basic structure needs at least one instance member, so this field exists only to
	 ''' let the structure compile.
	 ''' </summary>
	 Dim x As Integer
	 
		Public Shared Id As String = "id"
		Public Shared Team1id As String = "team1id"
		Public Shared Team2id As String = "team2id"
		Public Shared Dte As String = "Dte"
		Public Shared Team1score As String = "team1score"
		Public Shared Team2score As String = "team2score"
		Public Shared NewsID As String = "newsID"
		Public Shared IsComplete As String = "IsComplete"
		
	End Structure
	#End Region
	

	#Region "Foreign Keys"
	
       ''' <summary>
       ''' Returns a PlayersInStatsCollection ActiveList of PlayersInStats objects
       ''' </summary>
    Public Function PlayersInStatsRecords() As PlayersInStatsCollection
		' Queries PlayersInStats rows whose Gameid equals this game's Id; each call hits the
		' database again.
		Return New PlayersInStatsCollection().Where(PlayersInStats.Columns.Gameid, Id).Load
	End Function
       
       ''' <summary>
       ''' Gets or sets the Teams ActiveRecord object related to this Games
       ''' </summary>
       Public Property Teams() As Teams
           Get
               ' Fetches the Teams row for Team1id on every read, without caching.
               Return ActiveRecord(Of Teams).FetchByID(Me.Team1id)
           End Get
       	Set (value As Teams)
               ' Stores only the team's Id into team1id; value must not be Nothing or reading
               ' value.Id throws.
               SetColumnValue("team1id", value.Id)
       	End Set
       End Property
       
       ''' <summary>
       ''' Gets or sets the Teams ActiveRecord object related to this Games
       ''' </summary>
       Public Property TeamsToTeam2id() As Teams
           Get
               ' Same as Teams but follows team2id to the second team.
               Return ActiveRecord(Of Teams).FetchByID(Me.Team2id)
           End Get
       	Set (value As Teams)
               SetColumnValue("team2id", value.Id)
       	End Set
       End Property
       
	#End Region
	

#Region "ObjectDataSource support"


''' <summary>
''' Inserts a record, can be used with the Object Data Source
''' </summary>
Public Shared Sub Insert(varTeam1id as Integer,varTeam2id as Integer,varDte as Date,varTeam1score as String,varTeam2score as String,varNewsID as System.Nullable(Of Integer),varIsComplete as Boolean)
	' A new Games is marked new, so Save inserts it and the database assigns the auto-increment
	' id.
	Dim item As New Games()
	
	item.Team1id = varTeam1id
	
	item.Team2id = varTeam2id
	
	item.Dte = varDte
	
	item.Team1score = varTeam1score
	
	item.Team2score = varTeam2score
	
	item.NewsID = varNewsID
	
	item.IsComplete = varIsComplete
	

	' Uses the web request's user name when running under ASP.NET, otherwise the thread
	' principal's name, as the name passed to Save.
	If System.Web.HttpContext.Current IsNot Nothing Then
           item.Save(System.Web.HttpContext.Current.User.Identity.Name)
       Else
           item.Save(System.Threading.Thread.CurrentPrincipal.Identity.Name)
       End If
End Sub

''' <summary>
''' Updates a record, can be used with the Object Data Source
''' </summary>
Public Shared Sub Update(varId as Integer,varTeam1id as Integer,varTeam2id as Integer,varDte as Date,varTeam1score as String,varTeam2score as String,varNewsID as System.Nullable(Of Integer),varIsComplete as Boolean)
	Dim item As New Games()
	
	item.Id = varId
	
	item.Team1id = varTeam1id
	
	item.Team2id = varTeam2id
	
	item.Dte = varDte
	
	item.Team1score = varTeam1score
	
	item.Team2score = varTeam2score
	
	item.NewsID = varNewsID
	
	item.IsComplete = varIsComplete
	
	' Setting IsNew to False makes Save update the row with id varId; every column is overwritten,
	' so callers must pass current values for fields they do not change.
	item.IsNew = False

    If System.Web.HttpContext.Current IsNot Nothing Then
		item.Save(System.Web.HttpContext.Current.User.Identity.Name)
	Else
        item.Save(System.Threading.Thread.CurrentPrincipal.Identity.Name)
    End If
End Sub

   #End Region


End Class

''' <summary>
''' Controller class for Games
''' </summary>
<System.ComponentModel.DataObject()> _
Public Class GamesController

	' Preload our schema..
	Dim thisSchemaLoad As Games = New Games()
    ''' <summary>
    ''' Caches the user name for this controller's lifetime once a non-empty value is found.
    ''' </summary>
    Private strUserName As String = String.Empty
       Protected ReadOnly Property UserName() As String
           Get
               ' An empty cached name is looked up again on each read, so an anonymous user with
               ' an empty name is never cached.
               If strUserName.Length = 0 Then 
                   If System.Web.HttpContext.Current IsNot Nothing Then
                       strUserName = System.Web.HttpContext.Current.User.Identity.Name
                   Else
                       strUserName = System.Threading.Thread.CurrentPrincipal.Identity.Name
                   End If
               End If
               Return strUserName
           End Get
       End Property
   
   	
       <DataObjectMethod(DataObjectMethodType.Select , True)> _
	Public Function FetchAll() As GamesCollection
	    ' Loads every Games row; LoadAndCloseReader closes the reader after filling the
	    ' collection.
	    Dim coll As New GamesCollection()
		Dim qry As New Query(Games.Schema)
		coll.LoadAndCloseReader(qry.ExecuteReader())
		Return coll
	End Function
	
	<DataObjectMethod(DataObjectMethodType.Select , True)> _
	Public Function FetchByID(Id as Object) As GamesCollection
		' Returns a collection rather than a single record, empty when no row has that id.
		Dim coll As GamesCollection = New GamesCollection().Where("id", Id).Load
		Return coll  
	End Function
	
	<DataObjectMethod(DataObjectMethodType.Select , True)> _
	Public Function FetchByQuery(qry As Query) As GamesCollection
		Dim coll As New GamesCollection()
		coll.LoadAndCloseReader( qry.ExecuteReader() )
		Return coll
	End Function
	
	<DataObjectMethod(DataObjectMethodType.Delete , True)> _
	Public Function Delete(Id as Object) As Boolean
		' True only when the returned count is exactly 1; 0 for a missing id gives False.
		Return (Games.Delete(Id) = 1)
	End Function
	
	<DataObjectMethod(DataObjectMethodType.Delete , False)> _
	Public Function Destroy(Id as Object) As Boolean
		Return (Games.Destroy(Id) = 1)
	End Function
			
	<DataObjectMethod(DataObjectMethodType.Insert , True)> _
	Public Sub Insert(Team1id as Integer,Team2id as Integer,Dte as Date,Team1score as String,Team2score as String,NewsID as System.Nullable(Of Integer),IsComplete as Boolean)

		' Like the shared Insert, but saves under the controller's cached UserName.
		Dim item As New Games()
		
			item.Team1id = Team1id
			
			item.Team2id = Team2id
			
			item.Dte = Dte
			
			item.Team1score = Team1score
			
			item.Team2score = Team2score
			
			item.NewsID = NewsID
			
			item.IsComplete = IsComplete
			
	    item.Save(UserName)
	End Sub
	
	<DataObjectMethod(DataObjectMethodType.Update , True)> _
	Public Sub Update(Id as Integer,Team1id as Integer,Team2id as Integer,Dte as Date,Team1score as String,Team2score as String,NewsID as System.Nullable(Of Integer),IsComplete as Boolean)
		Dim item As New Games()
		
			item.Id = Id
			
			item.Team1id = Team1id
			
			item.Team2id = Team2id
			
			item.Dte = Dte
			
			item.Team1score = Team1score
			
			item.Team2score = Team2score
			
			item.NewsID = NewsID
			
			item.IsComplete = IsComplete
			
		' MarkOld plays the role of IsNew = False in the shared Update, making Save issue an
		' update for Id.
		item.MarkOld()
		item.Save(UserName)
	End Sub
	
	
End Class
