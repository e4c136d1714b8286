' Maps the Attendance table to a SubSonic ActiveRecord class and a typed list class. Each row is
' keyed by the pair of event id and member Guid. Every constructor and the Schema property first
' run GetTableSchema. That method builds the column description once and registers it with the
' ClubStarterKitData provider, and later loads, queries and saves rely on that registration.
' Column properties read and write values by column name through the base class. The shared Insert
' and Update helpers fill a fresh record and call Save with the current user's name.
Imports System
Imports SubSonic
Imports SubSonic.Utilities
Imports System.ComponentModel
Imports System.Web
Imports System.Xml.Serialization

''' <summary>
''' Strongly-typed collection for the Attendance class.
''' </summary>
<Serializable()> _
Public Class AttendanceCollection
    Inherits ActiveList(Of Attendance, AttendanceCollection)
End Class

''' <summary>
''' This is an ActiveRecord class which wraps the Attendance table.
''' </summary>
<Serializable()> _
Public Class Attendance
	Inherits ActiveRecord(Of Attendance)
	#Region ".ctors and Default Settings"
	
	''' <summary>
	''' SetSQLProps runs first because defaults and loads work from the table description it builds.
	''' MarkNew then makes the next Save an insert.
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
	''' SetDefaults runs before LoadByKey, so any values the load reads replace the defaults. The
	''' record is not marked new here.
	''' </summary>
	Public Sub New(ByVal keyID As Object)
		SetSQLProps
		InitSetDefaults
		LoadByKey(keyID)
	End Sub
	
	''' <summary>
	''' Loads through an arbitrary column instead of the key. For example, New
	''' Attendance("numofguest", 2) passes that column and value to LoadByParam.
	''' </summary>
	Public Sub New(ByVal columnName As String, ByVal columnValue As Object)
		SetSQLProps
		InitSetDefaults
		LoadByParam(columnName,columnValue)
	End Sub
	
	Private Sub InitSetDefaults()
		SetDefaults
	End Sub
	
	''' <summary>
	''' This is shared so that the Schema property and other static callers can build the table
	''' description without an instance.
	''' </summary>
	Protected Shared Sub SetSQLProps()
		GetTableSchema()
	End Sub
	#End Region
	
	#Region "Schema Accessor"
	''' <summary>
	''' Builds the schema lazily on first access, so CreateQuery and the controllers work even
	''' before any Attendance has been constructed.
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
		' IsSchemaInitialized guards the whole block, so repeated constructor calls neither
		' rebuild the table nor register it with the provider a second time.
		if(Not IsSchemaInitialized) then
		'Schema declaration
		Dim tbl as TableSchema.Table
		tbl = New TableSchema.Table("Attendance", TableType.Table, DataService.GetInstance("ClubStarterKitData"))
		tbl.Columns = New TableSchema.TableColumnCollection()
		tbl.SchemaName = "dbo"
		'columns
		
		Dim colvarEventid as TableSchema.TableColumn
		' Both eventid and member are flagged IsPrimaryKey, which makes the key composite: one row
		' per member per event.
		colvarEventid = New TableSchema.TableColumn(tbl)
		colvarEventid.ColumnName = "eventid"
		colvarEventid.DataType = DbType.Int32
		colvarEventid.MaxLength = 0
		colvarEventid.AutoIncrement = false
		colvarEventid.IsNullable = false
		colvarEventid.IsPrimaryKey = true
		colvarEventid.IsForeignKey = false
		colvarEventid.IsReadOnly = false
		
		tbl.Columns.Add(colvarEventid)
		
		Dim colvarMember as TableSchema.TableColumn
		colvarMember = New TableSchema.TableColumn(tbl)
		colvarMember.ColumnName = "member"
		colvarMember.DataType = DbType.Guid
		colvarMember.MaxLength = 0
		colvarMember.AutoIncrement = false
		colvarMember.IsNullable = false
		colvarMember.IsPrimaryKey = true
		colvarMember.IsForeignKey = false
		colvarMember.IsReadOnly = false
		
		tbl.Columns.Add(colvarMember)
		
		Dim colvarNumofguest as TableSchema.TableColumn
		colvarNumofguest = New TableSchema.TableColumn(tbl)
		colvarNumofguest.ColumnName = "numofguest"
		colvarNumofguest.DataType = DbType.Int32
		colvarNumofguest.MaxLength = 0
		colvarNumofguest.AutoIncrement = false
		colvarNumofguest.IsNullable = false
		colvarNumofguest.IsPrimaryKey = false
		colvarNumofguest.IsForeignKey = false
		colvarNumofguest.IsReadOnly = false
		
		tbl.Columns.Add(colvarNumofguest)
		
		' Setting BaseSchema is what stops the Schema property from calling SetSQLProps again on
		' later reads.
		BaseSchema = tbl
		'add this schema to the provider
		'so we can query it later
		DataService.Providers("ClubStarterKitData").AddSchema("Attendance",tbl)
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
		 Shared Eventid As String = "eventid"
		 Shared Member As String = "member"
		 Shared Numofguest As String = "numofguest"
	End Structure
	#End Region
	
	#Region "Columns Properties"
	
	<XmlAttribute("Eventid")> _
	Public Property Eventid() As Int32
		Get
			Return GetColumnValue (Of Int32) ("eventid")
		End Get
		Set
			SetColumnValue("eventid", Value)
		End Set
	End Property
	
	<XmlAttribute("Member")> _
	Public Property Member() As Guid
		Get
			Return GetColumnValue (Of Guid) ("member")
		End Get
		Set
			SetColumnValue("member", Value)
		End Set
	End Property
	<XmlAttribute("Numofguest")> _
	Public Property Numofguest() As Int32
		Get
			Return GetColumnValue (Of Int32) ("numofguest")
		End Get
		Set
			SetColumnValue("numofguest", Value)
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
	''' Neither key column is generated, so the caller must supply both eventid and member. The new
	''' record is marked new, so Save inserts it.
	''' </summary>
	Public Overloads Shared Sub Insert(varEventid As Int32,varMember As Guid,varNumofguest As Int32)
		Dim item As New Attendance()
		
		item.Eventid = varEventid
		item.Member = varMember
		item.Numofguest = varNumofguest
	    
        
		' The row is saved under the web request's user name when HttpContext.Current exists, and
		' under the thread principal's name otherwise.
		If Not HttpContext.Current Is Nothing Then  item.Save(HttpContext.Current.User.Identity.Name) Else item.Save(System.Threading.Thread.CurrentPrincipal.Identity.Name)
	End Sub
	
    
		#End Region
		
		#Region "Update"
					
	''' <summary>
	''' Writes all three columns of the row identified by eventid and member without reading it
	''' first. Setting IsNew to False makes Save issue an update instead of an insert.
	''' </summary>
	Public Overloads Shared Sub Update(varEventid As Int32,varMember As Guid,varNumofguest As Int32)
		Dim item As New Attendance()
			
		item.Eventid = varEventid
		item.Member = varMember
		item.Numofguest = varNumofguest
		item.IsNew = false
		
		If Not HttpContext.Current Is Nothing Then  item.Save(HttpContext.Current.User.Identity.Name) Else item.Save(System.Threading.Thread.CurrentPrincipal.Identity.Name)
	End Sub
	#End Region
	#Region "Deletes"
	
	#End Region
	

End Class
