' Maps the BlogPosts table to a SubSonic ActiveRecord class and a typed list class. Each row has
' an auto-numbered postid, a title, the post text, a post date and the author's member Guid. Every
' constructor and the Schema property first run GetTableSchema. That method describes the five
' columns once and registers them with the ClubStarterKitData provider, so later loads, queries
' and saves can resolve the table. Column properties move values through the base class by column
' name. The shared Insert and Update helpers build a fresh record and call Save with the current
' user's name, taken from the web request or, outside one, from the thread principal.
Imports System
Imports SubSonic
Imports SubSonic.Utilities
Imports System.ComponentModel
Imports System.Web
Imports System.Xml.Serialization

''' <summary>
''' Strongly-typed collection for the BlogPosts class.
''' </summary>
<Serializable()> _
Public Class BlogPostsCollection
	Inherits ActiveList(Of BlogPosts, BlogPostsCollection)
End Class


''' <summary>
''' This is an ActiveRecord class which wraps the BlogPosts table.
''' </summary>
<Serializable()> _
Public Class BlogPosts
	Inherits ActiveRecord(Of BlogPosts)
	#Region ".ctors and Default Settings"
	
	''' <summary>
	''' SetSQLProps comes first because defaults and loads work from the table description it
	''' builds. MarkNew makes the next Save an insert.
	''' </summary>
	Public Sub New()
		SetSQLProps
		InitSetDefaults
		MarkNew
	End Sub
	
	''' <summary>
	''' When useDatabaseDefaults is False, neither SetDefaults nor ForceDefaults runs, but the
	''' record is still marked new.
	''' </summary>
	Public Sub New(ByVal useDatabaseDefaults As Boolean)
		SetSQLProps
		if useDatabaseDefaults then
			ForceDefaults
		end if
		MarkNew
	End Sub
	
	
	''' <summary>
	''' Fills the record from the post whose postid equals keyID. Values read by the load replace
	''' the defaults set just before.
	''' </summary>
	Public Sub New(ByVal keyID As Object)
		SetSQLProps
		InitSetDefaults
		LoadByKey(keyID)
	End Sub
	
	''' <summary>
	''' Loads through any column, for example New BlogPosts("memid", someGuid) passes the author
	''' column to LoadByParam.
	''' </summary>
	Public Sub New(ByVal columnName As String, ByVal columnValue As Object)
		SetSQLProps
		InitSetDefaults
		LoadByParam(columnName,columnValue)
	End Sub
	
	Private Sub InitSetDefaults()
		SetDefaults
	End Sub
	
	Protected Shared Sub SetSQLProps()
		GetTableSchema()
	End Sub
	#End Region
	
	#Region "Schema Accessor"
	''' <summary>
	''' Builds the schema on first access, so CreateQuery works without any BlogPosts having been
	''' constructed.
	''' </summary>
	Public Shared ReadOnly Property Schema() As TableSchema.Table
		Get
			If BaseSchema Is Nothing Then
				SetSQLProps()
			End If
			Return BaseSchema
		End Get
	End Property
	Private Shared Sub GetTableSchema()
		' IsSchemaInitialized keeps the build and the provider registration to a single run.
		if(Not IsSchemaInitialized) then
		'Schema declaration
		Dim tbl as TableSchema.Table
		tbl = New TableSchema.Table("BlogPosts", TableType.Table, DataService.GetInstance("ClubStarterKitData"))
		tbl.Columns = New TableSchema.TableColumnCollection()
		tbl.SchemaName = "dbo"
		'columns
		
		Dim colvarPostid as TableSchema.TableColumn
		' postid is AutoIncrement, so the database assigns it on insert, which is why the shared
		' Insert takes no postid.
		colvarPostid = New TableSchema.TableColumn(tbl)
		colvarPostid.ColumnName = "postid"
		colvarPostid.DataType = DbType.Int32
		colvarPostid.MaxLength = 0
		colvarPostid.AutoIncrement = true
		colvarPostid.IsNullable = false
		colvarPostid.IsPrimaryKey = true
		colvarPostid.IsForeignKey = false
		colvarPostid.IsReadOnly = false
		
		tbl.Columns.Add(colvarPostid)
		
		Dim colvarTitle as TableSchema.TableColumn
		colvarTitle = New TableSchema.TableColumn(tbl)
		colvarTitle.ColumnName = "Title"
		colvarTitle.DataType = DbType.String
		' Title allows 800 characters and PostText allows 8000. The properties below do not check
		' these lengths themselves.
		colvarTitle.MaxLength = 800
		colvarTitle.AutoIncrement = false
		colvarTitle.IsNullable = false
		colvarTitle.IsPrimaryKey = false
		colvarTitle.IsForeignKey = false
		colvarTitle.IsReadOnly = false
		
		tbl.Columns.Add(colvarTitle)
		
		Dim colvarPostText as TableSchema.TableColumn
		colvarPostText = New TableSchema.TableColumn(tbl)
		colvarPostText.ColumnName = "PostText"
		colvarPostText.DataType = DbType.String
		colvarPostText.MaxLength = 8000
		colvarPostText.AutoIncrement = false
		colvarPostText.IsNullable = false
		colvarPostText.IsPrimaryKey = false
		colvarPostText.IsForeignKey = false
		colvarPostText.IsReadOnly = false
		
		tbl.Columns.Add(colvarPostText)
		
		Dim colvarPostdate as TableSchema.TableColumn
		colvarPostdate = New TableSchema.TableColumn(tbl)
		colvarPostdate.ColumnName = "postdate"
		' postdate is a required DateTime that the shared Insert takes from the caller. Nothing in
		' this class fills in the current time.
		colvarPostdate.DataType = DbType.DateTime
		colvarPostdate.MaxLength = 0
		colvarPostdate.AutoIncrement = false
		colvarPostdate.IsNullable = false
		colvarPostdate.IsPrimaryKey = false
		colvarPostdate.IsForeignKey = false
		colvarPostdate.IsReadOnly = false
		
		tbl.Columns.Add(colvarPostdate)
		
		Dim colvarMemid as TableSchema.TableColumn
		colvarMemid = New TableSchema.TableColumn(tbl)
		colvarMemid.ColumnName = "memid"
		' memid is a Guid that is not flagged IsForeignKey, so this description carries no link to
		' any member table.
		colvarMemid.DataType = DbType.Guid
		colvarMemid.MaxLength = 0
		colvarMemid.AutoIncrement = false
		colvarMemid.IsNullable = false
		colvarMemid.IsPrimaryKey = false
		colvarMemid.IsForeignKey = false
		colvarMemid.IsReadOnly = false
		
		tbl.Columns.Add(colvarMemid)
		
		' Setting BaseSchema is what stops the Schema property from calling SetSQLProps again.
		BaseSchema = tbl
		'add this schema to the provider
		'so we can query it later
		DataService.Providers("ClubStarterKitData").AddSchema("BlogPosts",tbl)
		End if
	End Sub
	#End Region
	
	#Region "Query Accessor"
	Public Shared Function CreateQuery() As Query
		Return New Query(Schema)
	End Function
	#End Region
	
	#Region "Columns Struct"
	''' <summary>
	''' VB requires a structure to have at least one instance member, and x serves only that
	''' purpose. The shared strings give callers the exact column names to pass to queries.
	''' </summary>
	Public Structure Columns	
		
		 Dim x As Integer
		 Shared Postid As String = "postid"
		 Shared Title As String = "Title"
		 Shared PostText As String = "PostText"
		 Shared Postdate As String = "postdate"
		 Shared Memid As String = "memid"
	End Structure
	#End Region
	
	#Region "Columns Properties"
	
	<XmlAttribute("Postid")> _
	Public Property Postid() As Int32
		Get
			Return GetColumnValue (Of Int32) ("postid")
		End Get
		Set
			SetColumnValue("postid", Value)
		End Set
	End Property
	
	''' <summary>
	''' The getter and setter must use the same column string as the schema, "Title" here, for the
	''' base class to find the value.
	''' </summary>
	<XmlAttribute("Title")> _
	Public Property Title() As String
		Get
			Return GetColumnValue (Of String) ("Title")
		End Get
		Set
			SetColumnValue("Title", Value)
		End Set
	End Property
	
	<XmlAttribute("PostText")> _
	Public Property PostText() As String
		Get
			Return GetColumnValue (Of String) ("PostText")
		End Get
		Set
			SetColumnValue("PostText", Value)
		End Set
	End Property
	
	<XmlAttribute("Postdate")> _
	Public Property Postdate() As DateTime
		Get
			Return GetColumnValue (Of DateTime) ("postdate")
		End Get
		Set
			SetColumnValue("postdate", Value)
		End Set
	End Property
	
	<XmlAttribute("Memid")> _
	Public Property Memid() As Guid
		Get
			Return GetColumnValue (Of Guid) ("memid")
		End Get
		Set
			SetColumnValue("memid", Value)
		End Set
	End Property
	
	#End Region
	
	#Region "Typed Columns"
	
	#End Region
	#Region "Fetch"
	
	#End Region
	#Region "Exists"
	
	#End Region
		#Region "Create"
	''' <summary>
	''' Every column except the generated postid must be supplied. The new record is marked new, so
	''' Save inserts it and the database assigns postid.
	''' </summary>
	Public Overloads Shared Sub Insert(varTitle As String,varPostText As String,varPostdate As DateTime,varMemid As Guid)
		Dim item As New BlogPosts()
		
		item.Title = varTitle
		item.PostText = varPostText
		item.Postdate = varPostdate
		item.Memid = varMemid
	    
        
		' The row is saved under the web request's user name when HttpContext.Current exists, and
		' under the thread principal's name otherwise.
		If Not HttpContext.Current Is Nothing Then  item.Save(HttpContext.Current.User.Identity.Name) Else item.Save(System.Threading.Thread.CurrentPrincipal.Identity.Name)
	End Sub
	
    
		#End Region
		
		#Region "Update"
					
	''' <summary>
	''' Overwrites all five columns of the post with varPostid without reading it first. For
	''' example, passing a new title with the old date keeps the date only because the caller passed
	''' it again.
	''' </summary>
	Public Overloads Shared Sub Update(varPostid As Int32,varTitle As String,varPostText As String,varPostdate As DateTime,varMemid As Guid)
		Dim item As New BlogPosts()
			
		item.Postid = varPostid
		item.Title = varTitle
		item.PostText = varPostText
		item.Postdate = varPostdate
		item.Memid = varMemid
		' Setting IsNew to False makes Save issue an update keyed by postid instead of an insert.
		item.IsNew = false
		
		If Not HttpContext.Current Is Nothing Then  item.Save(HttpContext.Current.User.Identity.Name) Else item.Save(System.Threading.Thread.CurrentPrincipal.Identity.Name)
	End Sub
	#End Region
	#Region "Deletes"
	
	#End Region
	

End Class
