' Maps the dbo "images" table onto Images records and defines ImagesCollection as their typed
' list. The table stores image bytes in three binary columns (largeimage, thumbimage, origimage)
' alongside a title, an album number and notes. Each constructor calls SetSQLProps first, so the
' shared schema is built once and registered with the ClubStarterKitData provider before defaults
' or loads run. Properties move values through the name constants in Columns. The shared Insert
' and Update helpers fill every column of a fresh record and Save it under the current user's
' name; Update clears IsNew so that the row with the given id is updated.
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.ComponentModel
Imports System.Xml.Serialization
Imports SubSonic
Imports SubSonic.Utilities
Imports System.Web
Imports System.Threading

''' <summary>
''' Strongly-typed collection for the Images class.
''' </summary>
<Serializable()> _
Public Class ImagesCollection
    Inherits ActiveList(Of Images, ImagesCollection)
    ''' <summary>
    ''' Lets callers, such as the controller's New ImagesCollection(), create an empty list before
    ''' loading it.
    ''' </summary>
    Public Sub New()
    End Sub

End Class

''' <summary>
''' This is an ActiveRecord class which wraps the Images table.
''' </summary>
<Serializable()> _
Public Class Images
    Inherits ActiveRecord(Of Images)
	#Region ".ctors and Default Settings"
	
	''' <summary>
	''' Prepares a record for insertion. The schema must exist before SetDefaults runs, and MarkNew
	''' makes the next Save an insert.
	''' </summary>
	Public Sub New()
		SetSQLProps()
		InitSetDefaults()
		MarkNew()
	End Sub
	
	''' <summary>
	''' Applies defaults only when useDatabaseDefaults is True, using ForceDefaults; otherwise no
	''' default step runs before MarkNew.
	''' </summary>
	Public Sub New(ByVal useDatabaseDefaults As Boolean)
		SetSQLProps()
		If useDatabaseDefaults Then
			ForceDefaults()
		End If
		MarkNew()
	End Sub
       
	''' <summary>
	''' Loads the row with this primary key value. Unlike the first two constructors, it does not
	''' call MarkNew.
	''' </summary>
	Public Sub New(ByVal keyID As Object)
		SetSQLProps()
		InitSetDefaults()
		LoadByKey(keyID)
	End Sub
	
	''' <summary>
	''' Loads by a column/value pair. columnName should be one of the Columns constants.
	''' </summary>
	Public Sub New(ByVal columnName As String, ByVal columnValue As Object)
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
	
	#Region "Schema Accessor"

       ''' <summary>
       ''' Builds the schema lazily if a static caller such as CreateQuery reads it before any
       ''' Images instance exists.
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
		' Runs the column setup once; after that, the guard skips both the rebuild and the
		' AddSchema registration.
		If Not IsSchemaInitialized Then

			'Schema declaration
               Dim schema As New TableSchema.Table("images", TableType.Table, DataService.GetInstance("ClubStarterKitData"))
               schema.Columns = New TableSchema.TableColumnCollection()
			schema.SchemaName = "dbo"
			'columns
			
			Dim colvarId As New TableSchema.TableColumn(schema)
			colvarId.ColumnName = "id"
			colvarId.DataType = DbType.Int32
			colvarId.MaxLength = 0
			colvarId.AutoIncrement = true
			colvarId.IsNullable = false
			colvarId.IsPrimaryKey = true
			colvarId.IsForeignKey = false
			colvarId.IsReadOnly = false
			schema.Columns.Add(colvarId)
			
			Dim colvarTitle As New TableSchema.TableColumn(schema)
			colvarTitle.ColumnName = "title"
			colvarTitle.DataType = DbType.String
			colvarTitle.MaxLength = 50
			colvarTitle.AutoIncrement = false
			' Unlike in the image table, title here is nullable, while notes (below) is limited to
			' 50 characters rather than 500.
			colvarTitle.IsNullable = true
			colvarTitle.IsPrimaryKey = false
			colvarTitle.IsForeignKey = false
			colvarTitle.IsReadOnly = false
			schema.Columns.Add(colvarTitle)
			
			Dim colvarLargeimage As New TableSchema.TableColumn(schema)
			colvarLargeimage.ColumnName = "largeimage"
			colvarLargeimage.DataType = DbType.Binary
			' 2147483647 is Integer.MaxValue, and the same length is declared for all three binary
			' columns.
			colvarLargeimage.MaxLength = 2147483647
			colvarLargeimage.AutoIncrement = false
			' largeimage is the only binary column declared non-nullable; thumbimage and origimage
			' may be null.
			colvarLargeimage.IsNullable = false
			colvarLargeimage.IsPrimaryKey = false
			colvarLargeimage.IsForeignKey = false
			colvarLargeimage.IsReadOnly = false
			schema.Columns.Add(colvarLargeimage)
			
			Dim colvarThumbimage As New TableSchema.TableColumn(schema)
			colvarThumbimage.ColumnName = "thumbimage"
			colvarThumbimage.DataType = DbType.Binary
			colvarThumbimage.MaxLength = 2147483647
			colvarThumbimage.AutoIncrement = false
			colvarThumbimage.IsNullable = true
			colvarThumbimage.IsPrimaryKey = false
			colvarThumbimage.IsForeignKey = false
			colvarThumbimage.IsReadOnly = false
			schema.Columns.Add(colvarThumbimage)
			
			Dim colvarOrigimage As New TableSchema.TableColumn(schema)
			colvarOrigimage.ColumnName = "origimage"
			colvarOrigimage.DataType = DbType.Binary
			colvarOrigimage.MaxLength = 2147483647
			colvarOrigimage.AutoIncrement = false
			colvarOrigimage.IsNullable = true
			colvarOrigimage.IsPrimaryKey = false
			colvarOrigimage.IsForeignKey = false
			colvarOrigimage.IsReadOnly = false
			schema.Columns.Add(colvarOrigimage)
			
			Dim colvarAlbum As New TableSchema.TableColumn(schema)
			colvarAlbum.ColumnName = "album"
			colvarAlbum.DataType = DbType.Int32
			colvarAlbum.MaxLength = 0
			colvarAlbum.AutoIncrement = false
			colvarAlbum.IsNullable = false
			colvarAlbum.IsPrimaryKey = false
			colvarAlbum.IsForeignKey = false
			colvarAlbum.IsReadOnly = false
			schema.Columns.Add(colvarAlbum)
			
			Dim colvarNotes As New TableSchema.TableColumn(schema)
			colvarNotes.ColumnName = "notes"
			colvarNotes.DataType = DbType.String
			colvarNotes.MaxLength = 50
			colvarNotes.AutoIncrement = false
			colvarNotes.IsNullable = true
			colvarNotes.IsPrimaryKey = false
			colvarNotes.IsForeignKey = false
			colvarNotes.IsReadOnly = false
			schema.Columns.Add(colvarNotes)
			
			BaseSchema = schema
			'Add this TableSchema to the Database
			'Warning! Adding tables by code on MySql may lock all other connections until complete.
			DataService.Providers("ClubStarterKitData").AddSchema("images", schema)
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
	Public Property Id As Integer
		Get
			Return GetColumnValue(Of Integer)(Columns.Id)
		End Get
		Set(ByVal value As Integer)
			SetColumnValue(Columns.Id, value)
		End Set
	End Property
	  
	<XmlAttribute("Title")> _ 
	Public Property Title As String
		Get
			Return GetColumnValue(Of String)(Columns.Title)
		End Get
		Set(ByVal value As String)
			SetColumnValue(Columns.Title, value)
		End Set
	End Property
	  
	''' <summary>
	''' The three byte-array properties correspond to the DbType.Binary columns. Largeimage is
	''' declared non-nullable in the schema, so insert callers are expected to supply it.
	''' </summary>
	<XmlAttribute("Largeimage")> _ 
	Public Property Largeimage As Byte()
		Get
			Return GetColumnValue(Of Byte())(Columns.Largeimage)
		End Get
		Set(ByVal value() As Byte)
			SetColumnValue(Columns.Largeimage, value)
		End Set
	End Property
	  
	<XmlAttribute("Thumbimage")> _ 
	Public Property Thumbimage As Byte()
		Get
			Return GetColumnValue(Of Byte())(Columns.Thumbimage)
		End Get
		Set(ByVal value() As Byte)
			SetColumnValue(Columns.Thumbimage, value)
		End Set
	End Property
	  
	<XmlAttribute("Origimage")> _ 
	Public Property Origimage As Byte()
		Get
			Return GetColumnValue(Of Byte())(Columns.Origimage)
		End Get
		Set(ByVal value() As Byte)
			SetColumnValue(Columns.Origimage, value)
		End Set
	End Property
	  
	<XmlAttribute("Album")> _ 
	Public Property Album As Integer
		Get
			Return GetColumnValue(Of Integer)(Columns.Album)
		End Get
		Set(ByVal value As Integer)
			SetColumnValue(Columns.Album, value)
		End Set
	End Property
	  
	<XmlAttribute("Notes")> _ 
	Public Property Notes As String
		Get
			Return GetColumnValue(Of String)(Columns.Notes)
		End Get
		Set(ByVal value As String)
			SetColumnValue(Columns.Notes, value)
		End Set
	End Property
	
	#End Region
	
	#Region "ObjectDataSource support"
	
	''' <summary>
	''' Id is not set because the database assigns it. Save receives the web user's name, or the
	''' thread principal's name when no HttpContext exists.
	''' </summary>
	Public Shared Sub Insert(ByVal varTitle As String, ByVal varLargeimage As Byte(), ByVal varThumbimage As Byte(), ByVal varOrigimage As Byte(), ByVal varAlbum As Integer, ByVal varNotes As String)
		Dim item As New Images()
		
		item.Title = varTitle
		
		item.Largeimage = varLargeimage
		
		item.Thumbimage = varThumbimage
		
		item.Origimage = varOrigimage
		
		item.Album = varAlbum
		
		item.Notes = varNotes
		
		If System.Web.HttpContext.Current IsNot Nothing Then
			item.Save(System.Web.HttpContext.Current.User.Identity.Name)
		Else
			item.Save(System.Threading.Thread.CurrentPrincipal.Identity.Name)
		End If
	End Sub
	
	''' <summary>
	''' Overwrites every column of row varId, including all three image arrays. Callers must
	''' therefore pass the existing bytes for any image they do not mean to change.
	''' </summary>
	Public Shared Sub Update(ByVal varId As Integer, ByVal varTitle As String, ByVal varLargeimage As Byte(), ByVal varThumbimage As Byte(), ByVal varOrigimage As Byte(), ByVal varAlbum As Integer, ByVal varNotes As String)
		Dim item As New Images()
		
		item.Id = varId
		
		item.Title = varTitle
		
		item.Largeimage = varLargeimage
		
		item.Thumbimage = varThumbimage
		
		item.Origimage = varOrigimage
		
		item.Album = varAlbum
		
		item.Notes = varNotes
		
		' Clearing IsNew turns Save into an update of row varId; left True, Save would insert a
		' copy.
		item.IsNew = False
		If System.Web.HttpContext.Current IsNot Nothing Then
			item.Save(System.Web.HttpContext.Current.User.Identity.Name)
		Else
			item.Save(System.Threading.Thread.CurrentPrincipal.Identity.Name)
		End If
	End Sub
	
	#End Region
	
	#Region "Columns Struct"
	Public Structure Columns
		
		''' <summary>
		''' A Visual Basic structure must declare at least one instance field, and the Shared name
		''' constants do not count, so this field exists only to satisfy that rule.
		''' </summary>
		Dim x As Integer
		Public Shared Id As String = "id"
		Public Shared Title As String = "title"
		Public Shared Largeimage As String = "largeimage"
		Public Shared Thumbimage As String = "thumbimage"
		Public Shared Origimage As String = "origimage"
		Public Shared Album As String = "album"
		Public Shared Notes As String = "notes"
	End Structure
	#End Region
	

   End Class
