' Maps the MembersThreads table onto a SubSonic active record and a typed list of those records,
' pairing a member with a thread along with a last-read time and a watch flag. The schema is
' described in code once, kept in the shared BaseSchema and registered with the ClubStarterKitData
' provider before any record is used. The key is the pair memberid and threadid, each also a
' foreign key, and two properties fetch the related MemberInfo and Threads records on demand. The
' shared Insert and Update wrappers fill a new record from arguments and save it under the current
' user's name.
Imports System.ComponentModel
Imports System.Xml.Serialization
Imports SubSonic

''' <summary>
''' Strongly-typed collection for the MembersThreads class.
''' </summary>
<Serializable()> _
Public Class MembersThreadsCollection
    Inherits ActiveList(Of MembersThreads, MembersThreadsCollection)
    Public Sub New()
    End Sub
End Class

''' <summary>
''' This is an ActiveRecord class which wraps the MembersThreads table.
''' </summary>
<Serializable()> _
Public Class MembersThreads
    Inherits ActiveRecord(Of MembersThreads)
    
    #Region ".ctors and Default Settings"
    
    ''' <summary>
    ''' As in the other constructors, the schema is set up first; MarkNew makes the next Save an
    ''' insert.
    ''' </summary>
    Public Sub New()
        SetSQLProps()
        InitSetDefaults()
        MarkNew()
    End Sub
    
    Public Sub New(ByVal useDatabaseDefaults As Boolean)
        SetSQLProps()
        If useDatabaseDefaults Then
            ForceDefaults()
        End If
        MarkNew()
    End Sub
    
    Public Sub New(ByVal keyID As Object)
        SetSQLProps()
        InitSetDefaults()
        LoadByKey(keyID)
    End Sub
    
    ''' <summary>
    ''' Loads by one column; columnName must match a registered name, for example Columns.Threadid.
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
    
    #Region "Schema and Query Accessor"
    
    Public Shared ReadOnly Property Schema() As TableSchema.Table
        Get
            If BaseSchema Is Nothing Then
                SetSQLProps()
            End If
            Return BaseSchema
        End Get
    End Property
    
    Private Shared Sub GetTableSchema() 
        
        ' Builds and registers the column list only on the first call; later constructors skip
        ' straight past it.
        If Not IsSchemaInitialized Then
            'Schema declaration
            Dim schema As TableSchema.Table
            schema = New TableSchema.Table("MembersThreads", TableType.Table, DataService.GetInstance("ClubStarterKitData"))
            schema.Columns = New TableSchema.TableColumnCollection
            schema.SchemaName = "dbo"
            'columns
            
            Dim colvarMemberid As New TableSchema.TableColumn(schema)
            colvarMemberid.ColumnName = "memberid"
            colvarMemberid.DataType = DbType.Guid
            colvarMemberid.MaxLength = 0
            colvarMemberid.AutoIncrement = False
            colvarMemberid.IsNullable = False
            ' memberid and threadid are both primary key columns, so a row is identified by the
            ' pair; each is also a foreign key, to MemberInfo and to Threads.
            colvarMemberid.IsPrimaryKey = True
            colvarMemberid.IsForeignKey = True
            colvarMemberid.IsReadOnly = False
            
                colvarMemberid.ForeignKeyTableName = "MemberInfo"
            schema.Columns.Add(colvarMemberid)
            
            Dim colvarThreadid As New TableSchema.TableColumn(schema)
            colvarThreadid.ColumnName = "threadid"
            colvarThreadid.DataType = DbType.Int32
            colvarThreadid.MaxLength = 0
            colvarThreadid.AutoIncrement = False
            colvarThreadid.IsNullable = False
            colvarThreadid.IsPrimaryKey = True
            colvarThreadid.IsForeignKey = True
            colvarThreadid.IsReadOnly = False
            
                colvarThreadid.ForeignKeyTableName = "Threads"
            schema.Columns.Add(colvarThreadid)
            
            Dim colvarLastread As New TableSchema.TableColumn(schema)
            colvarLastread.ColumnName = "lastread"
            colvarLastread.DataType = DbType.DateTime
            colvarLastread.MaxLength = 0
            colvarLastread.AutoIncrement = False
            ' lastread is not nullable and declares no DefaultSetting, unlike watch, so Insert and
            ' Update always pass a value for it.
            colvarLastread.IsNullable = False
            colvarLastread.IsPrimaryKey = False
            colvarLastread.IsForeignKey = False
            colvarLastread.IsReadOnly = False
            
            schema.Columns.Add(colvarLastread)
            
            Dim colvarWatch As New TableSchema.TableColumn(schema)
            colvarWatch.ColumnName = "watch"
            colvarWatch.DataType = DbType.Boolean
            colvarWatch.MaxLength = 0
            colvarWatch.AutoIncrement = False
            colvarWatch.IsNullable = False
            colvarWatch.IsPrimaryKey = False
            colvarWatch.IsForeignKey = False
            colvarWatch.IsReadOnly = False
            colvarWatch.DefaultSetting = "((0))"
            schema.Columns.Add(colvarWatch)
            
            ' BaseSchema is what the Schema accessor checks; registering with the provider lets
            ' later queries find the table by name.
            BaseSchema = schema
            'add this schema to the provider
            'so we can query it later
            DataService.Providers("ClubStarterKitData").AddSchema("MembersThreads",schema)
        End If
    End Sub
    
    Public Shared Function CreateQuery() As Query
        Return New Query(Schema)
    End Function
    
    #End Region
    
    #Region "Props"
    
    <XmlAttribute("Memberid")> _
	Public Property Memberid() As Guid
		Get
			Return GetColumnValue(Of Guid)("memberid")
		End Get
		Set
			SetColumnValue("memberid", value)
		End Set
	End Property
  
	<XmlAttribute("Threadid")> _
	Public Property Threadid() As Integer
		Get
			Return GetColumnValue(Of Integer)("threadid")
		End Get
		Set
			SetColumnValue("threadid", value)
		End Set
	End Property
  
	<XmlAttribute("Lastread")> _
	Public Property Lastread() As DateTime
		Get
			Return GetColumnValue(Of DateTime)("lastread")
		End Get
		Set
			SetColumnValue("lastread", value)
		End Set
	End Property
  
	<XmlAttribute("Watch")> _
	Public Property Watch() As Boolean
		Get
			Return GetColumnValue(Of Boolean)("watch")
		End Get
		Set
			SetColumnValue("watch", value)
		End Set
	End Property
  
	#Region "ForeignKey Properties"
	
    ''' <summary>
    ''' The getter runs a fetch by the current memberid on every read, without caching; the setter
    ''' copies only the key from the given object, so value must not be Nothing and the related
    ''' record is not saved.
    ''' </summary>
    Public Property MemberInfo() As MemberInfo
		Get
			Return MemberInfo.FetchByID(Me.Memberid)
		End Get
		Set
			SetColumnValue("memberid", value.Memberid)
		End Set
	End Property
	
    ''' <summary>
    ''' Same pattern for the thread: each read fetches by Threadid, and assigning a Threads object
    ''' only copies its Threadid into this row.
    ''' </summary>
    Public Property Threads() As Threads
		Get
			Return Threads.FetchByID(Me.Threadid)
		End Get
		Set
			SetColumnValue("threadid", value.Threadid)
		End Set
	End Property
	#End Region
	
	
    #End Region
    
    #Region "De and Re-serialization Methods"
    
    #End Region
    
    #Region "Aggregate accessors"
    
    #End Region
    
    #Region "PrimaryKey Methods"
    
    #End Region
    
    #Region "Foreign Keys"
    
    #End Region
    
    #Region "Convenience Setters"
    
    #End Region
    
    #Region "Create and Update wrappers"
    
    ''' <summary>
    ''' Uses the parameterless constructor, so the record is marked new and Save inserts the member
    ''' and thread pair.
    ''' </summary>
    Public Shared Sub Insert(ByVal varMemberid As Guid,ByVal varThreadid As Integer,ByVal varLastread As DateTime,ByVal varWatch As Boolean)
        Dim item As New MembersThreads()
        
            item.Memberid = varMemberid
        
            item.Threadid = varThreadid
        
            item.Lastread = varLastread
        
            item.Watch = varWatch
        
        If System.Web.HttpContext.Current IsNot Nothing Then
            item.Save(System.Web.HttpContext.Current.User.Identity.Name)
        Else
            item.Save(System.Threading.thread.CurrentPrincipal.Identity.Name)
        End If
    End Sub
    
    Public Shared Sub Update(ByVal varMemberid As Guid,ByVal varThreadid As Integer,ByVal varLastread As DateTime,ByVal varWatch As Boolean)
        Dim item As New MembersThreads()
        	
		item.Memberid = varMemberid
		
		item.Threadid = varThreadid
		
		item.Lastread = varLastread
		
		item.Watch = varWatch
		
	    ' Clearing IsNew makes Save update the existing row matched by the memberid and threadid
	    ' pair instead of inserting.
	    item.IsNew = False
		
        If System.Web.HttpContext.Current IsNot Nothing Then
            item.Save(System.Web.HttpContext.Current.User.Identity.Name)
        Else
            item.Save(System.Threading.thread.CurrentPrincipal.Identity.Name)
        End If
    End Sub
    
    #End Region

    #Region "Columns Struct"
    Public Structure Columns
	''' <summary>
	''' Needed because a Visual Basic structure must have at least one instance member; the column
	''' names are the shared fields.
	''' </summary>
	Public x as Integer
       Public Shared Memberid As String = "memberid"
       Public Shared Threadid As String = "threadid"
       Public Shared Lastread As String = "lastread"
       Public Shared Watch As String = "watch"
    End Structure
    
    #End Region
    
End Class
