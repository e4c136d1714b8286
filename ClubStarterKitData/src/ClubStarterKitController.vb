' Data access for a club site on SubSonic: record classes map the DownloadsInEvents and
' DownloadsInNews tables to typed properties, collection classes load sets of those records, and
' controllers marked as data objects wrap fetch, insert, update and delete for ObjectDataSource
' binding. Each record type builds its TableSchema once, stores it in BaseSchema and registers it
' with the "ClubStarterKitData" provider, and both constructors and the Schema property go through
' SetSQLProps, so the schema exists before any query or save. Controllers build queries from that
' schema and fill collections from readers. Saves pass the current user's name, taken from the web
' request or, outside one, from the thread principal. Insert paths keep records marked new, while
' update paths mark them old so Save writes to the existing row with that id.
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web
Imports System.Xml.Serialization
Imports SubSonic
Imports SubSonic.Utilities
Imports System.ComponentModel

#Region "DownloadsController"
'''<summary>
''' The DownloadsController class.
'''</summary>
<DataObject()> _
Public Class DownloadsController

    ''' <summary>
    ''' Built when the controller is constructed; its value is not read by any member of this class.
    ''' </summary>
    Dim thisSchemaLoad As Downloads = New Downloads()
    ''' <summary>
    ''' Caches the user name for this controller instance; empty means not yet resolved.
    ''' </summary>
    Dim strUserName As String = String.Empty
    
#Region "User"
    ''' <summary>
    ''' On the first read, this resolves the name of the user whose name is stored with each save.
    ''' If the resolved name is empty, the cache stays empty, so each later read resolves the name
    ''' again.
    ''' </summary>
    Protected ReadOnly Property UserName() As String
        Get
            If strUserName.Length = 0 Then
                ' HttpContext.Current is Nothing outside an ASP.NET request, for example in a
                ' background thread or a test, so the name comes from the thread's principal
                ' instead.
                If HttpContext.Current IsNot Nothing Then
                    strUserName = HttpContext.Current.User.Identity.Name
                Else
                    strUserName = Threading.Thread.CurrentPrincipal.Identity.Name
                End If
                Return strUserName
            Else
                Return strUserName
            End If
        End Get
    End Property
#End Region

#Region "ActiveRecord"
    ''' <summary>
    ''' The True argument marks this as the default Select method that ObjectDataSource offers at
    ''' design time; the other Select methods below also pass True.
    ''' </summary>
    <DataObjectMethod(DataObjectMethodType.Select, True)> _
    Public Function FetchAll() As DownloadsCollection
        Dim coll As New DownloadsCollection()
        ' A Query built from the schema alone has no filters, so it reads every row of the table.
        Dim qry As New Query(Downloads.Schema)
        ' LoadAndCloseReader fills the collection from the reader and then closes it, so no reader
        ' stays open after this returns.
        coll.LoadAndCloseReader(qry.ExecuteReader())
        Return coll
    End Function
    
    <DataObjectMethod(DataObjectMethodType.Select, True)> _
    Public Function FetchByID(Id As Object) As DownloadsCollection
        
' Filters on the "id" column and loads at once; an id with no matching row gives an empty
' collection, not Nothing.
Dim coll As DownloadsCollection = New DownloadsCollection().Where("id", Id).Load()
        Return coll
    End Function
    
    ''' <summary>
    ''' The caller's Query sets the table, filters and order; this method only runs it and loads the
    ''' rows into a DownloadsCollection.
    ''' </summary>
    <DataObjectMethod(DataObjectMethodType.Select, True)> _
    Public Function FetchByQuery(qry As Query) As DownloadsCollection
        Dim coll As New DownloadsCollection()                
        coll.LoadAndCloseReader(qry.ExecuteReader())
        Return coll
    End Function
    
    <DataObjectMethod(DataObjectMethodType.Delete, True)> _
    Public Function Delete(Id As Object) As Boolean
        ' True only when the shared call reports exactly one affected row; for example, an id with
        ' no row gives 0 and so False.
        Return (Downloads.Delete(Id) = 1)
    End Function
    
    ''' <summary>
    ''' Registered as a non-default Delete method, so ObjectDataSource picks Delete above unless it
    ''' is told to use this one.
    ''' </summary>
    <DataObjectMethod(DataObjectMethodType.Delete, False)> _
    Public Function Destroy(Id As Object) As Boolean
        Return (Downloads.Destroy(Id) = 1)
    End Function
    
    ''' <summary>
    ''' Builds a new record without setting Id, then saves it; the record stays new, so Save inserts
    ''' a row.
    ''' </summary>
    <DataObjectMethod(DataObjectMethodType.Insert, True)> _
    Public Sub Insert(Url As String, Title As String)
        Dim item As New Downloads()
        
item.Url = Url
item.Title = Title

item.Save(UserName)
    End Sub
    
    ''' <summary>
    ''' Writes to an existing row: for example, Update(7, url, title) stores the given Url and Title
    ''' on the row whose id is 7.
    ''' </summary>
    <DataObjectMethod(DataObjectMethodType.Update, True)> _
    Public Sub Update(Id As Integer, Url As String, Title As String)
        Dim item As New Downloads()

item.Id = Id
item.Url = Url
item.Title = Title

        ' A freshly constructed record counts as new, and Save would insert it; MarkOld makes Save
        ' update the row with this Id instead.
        item.MarkOld()
  item.Save(UserName)
    End Sub
#End Region
    
End Class
#End Region


#Region "DownloadsInEvents"
'''<summary>
''' Strongly-typed collection for the DownloadsInEvents class.
'''</summary>
<Serializable()> _
Public Class DownloadsInEventsCollection
Inherits ActiveList(Of DownloadsInEvents, DownloadsInEventsCollection)
End Class
''' <summary>
''' This is an ActiveRecord class which wraps the DownloadsInEvents table.
''' </summary>
<Serializable()> _
Public Class DownloadsInEvents
Inherits ActiveRecord(Of DownloadsInEvents)

#Region "Constructors"
''' <summary>
''' Builds the schema, applies column defaults and marks the record new, so a later Save inserts it.
''' </summary>
Public Sub New()
    SetSQLProps()
    InitSetDefaults()
    MarkNew()
End Sub

''' <summary>
''' When useDatabaseDefaults is True, ForceDefaults is used instead of SetDefaults; when False,
''' neither defaults call runs, but the record is still marked new.
''' </summary>
Public Sub New(useDatabaseDefaults As Boolean)
    SetSQLProps()
    If (useDatabaseDefaults) Then
        ForceDefaults()
    End If
    MarkNew()
End Sub    

''' <summary>
''' Loads the row whose primary key (the id column) equals keyID. This constructor does not call
''' MarkNew.
''' </summary>
Public Sub New(keyID As Object)
    SetSQLProps()
    InitSetDefaults()
    LoadByKey(keyID)
End Sub

''' <summary>
''' Loads a record by matching columnName against columnValue, after defaults are set; the name must
''' match a ColumnName declared in GetTableSchema, such as "eventid".
''' </summary>
Public Sub New(columnName As String, columnValue As Object)
    SetSQLProps()
    InitSetDefaults()
    LoadByParam(columnName, columnValue)
End Sub

Private Sub InitSetDefaults()
    SetDefaults()
End Sub
#End Region

#Region "Schema and Query Accessor"
 
''' <summary>
''' Every constructor calls this first, so BaseSchema is filled before LoadByKey, LoadByParam or
''' Save needs it.
''' </summary>
Protected Shared Sub SetSQLProps() 
   GetTableSchema()    
End Sub

''' <summary>
''' Builds the schema lazily when a shared caller, such as the controllers or CreateQuery, reaches
''' it before any instance has been constructed.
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
    ' The IsSchemaInitialized guard means the table and its provider registration are built only
    ' once, however many records are constructed.
    If Not IsSchemaInitialized Then        
        'Schema declaration
        Dim tbl = New TableSchema.Table("DownloadsInEvents", TableType.Table, DataService.GetInstance("ClubStarterKitData"))
        tbl.Columns = New TableSchema.TableColumnCollection()
        tbl.SchemaName = "dbo"
        'columns
        
        Dim colvarId As TableSchema.TableColumn = New TableSchema.TableColumn(tbl)
        ' The column names are the strings used by GetColumnValue, SetColumnValue, Where and the
        ' Columns structure, so renaming one means changing all of them.
        colvarId.ColumnName = "id"
        colvarId.DataType = DbType.Int32
        colvarId.MaxLength = 0
        ' The database assigns id, so the insert paths leave Id unset and the update paths set it
        ' to choose the row.
        colvarId.AutoIncrement = True
        colvarId.IsNullable = False
        colvarId.IsPrimaryKey = True
        colvarId.IsForeignKey = False
        colvarId.IsReadOnly = False
        tbl.Columns.Add(colvarId)
        
        Dim colvarEventid As TableSchema.TableColumn = New TableSchema.TableColumn(tbl)
        ' This is a non-nullable Int32 that is not flagged as a foreign key in the schema; the
        ' code sets no link to an events table.
        colvarEventid.ColumnName = "eventid"
        colvarEventid.DataType = DbType.Int32
        colvarEventid.MaxLength = 0
        colvarEventid.AutoIncrement = False
        colvarEventid.IsNullable = False
        colvarEventid.IsPrimaryKey = False
        colvarEventid.IsForeignKey = False
        colvarEventid.IsReadOnly = False
        tbl.Columns.Add(colvarEventid)
        
        Dim colvarDownloadid As TableSchema.TableColumn = New TableSchema.TableColumn(tbl)
        colvarDownloadid.ColumnName = "downloadid"
        colvarDownloadid.DataType = DbType.Int32
        colvarDownloadid.MaxLength = 0
        colvarDownloadid.AutoIncrement = False
        colvarDownloadid.IsNullable = False
        colvarDownloadid.IsPrimaryKey = False
        colvarDownloadid.IsForeignKey = False
        colvarDownloadid.IsReadOnly = False
        tbl.Columns.Add(colvarDownloadid)
        
        ' Set before provider registration, so the Schema property returns this table from now on.
        BaseSchema = tbl
        'add this schema to the provider
        DataService.Providers("ClubStarterKitData").AddSchema("DownloadsInEvents", tbl)
    End If
End Sub

''' <summary>
''' Goes through Schema rather than BaseSchema, so a query can be made before any record exists.
''' </summary>
Public Shared Function CreateQuery() As Query
    Return New Query(Schema)
End Function

#End Region

#Region "Props"

''' <summary>
''' With XmlAttribute, XML serialization writes this value as an attribute named "Id", not as a
''' child element.
''' </summary>
<XmlAttribute("Id")> _
Public Property Id() As Integer 
Get
   ' Reads by the column name "id"; a name missing from the schema fails at run time, not at
   ' compile time.
   Return GetColumnValue(Of Integer)("id") 
End Get
Set(value As Integer ) 
   SetColumnValue("id", value)
End Set
End Property

<XmlAttribute("Eventid")> _
Public Property Eventid() As Integer 
Get
   Return GetColumnValue(Of Integer)("eventid") 
End Get
Set(value As Integer ) 
   SetColumnValue("eventid", value)
End Set
End Property

<XmlAttribute("Downloadid")> _
Public Property Downloadid() As Integer 
Get
   Return GetColumnValue(Of Integer)("downloadid") 
End Get
Set(value As Integer ) 
   SetColumnValue("downloadid", value)
End Set
End Property

#End Region

#Region "ObjectDataSource support"
''' <summary>
''' This shared helper does the same job as the controller's Insert, but it looks up the user name
''' on every call and keeps no cache.
''' </summary>
Public Shared Sub Insert(varEventid As Integer, varDownloadid As Integer)
    Dim item As DownloadsInEvents = New DownloadsInEvents()
    
    item.Eventid = varEventid
    item.Downloadid = varDownloadid
    
    ' Same request-or-thread rule for the user name as the controllers' UserName property.
    If HttpContext.Current IsNot Nothing Then
        item.Save(HttpContext.Current.User.Identity.Name)
    Else
        item.Save(Threading.Thread.CurrentPrincipal.Identity.Name)
    End If
End Sub

''' <summary>
''' For example, Update(4, 2, 9) sets eventid 2 and downloadid 9 on the row with id 4.
''' </summary>
Public Shared Sub Update(varId As Integer, varEventid As Integer, varDownloadid As Integer)
    Dim item As DownloadsInEvents = New DownloadsInEvents()
    
    item.Id = varId
    item.Eventid = varEventid
    item.Downloadid = varDownloadid
    
    ' Setting IsNew to False does what MarkOld does in the controllers: Save updates the row keyed
    ' by Id instead of inserting.
    item.IsNew = False
    If HttpContext.Current IsNot Nothing Then
        item.Save(HttpContext.Current.User.Identity.Name)
    Else
        item.Save(Threading.Thread.CurrentPrincipal.Identity.Name)
    End If
End Sub
#End Region

#Region "Columns Struct"
''' <summary>
''' Shared strings that give the column names, so callers can build queries without typing the
''' literals.
''' </summary>
Public Structure Columns
    ''' <summary>
    ''' A Visual Basic Structure must declare at least one non-shared member variable, and this
    ''' field meets that rule; it holds no data.
    ''' </summary>
    Dim x As Integer
    Shared Id As String = "id"
    Shared Eventid As String = "eventid"
    Shared Downloadid As String = "downloadid"
End Structure

#End Region

End Class

#End Region


#Region "DownloadsInEventsController"
'''<summary>
''' The DownloadsInEventsController class.
'''</summary>
<DataObject()> _
Public Class DownloadsInEventsController

    ''' <summary>
    ''' Constructing a DownloadsInEvents runs SetSQLProps, so creating the controller builds and
    ''' registers the table schema.
    ''' </summary>
    Dim thisSchemaLoad As DownloadsInEvents = New DownloadsInEvents()
    Dim strUserName As String = String.Empty
    
#Region "User"
    ''' <summary>
    ''' Same lazy, per-instance caching as in DownloadsController; an empty name is resolved again
    ''' on each read.
    ''' </summary>
    Protected ReadOnly Property UserName() As String
        Get
            If strUserName.Length = 0 Then
                If HttpContext.Current IsNot Nothing Then
                    strUserName = HttpContext.Current.User.Identity.Name
                Else
                    strUserName = Threading.Thread.CurrentPrincipal.Identity.Name
                End If
                Return strUserName
            Else
                Return strUserName
            End If
        End Get
    End Property
#End Region

#Region "ActiveRecord"
    ''' <summary>
    ''' Reads every DownloadsInEvents row through an unfiltered query on the shared schema.
    ''' </summary>
    <DataObjectMethod(DataObjectMethodType.Select, True)> _
    Public Function FetchAll() As DownloadsInEventsCollection
        Dim coll As New DownloadsInEventsCollection()
        Dim qry As New Query(DownloadsInEvents.Schema)
        coll.LoadAndCloseReader(qry.ExecuteReader())
        Return coll
    End Function
    
    <DataObjectMethod(DataObjectMethodType.Select, True)> _
    Public Function FetchByID(Id As Object) As DownloadsInEventsCollection
        
' Because id is the primary key, this collection holds zero or one record.
Dim coll As DownloadsInEventsCollection = New DownloadsInEventsCollection().Where("id", Id).Load()
        Return coll
    End Function
    
    <DataObjectMethod(DataObjectMethodType.Select, True)> _
    Public Function FetchByQuery(qry As Query) As DownloadsInEventsCollection
        Dim coll As New DownloadsInEventsCollection()                
        coll.LoadAndCloseReader(qry.ExecuteReader())
        Return coll
    End Function
    
    <DataObjectMethod(DataObjectMethodType.Delete, True)> _
    Public Function Delete(Id As Object) As Boolean
        ' True only for exactly one affected row, so a missing id gives False rather than an
        ' exception from this method.
        Return (DownloadsInEvents.Delete(Id) = 1)
    End Function
    
    <DataObjectMethod(DataObjectMethodType.Delete, False)> _
    Public Function Destroy(Id As Object) As Boolean
        Return (DownloadsInEvents.Destroy(Id) = 1)
    End Function
    
    ''' <summary>
    ''' Id is left unset because the database assigns it on insert.
    ''' </summary>
    <DataObjectMethod(DataObjectMethodType.Insert, True)> _
    Public Sub Insert(Eventid As Integer, Downloadid As Integer)
        Dim item As New DownloadsInEvents()
        
item.Eventid = Eventid
item.Downloadid = Downloadid

item.Save(UserName)
    End Sub
    
    ''' <summary>
    ''' Each column is set from the arguments, and the row to update is chosen by Id.
    ''' </summary>
    <DataObjectMethod(DataObjectMethodType.Update, True)> _
    Public Sub Update(Id As Integer, Eventid As Integer, Downloadid As Integer)
        Dim item As New DownloadsInEvents()

item.Id = Id
item.Eventid = Eventid
item.Downloadid = Downloadid

        ' Without MarkOld, the new record would be inserted as a duplicate instead of updating row
        ' Id.
        item.MarkOld()
  item.Save(UserName)
    End Sub
#End Region
    
End Class
#End Region


#Region "DownloadsInNews"
'''<summary>
''' Strongly-typed collection for the DownloadsInNews class.
'''</summary>
<Serializable()> _
Public Class DownloadsInNewsCollection
Inherits ActiveList(Of DownloadsInNews, DownloadsInNewsCollection)
End Class
''' <summary>
''' This is an ActiveRecord class which wraps the DownloadsInNews table.
''' </summary>
<Serializable()> _
Public Class DownloadsInNews
Inherits ActiveRecord(Of DownloadsInNews)

#Region "Constructors"
''' <summary>
''' Same constructor pattern as DownloadsInEvents: schema, defaults, then marked new for insert.
''' </summary>
Public Sub New()
    SetSQLProps()
    InitSetDefaults()
    MarkNew()
End Sub

''' <summary>
''' If useDatabaseDefaults is False, no defaults are applied before MarkNew.
''' </summary>
Public Sub New(useDatabaseDefaults As Boolean)
    SetSQLProps()
    If (useDatabaseDefaults) Then
        ForceDefaults()
    End If
    MarkNew()
End Sub    

Public Sub New(keyID As Object)
    SetSQLProps()
    InitSetDefaults()
    LoadByKey(keyID)
End Sub

Public Sub New(columnName As String, columnValue As Object)
    SetSQLProps()
    InitSetDefaults()
    LoadByParam(columnName, columnValue)
End Sub

Private Sub InitSetDefaults()
    SetDefaults()
End Sub
#End Region

#Region "Schema and Query Accessor"
 
Protected Shared Sub SetSQLProps() 
   GetTableSchema()    
End Sub

Public Shared ReadOnly Property Schema() As TableSchema.Table
Get
  If BaseSchema Is Nothing Then
SetSQLProps()
  End If		
        Return BaseSchema				
End Get
End Property

''' <summary>
''' Builds the three-column DownloadsInNews schema (id, newsid and downloadid) only once, guarded by
''' IsSchemaInitialized.
''' </summary>
Private Shared Sub GetTableSchema() 
    If Not IsSchemaInitialized Then        
        'Schema declaration
        Dim tbl = New TableSchema.Table("DownloadsInNews", TableType.Table, DataService.GetInstance("ClubStarterKitData"))
        tbl.Columns = New TableSchema.TableColumnCollection()
        tbl.SchemaName = "dbo"
        'columns
        
        Dim colvarId As TableSchema.TableColumn = New TableSchema.TableColumn(tbl)
        colvarId.ColumnName = "id"
        colvarId.DataType = DbType.Int32
        colvarId.MaxLength = 0
        colvarId.AutoIncrement = True
        colvarId.IsNullable = False
        colvarId.IsPrimaryKey = True
        colvarId.IsForeignKey = False
        colvarId.IsReadOnly = False
        tbl.Columns.Add(colvarId)
        
        ' This is a non-nullable Int32 with no foreign-key flag in the schema.
        Dim colvarNewsid As TableSchema.TableColumn = New TableSchema.TableColumn(tbl)
        colvarNewsid.ColumnName = "newsid"
        colvarNewsid.DataType = DbType.Int32
        colvarNewsid.MaxLength = 0
        colvarNewsid.AutoIncrement = False
        colvarNewsid.IsNullable = False
        colvarNewsid.IsPrimaryKey = False
        colvarNewsid.IsForeignKey = False
        colvarNewsid.IsReadOnly = False
        tbl.Columns.Add(colvarNewsid)
        
        Dim colvarDownloadid As TableSchema.TableColumn = New TableSchema.TableColumn(tbl)
        colvarDownloadid.ColumnName = "downloadid"
        colvarDownloadid.DataType = DbType.Int32
        colvarDownloadid.MaxLength = 0
        colvarDownloadid.AutoIncrement = False
        colvarDownloadid.IsNullable = False
        colvarDownloadid.IsPrimaryKey = False
        colvarDownloadid.IsForeignKey = False
        colvarDownloadid.IsReadOnly = False
        tbl.Columns.Add(colvarDownloadid)
        
        ' After this assignment, the Schema property stops calling SetSQLProps.
        BaseSchema = tbl
        'add this schema to the provider
        DataService.Providers("ClubStarterKitData").AddSchema("DownloadsInNews", tbl)
    End If
End Sub

''' <summary>
''' Returns an unfiltered query on DownloadsInNews, which callers can narrow before passing it to
''' FetchByQuery.
''' </summary>
Public Shared Function CreateQuery() As Query
    Return New Query(Schema)
End Function

#End Region

#Region "Props"

<XmlAttribute("Id")> _
Public Property Id() As Integer 
Get
   Return GetColumnValue(Of Integer)("id") 
End Get
Set(value As Integer ) 
   SetColumnValue("id", value)
End Set
End Property

''' <summary>
''' Serialized as the XML attribute "Newsid"; it maps to the lowercase column "newsid".
''' </summary>
<XmlAttribute("Newsid")> _
Public Property Newsid() As Integer 
Get
   Return GetColumnValue(Of Integer)("newsid") 
End Get
Set(value As Integer ) 
   SetColumnValue("newsid", value)
End Set
End Property

<XmlAttribute("Downloadid")> _
Public Property Downloadid() As Integer 
Get
   Return GetColumnValue(Of Integer)("downloadid") 
End Get
Set(value As Integer ) 
   SetColumnValue("downloadid", value)
End Set
End Property

#End Region

#Region "ObjectDataSource support"
''' <summary>
''' Inserts a link between a news id and a download id; for example, Insert(3, 12) adds a row with
''' newsid 3 and downloadid 12.
''' </summary>
Public Shared Sub Insert(varNewsid As Integer, varDownloadid As Integer)
    Dim item As DownloadsInNews = New DownloadsInNews()
    
    item.Newsid = varNewsid
    item.Downloadid = varDownloadid
    
    If HttpContext.Current IsNot Nothing Then
        item.Save(HttpContext.Current.User.Identity.Name)
    Else
        item.Save(Threading.Thread.CurrentPrincipal.Identity.Name)
    End If
End Sub

''' <summary>
''' Rewrites newsid and downloadid on the row whose id equals varId.
''' </summary>
Public Shared Sub Update(varId As Integer, varNewsid As Integer, varDownloadid As Integer)
    Dim item As DownloadsInNews = New DownloadsInNews()
    
    item.Id = varId
    item.Newsid = varNewsid
    item.Downloadid = varDownloadid
    
    ' Without this line, Save would treat the record as new and insert it instead of updating row
    ' varId.
    item.IsNew = False
    If HttpContext.Current IsNot Nothing Then
        item.Save(HttpContext.Current.User.Identity.Name)
    Else
        item.Save(Threading.Thread.CurrentPrincipal.Identity.Name)
    End If
End Sub
#End Region

#Region "Columns Struct"
Public Structure Columns
    ''' <summary>
    ''' This field only meets the Visual Basic rule that a Structure needs a non-shared member
    ''' variable.
    ''' </summary>
    Dim x As Integer
    Shared Id As String = "id"
    Shared Newsid As String = "newsid"
    Shared Downloadid As String = "downloadid"
End Structure

#End Region

End Class

#End Region


#Region "DownloadsInNewsController"
'''<summary>
''' The DownloadsInNewsController class.
'''</summary>
<DataObject()> _
Public Class DownloadsInNewsController

    ''' <summary>
    ''' Constructing a DownloadsInNews here builds and registers its schema when the controller is
    ''' created.
    ''' </summary>
    Dim thisSchemaLoad As DownloadsInNews = New DownloadsInNews()
    Dim strUserName As String = String.Empty
    
#Region "User"
    ''' <summary>
    ''' Resolved from the request user or the thread principal, then cached for this controller
    ''' instance unless it is empty.
    ''' </summary>
    Protected ReadOnly Property UserName() As String
        Get
            If strUserName.Length = 0 Then
                If HttpContext.Current IsNot Nothing Then
                    strUserName = HttpContext.Current.User.Identity.Name
                Else
                    strUserName = Threading.Thread.CurrentPrincipal.Identity.Name
                End If
                Return strUserName
            Else
                Return strUserName
            End If
        End Get
    End Property
#End Region

#Region "ActiveRecord"
    <DataObjectMethod(DataObjectMethodType.Select, True)> _
    Public Function FetchAll() As DownloadsInNewsCollection
        Dim coll As New DownloadsInNewsCollection()
        Dim qry As New Query(DownloadsInNews.Schema)
        coll.LoadAndCloseReader(qry.ExecuteReader())
        Return coll
    End Function
    
    ''' <summary>
    ''' Filters DownloadsInNews on the primary key, so the result has at most one record.
    ''' </summary>
    <DataObjectMethod(DataObjectMethodType.Select, True)> _
    Public Function FetchByID(Id As Object) As DownloadsInNewsCollection
        
Dim coll As DownloadsInNewsCollection = New DownloadsInNewsCollection().Where("id", Id).Load()
        Return coll
    End Function
    
    <DataObjectMethod(DataObjectMethodType.Select, True)> _
    Public Function FetchByQuery(qry As Query) As DownloadsInNewsCollection
        Dim coll As New DownloadsInNewsCollection()                
        coll.LoadAndCloseReader(qry.ExecuteReader())
        Return coll
    End Function
    
    <DataObjectMethod(DataObjectMethodType.Delete, True)> _
    Public Function Delete(Id As Object) As Boolean
        ' True when exactly one row is reported as affected; any other count gives False.
        Return (DownloadsInNews.Delete(Id) = 1)
    End Function
    
    <DataObjectMethod(DataObjectMethodType.Delete, False)> _
    Public Function Destroy(Id As Object) As Boolean
        Return (DownloadsInNews.Destroy(Id) = 1)
    End Function
    
    ''' <summary>
    ''' Leaves the record marked new, so Save inserts it and the database assigns id.
    ''' </summary>
    <DataObjectMethod(DataObjectMethodType.Insert, True)> _
    Public Sub Insert(Newsid As Integer, Downloadid As Integer)
        Dim item As New DownloadsInNews()
        
item.Newsid = Newsid
item.Downloadid = Downloadid

item.Save(UserName)
    End Sub
    
    ''' <summary>
    ''' For example, Update(5, 8, 2) sets newsid 8 and downloadid 2 on row 5.
    ''' </summary>
    <DataObjectMethod(DataObjectMethodType.Update, True)> _
    Public Sub Update(Id As Integer, Newsid As Integer, Downloadid As Integer)
        Dim item As New DownloadsInNews()

item.Id = Id
item.Newsid = Newsid
item.Downloadid = Downloadid

        ' MarkOld makes Save update the existing row with this Id, not insert a new one.
        item.MarkOld()
  item.Save(UserName)
    End Sub
#End Region
    
End Class
#End Region


#Region "GamesCollection"
'''<summary>
''' Strongly-typed collection for the Games class.
'''</summary>
<Serializable()> _
Public Class GamesCollection
Inherits ActiveList(Of Games, GamesCollection)
End Class

#End Region
