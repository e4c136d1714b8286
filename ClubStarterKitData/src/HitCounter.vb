' Maps the HitCounter table, one row per recorded page hit with a timestamp, page text and an
' optional user name, onto a SubSonic ActiveRecord, with HitCounterCollection as its typed list.
' Constructors build and register the schema once before anything else, and the properties read
' and write columns by the names that schema defines. The shared Insert and Update and
' HitCounterController's data-source methods each fill a new HitCounter and call Save; Update
' marks the object as existing first so Save writes an update.
Imports SubSonic
Imports System.ComponentModel
Imports System.Xml.Serialization


''' <summary>
''' Strongly-typed collection for the HitCounter class.
''' </summary>
<Serializable()> _
Public Class HitCounterCollection
    Inherits ActiveList(Of HitCounter, HitCounterCollection)
    ''' <summary>
    ''' Empty constructor needed so the ActiveList base can create instances.
    ''' </summary>
    Public Sub New()
    End Sub

End Class
''' <summary>
''' This is an ActiveRecord class which wraps the HitCounter table.
''' </summary>
<Serializable()> _
Public Class HitCounter
Inherits ActiveRecord(Of HitCounter)

#Region ".ctors and Default Settings"

''' <summary>
''' Schema first, then defaults, then MarkNew so Save inserts.
''' </summary>
Public Sub New()
SetSQLProps()
InitSetDefaults()
MarkNew()
End Sub

Public Sub New(ByVal useDatabaseDefaults As Boolean)
SetSQLProps()
If useDatabaseDefaults
ForceDefaults()
End If
MarkNew()
End Sub

''' <summary>
''' Loads an existing row by its ID key, overwriting the defaults just applied.
''' </summary>
Public Sub New(ByVal keyID As Object)
SetSQLProps()
InitSetDefaults()
LoadByKey(keyID)
End Sub

Public Sub New(ByVal columnName As String, ByVal columnValue As Object)
SetSQLProps()
InitSetDefaults()
LoadByParam(columnName, columnValue)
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
If BaseSchema Is Nothing
SetSQLProps
End If
Return BaseSchema
End Get
End Property

''' <summary>
''' Built once while the schema is uninitialized, then stored in BaseSchema and registered under
''' "HitCounter".
''' </summary>
Private Shared Sub GetTableSchema()
If Not IsSchemaInitialized
'Schema declaration
Dim schemaTable As New TableSchema.Table("HitCounter", TableType.Table, DataService.GetInstance("ClubStarterKitData"))
schemaTable.Columns = New TableSchema.TableColumnCollection()
schemaTable.SchemaName = "dbo"
'columns

Dim colvarId As New TableSchema.TableColumn(schemaTable)
' The key column is uppercase "ID" here, unlike Games; the accessors and Columns.Id use the same
' spelling.
colvarId.ColumnName = "ID"
colvarId.DataType = DbType.Int32
colvarId.MaxLength = 0
colvarId.AutoIncrement = true
colvarId.IsNullable = false
colvarId.IsPrimaryKey = true
colvarId.IsForeignKey = false
colvarId.IsReadOnly = false

schemaTable.Columns.Add(colvarId)

Dim colvarDteTime As New TableSchema.TableColumn(schemaTable)
colvarDteTime.ColumnName = "DteTime"
colvarDteTime.DataType = DbType.DateTime
colvarDteTime.MaxLength = 0
colvarDteTime.AutoIncrement = false
colvarDteTime.IsNullable = false
colvarDteTime.IsPrimaryKey = false
colvarDteTime.IsForeignKey = false
colvarDteTime.IsReadOnly = false

schemaTable.Columns.Add(colvarDteTime)

Dim colvarPage As New TableSchema.TableColumn(schemaTable)
colvarPage.ColumnName = "Page"
colvarPage.DataType = DbType.String
' Page uses -1 as its length, unlike the fixed 50 of Username.
colvarPage.MaxLength = -1
colvarPage.AutoIncrement = false
colvarPage.IsNullable = false
colvarPage.IsPrimaryKey = false
colvarPage.IsForeignKey = false
colvarPage.IsReadOnly = false

schemaTable.Columns.Add(colvarPage)

Dim colvarUsername As New TableSchema.TableColumn(schemaTable)
colvarUsername.ColumnName = "Username"
colvarUsername.DataType = DbType.String
colvarUsername.MaxLength = 50
colvarUsername.AutoIncrement = false
' Username is nullable, so hits can be recorded without a user.
colvarUsername.IsNullable = true
colvarUsername.IsPrimaryKey = false
colvarUsername.IsForeignKey = false
colvarUsername.IsReadOnly = false

schemaTable.Columns.Add(colvarUsername)

BaseSchema = schemaTable
'add this schema to the provider
'so we can query it later
DataService.Providers("ClubStarterKitData").AddSchema("HitCounter",schemaTable)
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
' Column strings must match the schema's ColumnName values exactly.
Return GetColumnValue(Of Integer)("ID")
End Get
Set
SetColumnValue("ID", value)
End Set
End Property

<XmlAttribute("DteTime")> _
Public Property DteTime() As Date
Get
Return GetColumnValue(Of Date)("DteTime")
End Get
Set
SetColumnValue("DteTime", value)
End Set
End Property

<XmlAttribute("Page")> _
Public Property Page() As String
Get
Return GetColumnValue(Of String)("Page")
End Get
Set
SetColumnValue("Page", value)
End Set
End Property

<XmlAttribute("Username")> _
Public Property Username() As String
Get
Return GetColumnValue(Of String)("Username")
End Get
Set
SetColumnValue("Username", value)
End Set
End Property


#End Region

#Region "Columns Struct"
Public Structure Columns

''' <summary>
''' A Visual Basic structure needs at least one instance member; this field only satisfies that.
''' </summary>
Dim x As Integer

Public Shared Id As String = "ID"
Public Shared DteTime As String = "DteTime"
Public Shared Page As String = "Page"
Public Shared Username As String = "Username"

End Structure
#End Region


#Region "ObjectDataSource support"


''' <summary>
''' Inserts a record, can be used with the Object Data Source
''' </summary>
Public Shared Sub Insert(varDteTime as Date,varPage as String,varUsername as String)
' ID is auto-increment, so it is not assigned; the name passed to Save comes from the web user or
' the thread principal.
Dim item As New HitCounter()

item.DteTime = varDteTime

item.Page = varPage

item.Username = varUsername


If System.Web.HttpContext.Current IsNot Nothing Then
        item.Save(System.Web.HttpContext.Current.User.Identity.Name)
    Else
        item.Save(System.Threading.Thread.CurrentPrincipal.Identity.Name)
    End If
End Sub

''' <summary>
''' Updates a record, can be used with the Object Data Source
''' </summary>
Public Shared Sub Update(varId as Integer,varDteTime as Date,varPage as String,varUsername as String)
Dim item As New HitCounter()

item.Id = varId

item.DteTime = varDteTime

item.Page = varPage

item.Username = varUsername

' Marking the object not new makes Save update the row whose ID is varId, overwriting all three
' columns.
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
''' Controller class for HitCounter
''' </summary>
<System.ComponentModel.DataObject()> _
Public Class HitCounterController

' Preload our schema..
Dim thisSchemaLoad As HitCounter = New HitCounter()
 Private strUserName As String = String.Empty
    Protected ReadOnly Property UserName() As String
        Get
            ' Cached once non-empty; an empty name triggers a fresh lookup on the next read.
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
Public Function FetchAll() As HitCounterCollection
  Dim coll As New HitCounterCollection()
' Loads every hit row; the reader is closed by LoadAndCloseReader.
Dim qry As New Query(HitCounter.Schema)
coll.LoadAndCloseReader(qry.ExecuteReader())
Return coll
End Function

<DataObjectMethod(DataObjectMethodType.Select , True)> _
Public Function FetchByID(Id as Object) As HitCounterCollection
' Returns a collection that is empty if no row has this ID.
Dim coll As HitCounterCollection = New HitCounterCollection().Where("ID", Id).Load
Return coll  
End Function

<DataObjectMethod(DataObjectMethodType.Select , True)> _
Public Function FetchByQuery(qry As Query) As HitCounterCollection
Dim coll As New HitCounterCollection()
coll.LoadAndCloseReader( qry.ExecuteReader() )
Return coll
End Function

<DataObjectMethod(DataObjectMethodType.Delete , True)> _
Public Function Delete(Id as Object) As Boolean
' True only when the returned count is exactly 1.
Return (HitCounter.Delete(Id) = 1)
End Function

<DataObjectMethod(DataObjectMethodType.Delete , False)> _
Public Function Destroy(Id as Object) As Boolean
Return (HitCounter.Destroy(Id) = 1)
End Function

<DataObjectMethod(DataObjectMethodType.Insert , True)> _
Public Sub Insert(DteTime as Date,Page as String,Username as String)

Dim item As New HitCounter()

item.DteTime = DteTime

item.Page = Page

item.Username = Username

  ' Visual Basic names are case-insensitive, so Username here is the parameter, not the UserName
  ' property; Save receives the supplied Username value.
  item.Save(Username)
End Sub

<DataObjectMethod(DataObjectMethodType.Update , True)> _
Public Sub Update(Id as Integer,DteTime as Date,Page as String,Username as String)
Dim item As New HitCounter()

item.Id = Id

item.DteTime = DteTime

item.Page = Page

item.Username = Username

' MarkOld turns the insert into an update for Id; as in Insert, Save gets the Username parameter
' rather than the cached property.
item.MarkOld()
item.Save(Username)
End Sub


End Class
