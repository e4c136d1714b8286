' Maps the dbo "image" table onto Image objects through SubSonic's ActiveRecord base; the table
' has an auto-increment integer key plus title, file name, album and notes columns. Every
' constructor first calls SetSQLProps, which builds the column schema once, stores it in the
' shared BaseSchema and registers it with the ClubStarterKitData provider, so later defaults,
' loads and queries can resolve the columns. Typed properties read and write values by the column
' names held in the Columns structure. The shared Insert and Update methods build a fresh record,
' fill every column and call Save with the current user's name. Update first clears the new flag
' so that Save updates rather than inserts.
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
''' This is an ActiveRecord class which wraps the image table.
''' </summary>
<Serializable()> _
Public Class Image
    Inherits ActiveRecord(Of Image)
	#Region ".ctors and Default Settings"
	
	''' <summary>
	''' Builds a blank record for insertion. The schema is built first so defaults can be applied to
	''' known columns, and MarkNew then makes the next Save an insert.
	''' </summary>
	Public Sub New()
		SetSQLProps()
		InitSetDefaults()
		MarkNew()
	End Sub
	
	''' <summary>
	''' Differs from the parameterless constructor in one way: defaults are applied only when
	''' useDatabaseDefaults is True, through ForceDefaults rather than SetDefaults. With False, no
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
	''' Loads an existing row by its primary key, the id column. MarkNew is not called, so the
	''' record's state comes from the load.
	''' </summary>
	Public Sub New(ByVal keyID As Object)
		SetSQLProps()
		InitSetDefaults()
		LoadByKey(keyID)
	End Sub
	
	''' <summary>
	''' Loads by a column/value pair. columnName should be one of the schema's column names, for
	''' example Columns.Album.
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
       ''' Builds the schema lazily when it is read before any constructor has run, so CreateQuery
       ''' and the controller can use it without an instance.
       ''' </summary>
       Public Shared ReadOnly Property Schema() As TableSchema.Table
           Get
               If BaseSchema Is Nothing Then
                   SetSQLProps()
               End If
               Return BaseSchema
           End Get
       End Property
       
	''' <summary>
	''' The IsSchemaInitialized guard keeps the columns from being rebuilt and re-registered on
	''' every construction. The order of the Columns.Add calls below is the order of the column
	''' list.
	''' </summary>
	Private Shared Sub GetTableSchema()			
		If Not IsSchemaInitialized Then

			'Schema declaration
               Dim schema As New TableSchema.Table("image", TableType.Table, DataService.GetInstance("ClubStarterKitData"))
               schema.Columns = New TableSchema.TableColumnCollection()
			schema.SchemaName = "dbo"
			'columns
			
			Dim colvarId As New TableSchema.TableColumn(schema)
			colvarId.ColumnName = "id"
			colvarId.DataType = DbType.Int32
			colvarId.MaxLength = 0
			' The database generates this key, which is why Insert never assigns Id.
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
			colvarTitle.IsNullable = false
			colvarTitle.IsPrimaryKey = false
			colvarTitle.IsForeignKey = false
			colvarTitle.IsReadOnly = false
			schema.Columns.Add(colvarTitle)
			
			Dim colvarImageFileName As New TableSchema.TableColumn(schema)
			colvarImageFileName.ColumnName = "imageFileName"
			colvarImageFileName.DataType = DbType.String
			colvarImageFileName.MaxLength = 50
			colvarImageFileName.AutoIncrement = false
			colvarImageFileName.IsNullable = false
			colvarImageFileName.IsPrimaryKey = false
			colvarImageFileName.IsForeignKey = false
			colvarImageFileName.IsReadOnly = false
			schema.Columns.Add(colvarImageFileName)
			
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
			colvarNotes.MaxLength = 500
			colvarNotes.AutoIncrement = false
			colvarNotes.IsNullable = true
			colvarNotes.IsPrimaryKey = false
			colvarNotes.IsForeignKey = false
			colvarNotes.IsReadOnly = false
			schema.Columns.Add(colvarNotes)
			
			BaseSchema = schema
			'Add this TableSchema to the Database
			'Warning! Adding tables by code on MySql may lock all other connections until complete.
			DataService.Providers("ClubStarterKitData").AddSchema("image", schema)
		End If
	End Sub
	
	#End Region
	
	#Region "Query Accessor"
    Public Shared Function CreateQuery() As Query
        Return New Query(Schema)
    End Function
	#End Region
	
	#Region "Props"
	  
	''' <summary>
	''' Each property goes through the name constants in Columns, so a constant must equal the
	''' ColumnName given in GetTableSchema, for example "imageFileName" with its lower-case first
	''' letter.
	''' </summary>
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
	  
	<XmlAttribute("ImageFileName")> _ 
	Public Property ImageFileName As String
		Get
			Return GetColumnValue(Of String)(Columns.ImageFileName)
		End Get
		Set(ByVal value As String)
			SetColumnValue(Columns.ImageFileName, value)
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
	''' Id is left unset because the key is auto-increment, and the parameterless constructor marked
	''' the record new, so Save inserts. Outside a web request HttpContext.Current is Nothing, so
	''' the thread principal's name is passed instead.
	''' </summary>
	Public Shared Sub Insert(ByVal varTitle As String, ByVal varImageFileName As String, ByVal varAlbum As Integer, ByVal varNotes As String)
		Dim item As New Image()
		
		item.Title = varTitle
		
		item.ImageFileName = varImageFileName
		
		item.Album = varAlbum
		
		item.Notes = varNotes
		
		If System.Web.HttpContext.Current IsNot Nothing Then
			item.Save(System.Web.HttpContext.Current.User.Identity.Name)
		Else
			item.Save(System.Threading.Thread.CurrentPrincipal.Identity.Name)
		End If
	End Sub
	
	''' <summary>
	''' Updates by key without reading the row first. Every column is set from the arguments, so
	''' callers must supply all values, not just the changed ones.
	''' </summary>
	Public Shared Sub Update(ByVal varId As Integer, ByVal varTitle As String, ByVal varImageFileName As String, ByVal varAlbum As Integer, ByVal varNotes As String)
		Dim item As New Image()
		
		item.Id = varId
		
		item.Title = varTitle
		
		item.ImageFileName = varImageFileName
		
		item.Album = varAlbum
		
		item.Notes = varNotes
		
		' Without this, the record built by New() stays marked new and Save would insert a second
		' row instead of updating row varId.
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
		''' A Visual Basic structure must declare at least one instance field, and the column names
		''' are all Shared, so this field exists only to satisfy that rule.
		''' </summary>
		Dim x As Integer
		Public Shared Id As String = "id"
		Public Shared Title As String = "title"
		Public Shared ImageFileName As String = "imageFileName"
		Public Shared Album As String = "album"
		Public Shared Notes As String = "notes"
	End Structure
	#End Region
	

   End Class
