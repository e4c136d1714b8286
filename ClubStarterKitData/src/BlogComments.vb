' Maps the BlogComments table to a SubSonic ActiveRecord class and a typed list class. Each row
' has an auto-numbered commentid, a post id, and the commenter's name, email and comment text.
' GetTableSchema describes the five columns once and registers them with the ClubStarterKitData
' provider. Each constructor and the Schema property call it first, so the table is known before
' any load, query or save. Column properties pass values to and from the base class by column
' name, and those strings must match the schema's ColumnName values exactly. The shared Insert
' leaves commentid to the database, while the shared Update writes every column of the row with
' the given commentid.
Imports System
Imports SubSonic
Imports SubSonic.Utilities
Imports System.ComponentModel
Imports System.Web
Imports System.Xml.Serialization

''' <summary>
''' Strongly-typed collection for the BlogComments class.
''' </summary>
<Serializable()> _
Public Class BlogCommentsCollection
	Inherits ActiveList(Of BlogComments, BlogCommentsCollection)
End Class


''' <summary>
''' This is an ActiveRecord class which wraps the BlogComments table.
''' </summary>
<Serializable()> _
Public Class BlogComments
	Inherits ActiveRecord(Of BlogComments)
	#Region ".ctors and Default Settings"
	
	''' <summary>
	''' SetSQLProps runs before SetDefaults because defaults and loads work from the table
	''' description it builds. MarkNew makes the next Save an insert.
	''' </summary>
	Public Sub New()
		SetSQLProps
		InitSetDefaults
		MarkNew
	End Sub
	
	''' <summary>
	''' When useDatabaseDefaults is False, no defaults of either kind are applied, but the record is
	''' still marked new.
	''' </summary>
	Public Sub New(ByVal useDatabaseDefaults As Boolean)
		SetSQLProps
		if useDatabaseDefaults then
			ForceDefaults
		end if
		MarkNew
	End Sub
	
	
	''' <summary>
	''' Fills the record from the row whose commentid equals keyID. Values read by LoadByKey replace
	''' the defaults set just before.
	''' </summary>
	Public Sub New(ByVal keyID As Object)
		SetSQLProps
		InitSetDefaults
		LoadByKey(keyID)
	End Sub
	
	''' <summary>
	''' Loads through an arbitrary column, for example New BlogComments("postid", 5) asks
	''' LoadByParam for a comment on post 5.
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
	''' Builds the schema lazily, so static callers such as CreateQuery and the controller never see
	''' an empty BaseSchema.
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
		' IsSchemaInitialized keeps the build and the provider registration to a single run,
		' however many records are constructed.
		if(Not IsSchemaInitialized) then
		'Schema declaration
		Dim tbl as TableSchema.Table
		tbl = New TableSchema.Table("BlogComments", TableType.Table, DataService.GetInstance("ClubStarterKitData"))
		tbl.Columns = New TableSchema.TableColumnCollection()
		tbl.SchemaName = "dbo"
		'columns
		
		Dim colvarCommentid as TableSchema.TableColumn
		' commentid is AutoIncrement, so the database assigns it on insert, which is why the
		' shared Insert below never sets it.
		colvarCommentid = New TableSchema.TableColumn(tbl)
		colvarCommentid.ColumnName = "commentid"
		colvarCommentid.DataType = DbType.Int32
		colvarCommentid.MaxLength = 0
		colvarCommentid.AutoIncrement = true
		colvarCommentid.IsNullable = false
		colvarCommentid.IsPrimaryKey = true
		colvarCommentid.IsForeignKey = false
		colvarCommentid.IsReadOnly = false
		
		tbl.Columns.Add(colvarCommentid)
		
		' postid is not flagged IsForeignKey, so this description gives SubSonic no link from a
		' comment to its post.
		Dim colvarPostid as TableSchema.TableColumn
		colvarPostid = New TableSchema.TableColumn(tbl)
		colvarPostid.ColumnName = "postid"
		colvarPostid.DataType = DbType.Int32
		colvarPostid.MaxLength = 0
		colvarPostid.AutoIncrement = false
		colvarPostid.IsNullable = false
		colvarPostid.IsPrimaryKey = false
		colvarPostid.IsForeignKey = false
		colvarPostid.IsReadOnly = false
		
		tbl.Columns.Add(colvarPostid)
		
		' Name and Email allow 500 characters and Comment allows 8000. The properties below do not
		' check these lengths themselves.
		Dim colvarName as TableSchema.TableColumn
		colvarName = New TableSchema.TableColumn(tbl)
		colvarName.ColumnName = "Name"
		colvarName.DataType = DbType.String
		colvarName.MaxLength = 500
		colvarName.AutoIncrement = false
		colvarName.IsNullable = false
		colvarName.IsPrimaryKey = false
		colvarName.IsForeignKey = false
		colvarName.IsReadOnly = false
		
		tbl.Columns.Add(colvarName)
		
		Dim colvarEmail as TableSchema.TableColumn
		colvarEmail = New TableSchema.TableColumn(tbl)
		colvarEmail.ColumnName = "Email"
		colvarEmail.DataType = DbType.String
		colvarEmail.MaxLength = 500
		colvarEmail.AutoIncrement = false
		colvarEmail.IsNullable = false
		colvarEmail.IsPrimaryKey = false
		colvarEmail.IsForeignKey = false
		colvarEmail.IsReadOnly = false
		
		tbl.Columns.Add(colvarEmail)
		
		Dim colvarComment as TableSchema.TableColumn
		colvarComment = New TableSchema.TableColumn(tbl)
		colvarComment.ColumnName = "Comment"
		colvarComment.DataType = DbType.String
		colvarComment.MaxLength = 8000
		colvarComment.AutoIncrement = false
		colvarComment.IsNullable = false
		colvarComment.IsPrimaryKey = false
		colvarComment.IsForeignKey = false
		colvarComment.IsReadOnly = false
		
		tbl.Columns.Add(colvarComment)
		
		' Setting BaseSchema is what stops the Schema property from rebuilding the table on later
		' reads.
		BaseSchema = tbl
		'add this schema to the provider
		'so we can query it later
		DataService.Providers("ClubStarterKitData").AddSchema("BlogComments",tbl)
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
	''' purpose. The shared strings give callers the exact column names, including their
	''' capitalisation.
	''' </summary>
	Public Structure Columns	
		
		 Dim x As Integer
		 Shared Commentid As String = "commentid"
		 Shared Postid As String = "postid"
		 Shared Name As String = "Name"
		 Shared Email As String = "Email"
		 Shared Comment As String = "Comment"
	End Structure
	#End Region
	
	#Region "Columns Properties"
	
	<XmlAttribute("Commentid")> _
	Public Property Commentid() As Int32
		Get
			Return GetColumnValue (Of Int32) ("commentid")
		End Get
		Set
			SetColumnValue("commentid", Value)
		End Set
	End Property
	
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
	''' These three column strings are capitalised, unlike the lowercase id columns, and each must
	''' match the schema's ColumnName exactly.
	''' </summary>
	<XmlAttribute("Name")> _
	Public Property Name() As String
		Get
			Return GetColumnValue (Of String) ("Name")
		End Get
		Set
			SetColumnValue("Name", Value)
		End Set
	End Property
	
	<XmlAttribute("Email")> _
	Public Property Email() As String
		Get
			Return GetColumnValue (Of String) ("Email")
		End Get
		Set
			SetColumnValue("Email", Value)
		End Set
	End Property
	
	<XmlAttribute("Comment")> _
	Public Property Comment() As String
		Get
			Return GetColumnValue (Of String) ("Comment")
		End Get
		Set
			SetColumnValue("Comment", Value)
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
	''' commentid is not a parameter because the database numbers new comments. The new record is
	''' marked new, so Save inserts it.
	''' </summary>
	Public Overloads Shared Sub Insert(varPostid As Int32,varName As String,varEmail As String,varComment As String)
		Dim item As New BlogComments()
		
		item.Postid = varPostid
		item.Name = varName
		item.Email = varEmail
		item.Comment = varComment
	    
        
		' The row is saved under the web request's user name when HttpContext.Current exists, and
		' under the thread principal's name otherwise.
		If Not HttpContext.Current Is Nothing Then  item.Save(HttpContext.Current.User.Identity.Name) Else item.Save(System.Threading.Thread.CurrentPrincipal.Identity.Name)
	End Sub
	
    
		#End Region
		
		#Region "Update"
					
	''' <summary>
	''' Overwrites all five columns of the row with varCommentid without loading it first. Setting
	''' IsNew to False makes Save issue an update instead of an insert.
	''' </summary>
	Public Overloads Shared Sub Update(varCommentid As Int32,varPostid As Int32,varName As String,varEmail As String,varComment As String)
		Dim item As New BlogComments()
			
		item.Commentid = varCommentid
		item.Postid = varPostid
		item.Name = varName
		item.Email = varEmail
		item.Comment = varComment
		item.IsNew = false
		
		' The same user-name choice as Insert: the request user when a web request is active,
		' otherwise the thread principal.
		If Not HttpContext.Current Is Nothing Then  item.Save(HttpContext.Current.User.Identity.Name) Else item.Save(System.Threading.Thread.CurrentPrincipal.Identity.Name)
	End Sub
	#End Region
	#Region "Deletes"
	
	#End Region
	

End Class
