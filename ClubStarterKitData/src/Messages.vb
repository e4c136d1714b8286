' Maps the dbo.Messages table onto a SubSonic active record. A shared, lazily built schema
' describes its eight columns, and typed properties read and write those columns by name. Every
' constructor first makes sure the schema exists, then either marks the record new or loads it by
' key or by a column value. The Threads property resolves the message's thread with a fetch on
' each read. The shared Insert and Update fill a fresh record from their arguments and save it
' under the web request's user or the thread principal.
Imports System
Imports System.Xml.Serialization
Imports SubSonic
Imports SubSonic.Utilities

''' <summary>
''' Table: Messages
''' Primary Key: Id
''' </summary>

<Serializable()> _
Public Class Messages
	Inherits ActiveRecord(Of Messages)
	#Region ".ctors and Default Settings"
       ''' <summary>
       ''' Applies column defaults and marks the record new, so Save inserts rather than updates.
       ''' </summary>
       Public Sub New()
           SetSQLProps()
           InitSetDefaults()
           MarkNew()
       End Sub

       ''' <summary>
       ''' When useDatabaseDefaults is True, ForceDefaults runs in place of SetDefaults; when False,
       ''' neither runs, so no defaults are applied.
       ''' </summary>
       Public Sub New(ByVal useDatabaseDefaults As Boolean)
           SetSQLProps()
           If useDatabaseDefaults Then
               ForceDefaults
           End If
           MarkNew()
       End Sub

	''' <summary>
	''' Loads the row whose primary key, id, equals keyID.
	''' </summary>
	Public Sub New(ByVal keyID as Object)
           SetSQLProps()
		InitSetDefaults()
		LoadByKey( keyID )
	End Sub

	''' <summary>
	''' Loads by matching a column to a value, e.g. New Messages(Messages.Columns.Threadid, 5) loads
	''' a row whose threadid is 5.
	''' </summary>
	Public Sub New(ByVal columnName as String, ByVal columnValue as Object)
           SetSQLProps()
		InitSetDefaults()
		LoadByParam(columnName,columnValue)
	End Sub

	Private Sub InitSetDefaults()
		SetDefaults()
	End Sub

       ''' <summary>
       ''' Every constructor calls this first, so building any Messages record also builds the
       ''' shared schema.
       ''' </summary>
       Protected Shared Sub SetSQLProps()
           GetTableSchema()
       End Sub
	#End Region

	#Region "Schema and Query Accessor"
	Public Shared ReadOnly Property Schema() As TableSchema.Table
		Get
			' Lets callers such as CreateQuery use the schema before any record has been
			' constructed.
			If BaseSchema Is Nothing Then
	            SetSQLProps()
			End If
			Return BaseSchema
		End Get
	End Property

	Private Shared sub GetTableSchema()
	    ' Guarded so the column list is built and registered only once; later calls do nothing.
	    If(Not IsSchemaInitialized)Then
			Dim schema as TableSchema.Table
               ' Bound to the ClubStarterKitData provider; the registration below uses the same
               ' provider name, so the two must change together.
               schema = New TableSchema.Table("Messages", TableType.Table, DataService.GetInstance("ClubStarterKitData"))
	        schema.Columns = new TableSchema.TableColumnCollection()
			schema.SchemaName = "dbo"
			'columns
			Dim colvarId as TableSchema.TableColumn
			colvarId = New TableSchema.TableColumn(schema)
			colvarId.ColumnName = "id"
			colvarId.DataType = DbType.Int32
			colvarId.MaxLength = 0
			' Identity primary key assigned by the database, which is why Insert never sets Id.
			colvarId.AutoIncrement = True
			colvarId.IsNullable = false
			colvarId.IsPrimaryKey = true
			colvarId.IsForeignKey = false
			colvarId.IsReadOnly = false
			schema.Columns.Add(colvarId)
			
			Dim colvarMemberid as TableSchema.TableColumn
			colvarMemberid = New TableSchema.TableColumn(schema)
			colvarMemberid.ColumnName = "memberid"
			colvarMemberid.DataType = DbType.Guid
			colvarMemberid.MaxLength = 0
			colvarMemberid.AutoIncrement = False
			colvarMemberid.IsNullable = False
			colvarMemberid.IsPrimaryKey = False
			colvarMemberid.IsForeignKey = False
			colvarMemberid.IsReadOnly = False
			schema.Columns.Add(colvarMemberid)
			
			Dim colvarPostdate as TableSchema.TableColumn
			colvarPostdate = New TableSchema.TableColumn(schema)
			colvarPostdate.ColumnName = "postdate"
			colvarPostdate.DataType = DbType.DateTime
			colvarPostdate.MaxLength = 0
			colvarPostdate.AutoIncrement = False
			colvarPostdate.IsNullable = False
			colvarPostdate.IsPrimaryKey = False
			colvarPostdate.IsForeignKey = False
			colvarPostdate.IsReadOnly = False
			' DefaultSetting records the column's SQL default expression; postdate defaults to the
			' database's current time.
			colvarPostdate.DefaultSetting = "(getdate())"
			schema.Columns.Add(colvarPostdate)
			
			Dim colvarSubject as TableSchema.TableColumn
			colvarSubject = New TableSchema.TableColumn(schema)
			colvarSubject.ColumnName = "subject"
			colvarSubject.DataType = DbType.String
			colvarSubject.MaxLength = 255
			colvarSubject.AutoIncrement = False
			colvarSubject.IsNullable = False
			colvarSubject.IsPrimaryKey = False
			colvarSubject.IsForeignKey = False
			colvarSubject.IsReadOnly = False
			colvarSubject.DefaultSetting = "('No Subject')"
			schema.Columns.Add(colvarSubject)
			
			Dim colvarBody as TableSchema.TableColumn
			colvarBody = New TableSchema.TableColumn(schema)
			colvarBody.ColumnName = "body"
			colvarBody.DataType = DbType.String
			' Body is the only nullable column and has by far the largest maximum length, while
			' subject is capped at 255 characters.
			colvarBody.MaxLength = 1073741823
			colvarBody.AutoIncrement = False
			colvarBody.IsNullable = True
			colvarBody.IsPrimaryKey = False
			colvarBody.IsForeignKey = False
			colvarBody.IsReadOnly = False
			schema.Columns.Add(colvarBody)
			
			Dim colvarThreadid as TableSchema.TableColumn
			colvarThreadid = New TableSchema.TableColumn(schema)
			colvarThreadid.ColumnName = "threadid"
			colvarThreadid.DataType = DbType.Int32
			colvarThreadid.MaxLength = 0
			colvarThreadid.AutoIncrement = False
			colvarThreadid.IsNullable = False
			colvarThreadid.IsPrimaryKey = False
			' threadid is the only column flagged as a foreign key, pointing at Threads; the
			' Threads property follows it.
			colvarThreadid.IsForeignKey = True
			colvarThreadid.IsReadOnly = False
			colvarThreadid.ForeignKeyTableName = "Threads"
			schema.Columns.Add(colvarThreadid)
			
			Dim colvarParentmsgid as TableSchema.TableColumn
			colvarParentmsgid = New TableSchema.TableColumn(schema)
			colvarParentmsgid.ColumnName = "parentmsgid"
			colvarParentmsgid.DataType = DbType.Int32
			colvarParentmsgid.MaxLength = 0
			colvarParentmsgid.AutoIncrement = False
			colvarParentmsgid.IsNullable = False
			colvarParentmsgid.IsPrimaryKey = False
			colvarParentmsgid.IsForeignKey = False
			colvarParentmsgid.IsReadOnly = False
			' parentmsgid is not nullable and defaults to 0 in the database.
			colvarParentmsgid.DefaultSetting = "((0))"
			schema.Columns.Add(colvarParentmsgid)
			
			Dim colvarAnswer as TableSchema.TableColumn
			colvarAnswer = New TableSchema.TableColumn(schema)
			colvarAnswer.ColumnName = "answer"
			colvarAnswer.DataType = DbType.Boolean
			colvarAnswer.MaxLength = 0
			colvarAnswer.AutoIncrement = False
			colvarAnswer.IsNullable = False
			colvarAnswer.IsPrimaryKey = False
			colvarAnswer.IsForeignKey = False
			colvarAnswer.IsReadOnly = False
			schema.Columns.Add(colvarAnswer)
			
               ' BaseSchema is assigned before registration, so the Schema property returns this
               ' finished table from here on.
               BaseSchema = schema
			'add this schema to the provider
			'so we can query it later
			DataService.Providers("ClubStarterKitData").AddSchema("Messages",schema)
		End If
	End Sub
	#End Region

	#Region "Query Accessor"
	Public Shared Function CreateQuery() As Query
		' Returns a new unfiltered Query over this table on each call.
		Return New Query(Schema)
	End Function
	#End Region
	
	#Region "Columns Struct"
	Public Structure Columns
		''' <summary>
		''' A VB structure must declare an instance member; x exists only for that, and the shared
		''' fields carry the column names.
		''' </summary>
		Dim x As Integer
		''' <summary>
		''' These strings must match the ColumnName values in GetTableSchema exactly, since callers
		''' use them as keys in Where filters.
		''' </summary>
		Public Shared Id As String = "id"
		Public Shared Memberid As String = "memberid"
		Public Shared Postdate As String = "postdate"
		Public Shared Subject As String = "subject"
		Public Shared Body As String = "body"
		Public Shared Threadid As String = "threadid"
		Public Shared Parentmsgid As String = "parentmsgid"
		Public Shared Answer As String = "answer"
	End Structure
	#End Region
	
	#Region "Props"
 		<XmlAttribute("Id")> _
	Public Property Id As Integer 
		Get 
			' Each property reads and writes the record's column values by name, so its string
			' must match the schema's ColumnName.
			Return GetColumnValue(Of Integer)("id")
		End Get 
		Set (value As Integer)
			SetColumnValue("id", value)
		End set 
	End Property
  		
	<XmlAttribute("Memberid")> _
	Public Property Memberid As Guid 
		Get 
			Return GetColumnValue(Of Guid)("memberid")
		End Get 
		Set (value As Guid)
			SetColumnValue("memberid", value)
		End set 
	End Property
  		
	<XmlAttribute("Postdate")> _
	Public Property Postdate As DateTime 
		Get 
			Return GetColumnValue(Of DateTime)("postdate")
		End Get 
		Set (value As DateTime)
			SetColumnValue("postdate", value)
		End set 
	End Property
  		
	<XmlAttribute("Subject")> _
	Public Property Subject As String 
		Get 
			Return GetColumnValue(Of String)("subject")
		End Get 
		Set (value As String)
			SetColumnValue("subject", value)
		End set 
	End Property
  		
	<XmlAttribute("Body")> _
	Public Property Body As String 
		Get 
			Return GetColumnValue(Of String)("body")
		End Get 
		Set (value As String)
			SetColumnValue("body", value)
		End set 
	End Property
  		
	<XmlAttribute("Threadid")> _
	Public Property Threadid As Integer 
		Get 
			Return GetColumnValue(Of Integer)("threadid")
		End Get 
		Set (value As Integer)
			SetColumnValue("threadid", value)
		End set 
	End Property
  		
	<XmlAttribute("Parentmsgid")> _
	Public Property Parentmsgid As Integer 
		Get 
			Return GetColumnValue(Of Integer)("parentmsgid")
		End Get 
		Set (value As Integer)
			SetColumnValue("parentmsgid", value)
		End set 
	End Property
  		
	<XmlAttribute("Answer")> _
	Public Property Answer As Boolean 
		Get 
			Return GetColumnValue(Of Boolean)("answer")
		End Get 
		Set (value As Boolean)
			SetColumnValue("answer", value)
		End set 
	End Property
  	
	#End Region
	
	#Region "ForeignKey Properties"

	''' <summary>
	''' Get runs a fetch by Threadid on every read, so keep the result when it is needed more than
	''' once.
	''' </summary>
	Public Property Threads() As Threads
	Get
		Return ActiveRecord(Of Threads).FetchByID(Threadid)
	End Get
	Set
		' Only the given record's Threadid is copied into the threadid column; assigning Nothing
		' throws a NullReferenceException.
		SetColumnValue("threadid", value.Threadid)
	End Set
	End Property
		
	#End Region	

       ''' <summary>
       ''' Inserts a record, can be used with the Object Data Source
       ''' </summary>
       Public Shared Sub Insert(varMemberid As Guid, varPostdate As DateTime, varSubject As String, varBody As String, varThreadid As Integer, varParentmsgid As Integer, varAnswer As Boolean)
           ' The new record is marked new by its constructor, so Save inserts; Id is left for the
           ' database to assign.
           Dim item As New Messages()

           item.Memberid = varMemberid

           item.Postdate = varPostdate

           item.Subject = varSubject

           item.Body = varBody

           item.Threadid = varThreadid

           item.Parentmsgid = varParentmsgid

           item.Answer = varAnswer

           ' The name passed to Save comes from the request's user inside a web request, otherwise
           ' from the thread's current principal.
           If Not System.Web.HttpContext.Current Is Nothing Then
               item.Save(System.Web.HttpContext.Current.User.Identity.Name)
           Else
               item.Save(System.Threading.Thread.CurrentPrincipal.Identity.Name)
           End If
       End Sub

       ''' <summary>
       ''' Updates a record, can be used with the Object Data Source
       ''' </summary>
       Public Shared Sub Update(varId As Integer, varMemberid As Guid, varPostdate As DateTime, varSubject As String, varBody As String, varThreadid As Integer, varParentmsgid As Integer, varAnswer As Boolean)
           ' The row is never read; every column is overwritten with the arguments.
           Dim item As New Messages()

           item.Id = varId

           item.Memberid = varMemberid

           item.Postdate = varPostdate

           item.Subject = varSubject

           item.Body = varBody

           item.Threadid = varThreadid

           item.Parentmsgid = varParentmsgid

           item.Answer = varAnswer

           ' Clearing IsNew makes Save update the row with varId instead of inserting a new one.
           item.IsNew = False
           If Not System.Web.HttpContext.Current Is Nothing Then
               item.Save(System.Web.HttpContext.Current.User.Identity.Name)
           Else
               item.Save(System.Threading.Thread.CurrentPrincipal.Identity.Name)
           End If
       End Sub

End Class
