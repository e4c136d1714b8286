' Maps the Seasons table to objects and adds typed record lists for PollVotes, Seasons and
' SpamFlag, all built on SubSonic ActiveRecord and ActiveList. Seasons builds its table schema
' once, stores it in BaseSchema and registers it with the "ClubStarterKitData" provider. Every
' constructor and the Schema property reach that step first, so column lookups, queries and saves
' always run against a built schema. SeasonsController exposes select, insert, update and delete
' methods for data-bound controls. Both write paths pass the current web or thread user name to
' Save.
Imports System
Imports System.Web
Imports System.Xml.Serialization
Imports SubSonic
Imports SubSonic.Utilities

' Strongly-typed collection for the PollVotes class.
<Serializable()> _
Public Class PollVotesCollection
    Inherits ActiveList(Of PollVotes, PollVotesCollection)
    Public Sub New()
    End Sub

End Class


    ' Strongly-typed collection for the Seasons class.
<Serializable()> _
Public Class SeasonsCollection
    Inherits ActiveList(Of Seasons, SeasonsCollection)
    Public Sub New()
    End Sub

End Class

''' <summary>
''' Active record class for the Seasons table.
''' </summary>
<Serializable()> _
Public Class Seasons
    Inherits ActiveRecord(Of Seasons)
    #Region ".ctors and Default Settings"
    
    ''' <summary>
    ''' Builds the schema before SetDefaults and MarkNew so the defaults are applied to known
    ''' columns, and then flags the record so that Save inserts it.
    ''' </summary>
    Public Sub New()
        SetSQLProps
        InitSetDefaults
        MarkNew()
    End Sub
    
    ''' <summary>
    ''' Applies the database defaults through ForceDefaults only when asked; passing False leaves
    ''' all columns unset, but the record is still marked new either way.
    ''' </summary>
    Public Sub New(ByVal useDatabaseDefaults As Boolean)
        SetSQLProps
        If useDatabaseDefaults Then
            ForceDefaults()
        End If
        MarkNew
    End Sub

    
    ''' <summary>
    ''' Loads an existing row by primary key instead of calling MarkNew. If no row matches, the
    ''' object keeps the defaults set just before.
    ''' </summary>
    Public Sub New(ByVal keyID As Object)
        SetSQLProps
        InitSetDefaults
        LoadByKey(keyID)
    End Sub

    
    ''' <summary>
    ''' Same as the key constructor, but loads the row that matches the given column name and value.
    ''' </summary>
    Public Sub New(ByVal columnName As String, ByVal columnValue As Object)
        SetSQLProps
        InitSetDefaults
        LoadByParam(columnName,columnValue)
    End Sub

    Private Sub InitSetDefaults()
        SetDefaults()
    End Sub
    
    Protected Shared Sub SetSQLProps()
        GetTableSchema()
    End Sub
   
    ''' <summary>
    ''' Builds the schema on first access, so CreateQuery and the controller can use it without
    ''' creating a Seasons first.
    ''' </summary>
    Public Shared ReadOnly Property Schema() As TableSchema.Table
        Get
            If BaseSchema Is Nothing Then
                SetSQLProps
            End If
            return BaseSchema
        End Get
    End Property
    
    ''' <summary>
    ''' The IsSchemaInitialized guard keeps this to one build, and repeat calls from each
    ''' constructor do nothing.
    ''' </summary>
    Private Shared Sub GetTableSchema()
        If Not IsSchemaInitialized Then
            'Schema declaration
            Dim tbl As TableSchema.Table
            ' Binds the table to the "ClubStarterKitData" service; the same name is used at
            ' registration below.
            tbl = New TableSchema.Table("Seasons", TableType.Table, DataService.GetInstance("ClubStarterKitData"))
            tbl.Columns = New TableSchema.TableColumnCollection
            tbl.SchemaName = "dbo"
               Dim colvarId As TableSchema.TableColumn
            colvarId = New TableSchema.TableColumn(tbl)
                colvarId.ColumnName = "ID"
                colvarId.DataType = DbType.Int32
                    colvarId.MaxLength = 0
                    ' ID is an identity primary key, so inserts leave it to the database and
                    ' updates locate the row with it.
                    colvarId.AutoIncrement = True
                    colvarId.IsNullable = False
                    colvarId.IsPrimaryKey = True
                    colvarId.IsForeignKey = False
                    colvarId.IsReadOnly = False
                    
                tbl.Columns.Add(colvarId)
                
                Dim colvarStartDate As TableSchema.TableColumn
            colvarStartDate = New TableSchema.TableColumn(tbl)
                colvarStartDate.ColumnName = "StartDate"
                colvarStartDate.DataType = DbType.DateTime
                    colvarStartDate.MaxLength = 0
                    colvarStartDate.AutoIncrement = False
                    colvarStartDate.IsNullable = False
                    colvarStartDate.IsPrimaryKey = False
                    colvarStartDate.IsForeignKey = False
                    colvarStartDate.IsReadOnly = False
                    
                tbl.Columns.Add(colvarStartDate)
                
                Dim colvarEndDate As TableSchema.TableColumn
            colvarEndDate = New TableSchema.TableColumn(tbl)
                colvarEndDate.ColumnName = "EndDate"
                colvarEndDate.DataType = DbType.DateTime
                    colvarEndDate.MaxLength = 0
                    colvarEndDate.AutoIncrement = False
                    colvarEndDate.IsNullable = False
                    colvarEndDate.IsPrimaryKey = False
                    colvarEndDate.IsForeignKey = False
                    colvarEndDate.IsReadOnly = False
                    
                tbl.Columns.Add(colvarEndDate)
                
                Dim colvarSimpleName As TableSchema.TableColumn
            colvarSimpleName = New TableSchema.TableColumn(tbl)
                colvarSimpleName.ColumnName = "SimpleName"
                colvarSimpleName.DataType = DbType.String
                    ' SimpleName is the only length-limited column, at 50 characters; the two
                    ' dates use MaxLength 0.
                    colvarSimpleName.MaxLength = 50
                    colvarSimpleName.AutoIncrement = False
                    colvarSimpleName.IsNullable = False
                    colvarSimpleName.IsPrimaryKey = False
                    colvarSimpleName.IsForeignKey = False
                    colvarSimpleName.IsReadOnly = False
                    
                tbl.Columns.Add(colvarSimpleName)
                
            ' BaseSchema is set only after all four columns are added, so Schema never returns a
            ' half-built table.
            BaseSchema = tbl
            DataService.Providers("ClubStarterKitData").AddSchema("Seasons",tbl)
        End If
    End Sub
    
    ''' <summary>
    ''' Returns an unfiltered query over Seasons that callers narrow down and can hand to
    ''' SeasonsController.FetchByQuery.
    ''' </summary>
    Public Shared Function CreateQuery() As Query
        Return New Query(Schema)
    End Function
    
    #End Region
    
    #Region "Props"
      
    <XmlAttribute("Id")> _
    Public Property Id() As Integer
        Get
            Return GetColumnValue(Of Integer)("ID")
        End Get
        Set
            SetColumnValue("ID", Value)
        End Set
    End Property
      
    <XmlAttribute("StartDate")> _
    Public Property StartDate() As DateTime
        Get
            Return GetColumnValue(Of DateTime)("StartDate")
        End Get
        Set
            SetColumnValue("StartDate", Value)
        End Set
    End Property
      
    <XmlAttribute("EndDate")> _
    Public Property EndDate() As DateTime
        Get
            Return GetColumnValue(Of DateTime)("EndDate")
        End Get
        Set
            SetColumnValue("EndDate", Value)
        End Set
    End Property
      
    <XmlAttribute("SimpleName")> _
    Public Property SimpleName() As String
        Get
            Return GetColumnValue(Of String)("SimpleName")
        End Get
        Set
            SetColumnValue("SimpleName", Value)
        End Set
    End Property
      
    #End Region
    
    
        #Region "ForeignKey Properties"
    
    ''' <summary>
    ''' Runs a new query on each call for the Teams rows whose SeasonID equals this record's Id;
    ''' nothing is cached.
    ''' </summary>
    Public Function TeamsRecords() As TeamsCollection
        Dim coll As TeamsCollection = New TeamsCollection().Where(Teams.Columns.SeasonID, Id).Load()
        Return coll
    End Function
   
    #End Region
       
    #Region "Public methods"
        
    ''' <summary>
    ''' Goes through the parameterless constructor, so the record is new and Save inserts it while
    ''' the database assigns ID.
    ''' </summary>
    Public Shared Sub Insert(varStartDate As DateTime, varEndDate As DateTime, varSimpleName As String )
        Dim item As Seasons = New Seasons()
        
        item.StartDate = varStartDate
        
        item.EndDate = varEndDate
        
        item.SimpleName = varSimpleName
        
    
        ' Outside a web request there is no HttpContext, so the thread principal's name is used as
        ' the audit user instead.
        If HttpContext.Current IsNot Nothing Then
           item.Save(HttpContext.Current.User.Identity.Name)
        Else
           item.Save(System.Threading.Thread.CurrentPrincipal.Identity.Name)
        End If
    End Sub
    
    
    ''' <summary>
    ''' Writes all three data columns for the given ID without reading the row first, so every
    ''' supplied value replaces the stored one.
    ''' </summary>
    Public Shared Sub Update(varId As Integer,varStartDate As DateTime,varEndDate As DateTime,varSimpleName As String)
        Dim item As Seasons = New Seasons()
        
            item.Id = varId
        
            item.StartDate = varStartDate
        
            item.EndDate = varEndDate
        
            item.SimpleName = varSimpleName
        
        ' Without this the new object would still be marked new, and Save would insert a second
        ' row instead of updating row varId.
        item.IsNew = False
    
        If HttpContext.Current IsNot Nothing Then
            item.Save(HttpContext.Current.User.Identity.Name)
        Else
            item.Save(System.Threading.Thread.CurrentPrincipal.Identity.Name)
        End If
    End Sub
    
    #End Region
    
    #Region "Columns Struct"
    Public Structure Columns
        
        ''' <summary>
        ''' A Visual Basic structure needs at least one instance member; the shared name constants
        ''' alone would not compile.
        ''' </summary>
        Dim x As Integer
           
        Public Shared Id As String = "ID"
        Public Shared StartDate As String = "StartDate"
        Public Shared EndDate As String = "EndDate"
        Public Shared SimpleName As String = "SimpleName"
    End Structure
    #End Region
    
End Class

    
''' <summary>
''' Controller class for Seasons
''' </summary>
<System.ComponentModel.DataObject()> _
Public Class SeasonsController
    ' Preload our schema..
    Dim thisSchemaLoad As New Seasons()
    Private strUserName As String = String.Empty
    ''' <summary>
    ''' Caches the name on first use. An empty name, as with an anonymous user, counts as not yet
    ''' read and is fetched again on each access.
    ''' </summary>
    Protected ReadOnly Property UserName() As String            
        Get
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
    
    
    <System.ComponentModel.DataObjectMethodAttribute(System.ComponentModel.DataObjectMethodType.Select, True)> _
    Public Function FetchAll() As SeasonsCollection
        Dim coll As New SeasonsCollection()
        ' Has no filter, so every Seasons row is loaded, and LoadAndCloseReader closes the reader
        ' once the rows are read.
        Dim qry As New Query(Seasons.Schema)
        coll.LoadAndCloseReader(qry.ExecuteReader())
        Return coll
    End Function
    
    <System.ComponentModel.DataObjectMethodAttribute(System.ComponentModel.DataObjectMethodType.Select, True)> _
    Public Function FetchByID(Id As Object) As SeasonsCollection
        ' An ID with no match gives an empty collection, not Nothing.
        Dim coll As SeasonsCollection = New SeasonsCollection().Where("ID", Id).Load()
        Return coll
    End Function
    
    <System.ComponentModel.DataObjectMethodAttribute(System.ComponentModel.DataObjectMethodType.Select, True)> _
    Public Function FetchByQuery(qry As Query) As SeasonsCollection
        Dim coll As New SeasonsCollection()
        coll.LoadAndCloseReader(qry.ExecuteReader())
        Return coll
    End Function
    
    <System.ComponentModel.DataObjectMethodAttribute(System.ComponentModel.DataObjectMethodType.Delete, True)> _
    Public Function Delete(Id As Object) As Boolean
       ' Returns True only when exactly one row was affected, so an ID that does not exist gives
       ' False.
       Return Seasons.Delete(Id) = 1
    End Function
    
    <System.ComponentModel.DataObjectMethodAttribute(System.ComponentModel.DataObjectMethodType.Delete, False)> _
    Public Function Destroy(Id As Object) As Boolean
       return Seasons.Destroy(Id) = 1
    End Function
    
    
    <System.ComponentModel.DataObjectMethodAttribute(System.ComponentModel.DataObjectMethodType.Insert,True)> _
    Public Sub Insert(StartDate As DateTime, EndDate As DateTime, SimpleName As String)
        Dim item As New Seasons()
        
        item.StartDate = StartDate
        
        item.EndDate = EndDate
        
        item.SimpleName = SimpleName
        
        ' The record is new, so this inserts; the UserName property supplies the web or thread
        ' user.
        item.Save(UserName)
    End Sub

    <System.ComponentModel.DataObjectMethodAttribute(System.ComponentModel.DataObjectMethodType.Update, True)> _
    Public Sub Update(Id As Integer, StartDate As DateTime, EndDate As DateTime, SimpleName As String)
        Dim item As New Seasons()
        
        item.Id = Id
        
        item.StartDate = StartDate
        
        item.EndDate = EndDate
        
        item.SimpleName = SimpleName
        
        ' MarkOld does the same job as IsNew = False in the shared Update: it makes Save update
        ' the row with this Id instead of inserting one.
        item.MarkOld()
        item.Save(UserName)
    End Sub
    
End Class

  ' Strongly-typed collection for the SpamFlag class.
<Serializable()> _
Public Class SpamFlagCollection
    Inherits ActiveList(Of SpamFlag, SpamFlagCollection)
    Public Sub New()
    End Sub

End Class
