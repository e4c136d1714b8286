' Maps the dbo "Links" table onto Links records, with LinksCollection as their typed list; the
' table has an auto-increment linkid key plus Name and URL text columns. Constructors call
' SetSQLProps before anything else, so the schema is built once, kept in BaseSchema and registered
' with the ClubStarterKitData provider. Properties read and write values by the exact column names
' in Columns. The shared Insert and Update methods save a fully filled record under the current
' user's name.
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
''' Strongly-typed collection for the Links class.
''' </summary>
<Serializable()> _
Public Class LinksCollection
    Inherits ActiveList(Of Links, LinksCollection)
    ''' <summary>
    ''' Lets callers create an empty list and load it afterwards.
    ''' </summary>
    Public Sub New()
    End Sub

End Class

''' <summary>
''' This is an ActiveRecord class which wraps the Links table.
''' </summary>
<Serializable()> _
Public Class Links
    Inherits ActiveRecord(Of Links)
	#Region ".ctors and Default Settings"
	
	''' <summary>
	''' Builds the schema before applying defaults, then calls MarkNew so the next Save inserts.
	''' </summary>
	Public Sub New()
		SetSQLProps()
		InitSetDefaults()
		MarkNew()
	End Sub
	
	''' <summary>
	''' Applies defaults only when useDatabaseDefaults is True, using ForceDefaults instead of
	''' SetDefaults.
	''' </summary>
	Public Sub New(ByVal useDatabaseDefaults As Boolean)
		SetSQLProps()
		If useDatabaseDefaults Then
			ForceDefaults()
		End If
		MarkNew()
	End Sub
       
	''' <summary>
	''' Loads by the linkid key; the record is not marked new.
	''' </summary>
	Public Sub New(ByVal keyID As Object)
		SetSQLProps()
		InitSetDefaults()
		LoadByKey(keyID)
	End Sub
	
	''' <summary>
	''' columnName should be one of the Columns constants, for example Columns.Url, whose value is
	''' "URL".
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
       ''' Builds the schema lazily for static callers that run before any Links instance is
       ''' created.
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
		' The guard ensures the columns are built and AddSchema is called only once.
		If Not IsSchemaInitialized Then

			'Schema declaration
               Dim schema As New TableSchema.Table("Links", TableType.Table, DataService.GetInstance("ClubStarterKitData"))
               schema.Columns = New TableSchema.TableColumnCollection()
			schema.SchemaName = "dbo"
			'columns
			
			Dim colvarLinkid As New TableSchema.TableColumn(schema)
			colvarLinkid.ColumnName = "linkid"
			colvarLinkid.DataType = DbType.Int32
			colvarLinkid.MaxLength = 0
			colvarLinkid.AutoIncrement = true
			colvarLinkid.IsNullable = false
			colvarLinkid.IsPrimaryKey = true
			colvarLinkid.IsForeignKey = false
			colvarLinkid.IsReadOnly = false
			schema.Columns.Add(colvarLinkid)
			
			Dim colvarName As New TableSchema.TableColumn(schema)
			' Column names keep their table casing (Name, URL) and must match the Columns
			' constants exactly, since properties look values up by these strings.
			colvarName.ColumnName = "Name"
			colvarName.DataType = DbType.String
			' Both text columns use Integer.MaxValue as their declared length.
			colvarName.MaxLength = 2147483647
			colvarName.AutoIncrement = false
			colvarName.IsNullable = false
			colvarName.IsPrimaryKey = false
			colvarName.IsForeignKey = false
			colvarName.IsReadOnly = false
			schema.Columns.Add(colvarName)
			
			Dim colvarUrl As New TableSchema.TableColumn(schema)
			colvarUrl.ColumnName = "URL"
			colvarUrl.DataType = DbType.String
			colvarUrl.MaxLength = 2147483647
			colvarUrl.AutoIncrement = false
			colvarUrl.IsNullable = false
			colvarUrl.IsPrimaryKey = false
			colvarUrl.IsForeignKey = false
			colvarUrl.IsReadOnly = false
			schema.Columns.Add(colvarUrl)
			
			BaseSchema = schema
			'Add this TableSchema to the Database
			'Warning! Adding tables by code on MySql may lock all other connections until complete.
			DataService.Providers("ClubStarterKitData").AddSchema("Links", schema)
		End If
	End Sub
	
	#End Region
	
	#Region "Query Accessor"
    Public Shared Function CreateQuery() As Query
        Return New Query(Schema)
    End Function
	#End Region
	
	#Region "Props"
	  
	<XmlAttribute("Linkid")> _ 
	Public Property Linkid As Integer
		Get
			Return GetColumnValue(Of Integer)(Columns.Linkid)
		End Get
		Set(ByVal value As Integer)
			SetColumnValue(Columns.Linkid, value)
		End Set
	End Property
	  
	<XmlAttribute("Name")> _ 
	Public Property Name As String
		Get
			Return GetColumnValue(Of String)(Columns.Name)
		End Get
		Set(ByVal value As String)
			SetColumnValue(Columns.Name, value)
		End Set
	End Property
	  
	''' <summary>
	''' The property is named Url but maps to the column URL through Columns.Url.
	''' </summary>
	<XmlAttribute("Url")> _ 
	Public Property Url As String
		Get
			Return GetColumnValue(Of String)(Columns.Url)
		End Get
		Set(ByVal value As String)
			SetColumnValue(Columns.Url, value)
		End Set
	End Property
	
	#End Region
	
	#Region "ObjectDataSource support"
	
	''' <summary>
	''' linkid is left unset for the database to assign. The user name comes from HttpContext when
	''' present, otherwise from the thread principal.
	''' </summary>
	Public Shared Sub Insert(ByVal varName As String, ByVal varUrl As String)
		Dim item As New Links()
		
		item.Name = varName
		
		item.Url = varUrl
		
		If System.Web.HttpContext.Current IsNot Nothing Then
			item.Save(System.Web.HttpContext.Current.User.Identity.Name)
		Else
			item.Save(System.Threading.Thread.CurrentPrincipal.Identity.Name)
		End If
	End Sub
	
	''' <summary>
	''' Writes both Name and URL of row varLinkid without reading it first, so both values must be
	''' supplied.
	''' </summary>
	Public Shared Sub Update(ByVal varLinkid As Integer, ByVal varName As String, ByVal varUrl As String)
		Dim item As New Links()
		
		item.Linkid = varLinkid
		
		item.Name = varName
		
		item.Url = varUrl
		
		' Without clearing IsNew, Save would insert a new link instead of updating row varLinkid.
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
		''' A Visual Basic structure must declare at least one instance field, and the Shared
		''' constants do not satisfy that rule, so this field exists for it.
		''' </summary>
		Dim x As Integer
		Public Shared Linkid As String = "linkid"
		Public Shared Name As String = "Name"
		Public Shared Url As String = "URL"
	End Structure
	#End Region
	

   End Class
