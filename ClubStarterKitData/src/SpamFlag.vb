' Maps the dbo SpamFlag table of the ClubStarterKitData provider onto an active-record object
' whose typed properties read and write named column values. Every constructor first makes sure
' the shared table schema is built and registered. It then either starts a new record or loads an
' existing row by key or by a column match. The shared Insert and Update helpers build a record
' from loose arguments and save it under the current web or thread user's name. The Columns
' structure holds the column names as strings for building queries.
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Xml.Serialization

Imports SubSonic
Imports SubSonic.Utilities

   ''' <summary>
   ''' Table: SpamFlag
   ''' Primary Key: ID
   ''' </summary>
<Serializable()> _
Public Class SpamFlag
	Inherits ActiveRecord(Of SpamFlag)
	#Region ".ctors and Default Settings"
	
	''' <summary>
	''' Starts an unsaved record: the schema must exist before SetDefaults can fill column values,
	''' and MarkNew makes the next Save an insert.
	''' </summary>
	Public Sub New()
		SetSQLProps()
		InitSetDefaults()
		MarkNew()
	End Sub
	
	''' <summary>
	''' Same as the default constructor, except that defaults are applied only when asked, and then
	''' through ForceDefaults rather than SetDefaults; with False no defaults are set at all.
	''' </summary>
	Public Sub New(ByVal useDatabaseDefaults As Boolean)
		SetSQLProps()
		If useDatabaseDefaults Then
			ForceDefaults()
		End If
		MarkNew()
	End Sub
	
	''' <summary>
	''' Loads the row whose primary key ID equals keyID; defaults are set first and then overwritten
	''' by the loaded values.
	''' </summary>
	Public Sub New(ByVal keyID As Object)
		SetSQLProps()
		InitSetDefaults()
		LoadByKey(keyID)
	End Sub
	
	''' <summary>
	''' Loads by matching one named column, such as Columns.MessageID, against a value.
	''' </summary>
	Public Sub New(ByVal columnName As String, ByVal columnValue As Object)
		SetSQLProps()
		InitSetDefaults()
		LoadByParam(columnName,columnValue)
	End Sub
	
	Private Sub InitSetDefaults()
		SetDefaults()
	End Sub
	
	''' <summary>
	''' Shared so the Schema property can call it without an instance; it only forwards to
	''' GetTableSchema.
	''' </summary>
	Protected Shared Sub SetSQLProps()
		GetTableSchema()
	End Sub
	
	#End Region
	
	#Region "Schema accessor"
	''' <summary>
	''' Builds the schema lazily on first access, so CreateQuery works even before any SpamFlag has
	''' been constructed.
	''' </summary>
	Public Shared ReadOnly Property Schema() As TableSchema.Table
		Get
			If BaseSchema Is Nothing Then
				SetSQLProps
			End If
			Return BaseSchema
		End Get
	End Property
	
	Private Shared Sub GetTableSchema()
		' The IsSchemaInitialized guard means the schema is built once; later calls reuse
		' BaseSchema and do not register it with the provider again.
		If Not IsSchemaInitialized Then
			'Schema declaration
			Dim schema As TableSchema.Table = New TableSchema.Table("SpamFlag", TableType.Table, DataService.GetInstance("ClubStarterKitData"))
			schema.Columns = New TableSchema.TableColumnCollection()
			schema.SchemaName = "dbo"
			'columns
			
			Dim colvarId As TableSchema.TableColumn = New TableSchema.TableColumn(schema)
			colvarId.ColumnName = "ID"
			colvarId.DataType = DbType.Int32
			colvarId.MaxLength = 0
			' ID is the auto-increment primary key, so Insert leaves it unset and the database
			' assigns it.
			colvarId.AutoIncrement = true
			colvarId.IsNullable = false
			colvarId.IsPrimaryKey = true
			colvarId.IsForeignKey = false
			colvarId.IsReadOnly = false
			
			schema.Columns.Add(colvarId)
			
			Dim colvarMessageID As TableSchema.TableColumn = New TableSchema.TableColumn(schema)
			colvarMessageID.ColumnName = "MessageID"
			colvarMessageID.DataType = DbType.Int32
			colvarMessageID.MaxLength = 0
			colvarMessageID.AutoIncrement = false
			colvarMessageID.IsNullable = false
			colvarMessageID.IsPrimaryKey = false
			colvarMessageID.IsForeignKey = false
			colvarMessageID.IsReadOnly = false
			
			schema.Columns.Add(colvarMessageID)
			
			Dim colvarReporterKey As TableSchema.TableColumn = New TableSchema.TableColumn(schema)
			colvarReporterKey.ColumnName = "ReporterKey"
			colvarReporterKey.DataType = DbType.Guid
			colvarReporterKey.MaxLength = 0
			colvarReporterKey.AutoIncrement = false
			colvarReporterKey.IsNullable = false
			colvarReporterKey.IsPrimaryKey = false
			colvarReporterKey.IsForeignKey = false
			colvarReporterKey.IsReadOnly = false
			
			schema.Columns.Add(colvarReporterKey)
			
			Dim colvarModeratorKey As TableSchema.TableColumn = New TableSchema.TableColumn(schema)
			colvarModeratorKey.ColumnName = "ModeratorKey"
			colvarModeratorKey.DataType = DbType.Guid
			colvarModeratorKey.MaxLength = 0
			colvarModeratorKey.AutoIncrement = false
			colvarModeratorKey.IsNullable = false
			colvarModeratorKey.IsPrimaryKey = false
			colvarModeratorKey.IsForeignKey = false
			colvarModeratorKey.IsReadOnly = false
			
			schema.Columns.Add(colvarModeratorKey)
			
			Dim colvarReason As TableSchema.TableColumn = New TableSchema.TableColumn(schema)
			colvarReason.ColumnName = "Reason"
			colvarReason.DataType = DbType.String
			colvarReason.MaxLength = -1
			colvarReason.AutoIncrement = false
			' Reason is the only column allowed to be null; every other column must carry a value
			' when saved.
			colvarReason.IsNullable = true
			colvarReason.IsPrimaryKey = false
			colvarReason.IsForeignKey = false
			colvarReason.IsReadOnly = false
			
			schema.Columns.Add(colvarReason)
			
			Dim colvarIsResolved As TableSchema.TableColumn = New TableSchema.TableColumn(schema)
			colvarIsResolved.ColumnName = "IsResolved"
			colvarIsResolved.DataType = DbType.Boolean
			colvarIsResolved.MaxLength = 0
			colvarIsResolved.AutoIncrement = false
			colvarIsResolved.IsNullable = false
			colvarIsResolved.IsPrimaryKey = false
			colvarIsResolved.IsForeignKey = false
			colvarIsResolved.IsReadOnly = false
			
			schema.Columns.Add(colvarIsResolved)
			
			BaseSchema = schema
			' Publishes the built schema to the named provider as well as caching it in
			' BaseSchema.
			DataService.Providers("ClubStarterKitData").AddSchema("SpamFlag",schema)
		End If
	End Sub
	#End Region
	
	#Region "Query Accessor"
	Public Shared Function CreateQuery() As Query
		Return New Query(Schema)
	End Function
	#End Region
	
	#Region "Props"
	
	<XmlAttribute("Id")> _
	Public Property Id() As Integer
		Get
			' Values are looked up by name, so each string must match a ColumnName in the schema
			' exactly.
			Return GetColumnValue(Of Integer)("ID")
		End Get
		Set
			SetColumnValue("ID", value)
		End Set
	End Property
	
	<XmlAttribute("MessageID")> _
	Public Property MessageID() As Integer
		Get
			Return GetColumnValue(Of Integer)("MessageID")
		End Get
		Set
			SetColumnValue("MessageID", value)
		End Set
	End Property
	
	<XmlAttribute("ReporterKey")> _
	Public Property ReporterKey() As Guid
		Get
			Return GetColumnValue(Of Guid)("ReporterKey")
		End Get
		Set
			SetColumnValue("ReporterKey", value)
		End Set
	End Property
	
	<XmlAttribute("ModeratorKey")> _
	Public Property ModeratorKey() As Guid
		Get
			Return GetColumnValue(Of Guid)("ModeratorKey")
		End Get
		Set
			SetColumnValue("ModeratorKey", value)
		End Set
	End Property
	
	<XmlAttribute("Reason")> _
	Public Property Reason() As String
		Get
			Return GetColumnValue(Of String)("Reason")
		End Get
		Set
			SetColumnValue("Reason", value)
		End Set
	End Property
	
	<XmlAttribute("IsResolved")> _
	Public Property IsResolved() As Boolean
		Get
			Return GetColumnValue(Of Boolean)("IsResolved")
		End Get
		Set
			SetColumnValue("IsResolved", value)
		End Set
	End Property
	
	#End Region
	
	#Region "ObjectDataSource support"
	
	''' <summary>
	''' Creates and saves a new row in one call; Id is not set because the database generates it.
	''' </summary>
	Public Shared Sub Insert(ByVal varMessageID As Integer, ByVal varReporterKey As Guid, ByVal varModeratorKey As Guid, ByVal varReason As String, ByVal varIsResolved As Boolean)
		Dim item As SpamFlag = New SpamFlag()
		
		item.MessageID = varMessageID
		
		item.ReporterKey = varReporterKey
		
		item.ModeratorKey = varModeratorKey
		
		item.Reason = varReason
		
		item.IsResolved = varIsResolved
		
		' Outside a web request there is no HttpContext, so the thread principal's name is passed
		' to Save instead.
		If Not System.Web.HttpContext.Current Is Nothing Then
			item.Save(System.Web.HttpContext.Current.User.Identity.Name)
		Else
			item.Save(System.Threading.Thread.CurrentPrincipal.Identity.Name)
		End If
	End Sub
	
	''' <summary>
	''' Writes every column of an existing row without loading it first, so fields the caller did
	''' not mean to change are still overwritten by the arguments.
	''' </summary>
	Public Shared Sub Update(ByVal varId As Integer, ByVal varMessageID As Integer, ByVal varReporterKey As Guid, ByVal varModeratorKey As Guid, ByVal varReason As String, ByVal varIsResolved As Boolean)
		Dim item As SpamFlag = New SpamFlag()
		
		item.Id = varId
		
		item.MessageID = varMessageID
		
		item.ReporterKey = varReporterKey
		
		item.ModeratorKey = varModeratorKey
		
		item.Reason = varReason
		
		item.IsResolved = varIsResolved
		
		' Clearing IsNew turns Save into an update keyed by Id; left True, Save would insert a new
		' row instead.
		item.IsNew = False
		If Not System.Web.HttpContext.Current Is Nothing Then
			item.Save(System.Web.HttpContext.Current.User.Identity.Name)
		Else
			item.Save(System.Threading.Thread.CurrentPrincipal.Identity.Name)
		End If
	End Sub
	
	#End Region
	
	#Region "Constants Struct"
		
	Public Structure Columns
		''' <summary>
		''' A VB structure must declare at least one instance member, so this field lets the
		''' structure otherwise hold only shared name constants.
		''' </summary>
		Public x As Integer
		Public Shared Id As String = "ID"
		Public Shared MessageID As String = "MessageID"
		Public Shared ReporterKey As String = "ReporterKey"
		Public Shared ModeratorKey As String = "ModeratorKey"
		Public Shared Reason As String = "Reason"
		Public Shared IsResolved As String = "IsResolved"
	End Structure
	#End Region
	
   #Region "Typed Columns"
   #End Region
	#Region "Update PK Collections"
	
	#End Region
	
	#Region "Deep Save"
	
	#End Region
End Class
