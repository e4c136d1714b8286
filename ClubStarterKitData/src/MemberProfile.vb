' Maps the MemberProfile table of the ClubStarterKitData provider onto a SubSonic active record
' and a typed list of those records. The table's columns are described in code once, kept in the
' shared BaseSchema and registered with the provider, and every constructor and the Schema
' accessor trigger that build before the record is used. Each property reads or writes one column
' through the base class's column store, keyed by the column's lowercase name. The shared Insert
' and Update wrappers fill a fresh record from their arguments and save it under the current
' user's name, differing only in whether the record is flagged as new.
Imports System.ComponentModel
Imports System.Xml.Serialization
Imports SubSonic

''' <summary>
''' Strongly-typed collection for the MemberProfile class.
''' </summary>
<Serializable()> _
Public Class MemberProfileCollection
    Inherits ActiveList(Of MemberProfile, MemberProfileCollection)
    ''' <summary>
    ''' Public parameterless constructor, so callers such as the controller can create an empty list
    ''' with New before loading it.
    ''' </summary>
    Public Sub New()
    End Sub
End Class

''' <summary>
''' This is an ActiveRecord class which wraps the MemberProfile table.
''' </summary>
<Serializable()> _
Public Class MemberProfile
    Inherits ActiveRecord(Of MemberProfile)
    
    #Region ".ctors and Default Settings"
    
    ''' <summary>
    ''' SetSQLProps runs first in every constructor so the shared schema is in place before
    ''' defaults, loads or column access; MarkNew then flags the blank record so its next Save
    ''' inserts a row.
    ''' </summary>
    Public Sub New()
        SetSQLProps()
        InitSetDefaults()
        MarkNew()
    End Sub
    
    ''' <summary>
    ''' With useDatabaseDefaults True, ForceDefaults is called instead of SetDefaults; with False
    ''' neither runs, so the record starts without any defaults applied.
    ''' </summary>
    Public Sub New(ByVal useDatabaseDefaults As Boolean)
        SetSQLProps()
        If useDatabaseDefaults Then
            ForceDefaults()
        End If
        MarkNew()
    End Sub
    
    ''' <summary>
    ''' Loads the row whose primary key, memberid, equals keyID; MarkNew is not called, so the
    ''' loaded record is treated as an existing row.
    ''' </summary>
    Public Sub New(ByVal keyID As Object)
        SetSQLProps()
        InitSetDefaults()
        LoadByKey(keyID)
    End Sub
    
    ''' <summary>
    ''' Loads by any single column; columnName must match a name registered in GetTableSchema, for
    ''' example Columns.Signature.
    ''' </summary>
    Public Sub New(ByVal columnName As String, ByVal columnValue As Object)
        SetSQLProps()
        InitSetDefaults()
        LoadByParam(columnName,columnValue)
    End Sub
    
    ''' <summary>
    ''' Shared by three of the four constructors so they apply defaults the same way; the
    ''' useDatabaseDefaults constructor bypasses it.
    ''' </summary>
    Private Sub InitSetDefaults()
        SetDefaults()
    End Sub
    
    Protected Shared Sub SetSQLProps()
        GetTableSchema()
    End Sub
    
    #End Region
    
    #Region "Schema and Query Accessor"
    
    ''' <summary>
    ''' If no instance has been constructed yet, BaseSchema is still Nothing, so reading Schema
    ''' builds it first; this lets CreateQuery and the controller's FetchAll work before any
    ''' MemberProfile exists.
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
        
        ' The guard makes repeated constructor calls cheap: the column list is built and
        ' registered with the provider only on the first call.
        If Not IsSchemaInitialized Then
            'Schema declaration
            Dim schema As TableSchema.Table
            ' The provider name here and in the AddSchema call below is the same string, so the
            ' table is built against and registered with one provider.
            schema = New TableSchema.Table("MemberProfile", TableType.Table, DataService.GetInstance("ClubStarterKitData"))
            schema.Columns = New TableSchema.TableColumnCollection
            schema.SchemaName = "dbo"
            'columns
            
            Dim colvarMemberid As New TableSchema.TableColumn(schema)
            ' memberid is the only primary key and is not auto-incremented, so every insert must
            ' supply its Guid.
            colvarMemberid.ColumnName = "memberid"
            colvarMemberid.DataType = DbType.Guid
            colvarMemberid.MaxLength = 0
            colvarMemberid.AutoIncrement = False
            colvarMemberid.IsNullable = False
            colvarMemberid.IsPrimaryKey = True
            colvarMemberid.IsForeignKey = False
            colvarMemberid.IsReadOnly = False
            
            schema.Columns.Add(colvarMemberid)
            
            Dim colvarNewmsgthreshold As New TableSchema.TableColumn(schema)
            colvarNewmsgthreshold.ColumnName = "newmsgthreshold"
            colvarNewmsgthreshold.DataType = DbType.DateTime
            colvarNewmsgthreshold.MaxLength = 0
            colvarNewmsgthreshold.AutoIncrement = False
            colvarNewmsgthreshold.IsNullable = False
            colvarNewmsgthreshold.IsPrimaryKey = False
            colvarNewmsgthreshold.IsForeignKey = False
            colvarNewmsgthreshold.IsReadOnly = False
            ' DefaultSetting holds the column's database default as SQL text; every column after
            ' memberid declares one.
            colvarNewmsgthreshold.DefaultSetting = "('20000101')"
            schema.Columns.Add(colvarNewmsgthreshold)
            
            Dim colvarSignature As New TableSchema.TableColumn(schema)
            colvarSignature.ColumnName = "signature"
            colvarSignature.DataType = DbType.String
            ' Signature and bio are both declared with a maximum length of 1024 characters.
            colvarSignature.MaxLength = 1024
            colvarSignature.AutoIncrement = False
            colvarSignature.IsNullable = False
            colvarSignature.IsPrimaryKey = False
            colvarSignature.IsForeignKey = False
            colvarSignature.IsReadOnly = False
            colvarSignature.DefaultSetting = "('')"
            schema.Columns.Add(colvarSignature)
            
            Dim colvarBio As New TableSchema.TableColumn(schema)
            colvarBio.ColumnName = "bio"
            colvarBio.DataType = DbType.String
            colvarBio.MaxLength = 1024
            colvarBio.AutoIncrement = False
            colvarBio.IsNullable = False
            colvarBio.IsPrimaryKey = False
            colvarBio.IsForeignKey = False
            colvarBio.IsReadOnly = False
            colvarBio.DefaultSetting = "('')"
            schema.Columns.Add(colvarBio)
            
            Dim colvarSortdesc As New TableSchema.TableColumn(schema)
            colvarSortdesc.ColumnName = "sortdesc"
            colvarSortdesc.DataType = DbType.Boolean
            colvarSortdesc.MaxLength = 0
            colvarSortdesc.AutoIncrement = False
            colvarSortdesc.IsNullable = False
            colvarSortdesc.IsPrimaryKey = False
            colvarSortdesc.IsForeignKey = False
            colvarSortdesc.IsReadOnly = False
            colvarSortdesc.DefaultSetting = "((0))"
            schema.Columns.Add(colvarSortdesc)
            
            Dim colvarMsgsperpage As New TableSchema.TableColumn(schema)
            colvarMsgsperpage.ColumnName = "msgsperpage"
            colvarMsgsperpage.DataType = DbType.Int32
            colvarMsgsperpage.MaxLength = 0
            colvarMsgsperpage.AutoIncrement = False
            colvarMsgsperpage.IsNullable = False
            colvarMsgsperpage.IsPrimaryKey = False
            colvarMsgsperpage.IsForeignKey = False
            colvarMsgsperpage.IsReadOnly = False
            ' Declares a database default of 10 for msgsperpage.
            colvarMsgsperpage.DefaultSetting = "((10))"
            schema.Columns.Add(colvarMsgsperpage)
            
            Dim colvarShowavatars As New TableSchema.TableColumn(schema)
            colvarShowavatars.ColumnName = "showavatars"
            colvarShowavatars.DataType = DbType.Boolean
            colvarShowavatars.MaxLength = 0
            colvarShowavatars.AutoIncrement = False
            colvarShowavatars.IsNullable = False
            colvarShowavatars.IsPrimaryKey = False
            colvarShowavatars.IsForeignKey = False
            colvarShowavatars.IsReadOnly = False
            colvarShowavatars.DefaultSetting = "((1))"
            schema.Columns.Add(colvarShowavatars)
            
            Dim colvarShowsignatures As New TableSchema.TableColumn(schema)
            colvarShowsignatures.ColumnName = "showsignatures"
            colvarShowsignatures.DataType = DbType.Boolean
            colvarShowsignatures.MaxLength = 0
            colvarShowsignatures.AutoIncrement = False
            colvarShowsignatures.IsNullable = False
            colvarShowsignatures.IsPrimaryKey = False
            colvarShowsignatures.IsForeignKey = False
            colvarShowsignatures.IsReadOnly = False
            colvarShowsignatures.DefaultSetting = "((1))"
            schema.Columns.Add(colvarShowsignatures)
            
            Dim colvarSendwatchemails As New TableSchema.TableColumn(schema)
            colvarSendwatchemails.ColumnName = "sendwatchemails"
            colvarSendwatchemails.DataType = DbType.Boolean
            colvarSendwatchemails.MaxLength = 0
            colvarSendwatchemails.AutoIncrement = False
            colvarSendwatchemails.IsNullable = False
            colvarSendwatchemails.IsPrimaryKey = False
            colvarSendwatchemails.IsForeignKey = False
            colvarSendwatchemails.IsReadOnly = False
            colvarSendwatchemails.DefaultSetting = "((1))"
            schema.Columns.Add(colvarSendwatchemails)
            
            Dim colvarShowemail As New TableSchema.TableColumn(schema)
            colvarShowemail.ColumnName = "showemail"
            colvarShowemail.DataType = DbType.Boolean
            colvarShowemail.MaxLength = 0
            colvarShowemail.AutoIncrement = False
            colvarShowemail.IsNullable = False
            colvarShowemail.IsPrimaryKey = False
            colvarShowemail.IsForeignKey = False
            colvarShowemail.IsReadOnly = False
            colvarShowemail.DefaultSetting = "((0))"
            schema.Columns.Add(colvarShowemail)
            
            ' Storing the table in BaseSchema is what the Schema accessor checks; registering it
            ' with the provider lets queries find the table by name later.
            BaseSchema = schema
            'add this schema to the provider
            'so we can query it later
            DataService.Providers("ClubStarterKitData").AddSchema("MemberProfile",schema)
        End If
    End Sub
    
    ''' <summary>
    ''' Builds a query over the MemberProfile table; it goes through Schema, so the schema is
    ''' created first if needed.
    ''' </summary>
    Public Shared Function CreateQuery() As Query
        Return New Query(Schema)
    End Function
    
    #End Region
    
    #Region "Props"
    
    ''' <summary>
    ''' Each property reads and writes its column by the lowercase name registered in
    ''' GetTableSchema, so the two strings must stay identical; XmlAttribute makes XmlSerializer
    ''' write the value as an attribute named after the property.
    ''' </summary>
    <XmlAttribute("Memberid")> _
	Public Property Memberid() As Guid
		Get
			Return GetColumnValue(Of Guid)("memberid")
		End Get
		Set
			SetColumnValue("memberid", value)
		End Set
	End Property
  
	<XmlAttribute("Newmsgthreshold")> _
	Public Property Newmsgthreshold() As DateTime
		Get
			Return GetColumnValue(Of DateTime)("newmsgthreshold")
		End Get
		Set
			SetColumnValue("newmsgthreshold", value)
		End Set
	End Property
  
	<XmlAttribute("Signature")> _
	Public Property Signature() As String
		Get
			Return GetColumnValue(Of String)("signature")
		End Get
		Set
			SetColumnValue("signature", value)
		End Set
	End Property
  
	<XmlAttribute("Bio")> _
	Public Property Bio() As String
		Get
			Return GetColumnValue(Of String)("bio")
		End Get
		Set
			SetColumnValue("bio", value)
		End Set
	End Property
  
	<XmlAttribute("Sortdesc")> _
	Public Property Sortdesc() As Boolean
		Get
			Return GetColumnValue(Of Boolean)("sortdesc")
		End Get
		Set
			SetColumnValue("sortdesc", value)
		End Set
	End Property
  
	<XmlAttribute("Msgsperpage")> _
	Public Property Msgsperpage() As Integer
		Get
			' No range check happens here; any Integer set is what Save writes.
			Return GetColumnValue(Of Integer)("msgsperpage")
		End Get
		Set
			SetColumnValue("msgsperpage", value)
		End Set
	End Property
  
	<XmlAttribute("Showavatars")> _
	Public Property Showavatars() As Boolean
		Get
			Return GetColumnValue(Of Boolean)("showavatars")
		End Get
		Set
			SetColumnValue("showavatars", value)
		End Set
	End Property
  
	<XmlAttribute("Showsignatures")> _
	Public Property Showsignatures() As Boolean
		Get
			Return GetColumnValue(Of Boolean)("showsignatures")
		End Get
		Set
			SetColumnValue("showsignatures", value)
		End Set
	End Property
  
	<XmlAttribute("Sendwatchemails")> _
	Public Property Sendwatchemails() As Boolean
		Get
			Return GetColumnValue(Of Boolean)("sendwatchemails")
		End Get
		Set
			SetColumnValue("sendwatchemails", value)
		End Set
	End Property
  
	<XmlAttribute("Showemail")> _
	Public Property Showemail() As Boolean
		Get
			Return GetColumnValue(Of Boolean)("showemail")
		End Get
		Set
			SetColumnValue("showemail", value)
		End Set
	End Property
  
    #End Region
    
    #Region "De and Re-serialization Methods"
    
    #End Region
    
    #Region "Aggregate accessors"
    
    #End Region
    
    #Region "PrimaryKey Methods"
    
    #End Region
    
    #Region "Create and Update wrappers"
    
    ''' <summary>
    ''' Creates the record through the parameterless constructor, so it is already marked new,
    ''' copies every argument into its column and saves it as an insert.
    ''' </summary>
    Public Shared Sub Insert(ByVal varMemberid As Guid,ByVal varNewmsgthreshold As DateTime,ByVal varSignature As String,ByVal varBio As String,ByVal varSortdesc As Boolean,ByVal varMsgsperpage As Integer,ByVal varShowavatars As Boolean,ByVal varShowsignatures As Boolean,ByVal varSendwatchemails As Boolean,ByVal varShowemail As Boolean)
        Dim item As New MemberProfile()
        
            item.Memberid = varMemberid
        
            item.Newmsgthreshold = varNewmsgthreshold
        
            item.Signature = varSignature
        
            item.Bio = varBio
        
            item.Sortdesc = varSortdesc
        
            item.Msgsperpage = varMsgsperpage
        
            item.Showavatars = varShowavatars
        
            item.Showsignatures = varShowsignatures
        
            item.Sendwatchemails = varSendwatchemails
        
            item.Showemail = varShowemail
        
        ' Inside a web request the user name comes from the HttpContext user, otherwise from the
        ' thread's principal, and it is passed to Save as the acting user.
        If System.Web.HttpContext.Current IsNot Nothing Then
            item.Save(System.Web.HttpContext.Current.User.Identity.Name)
        Else
            item.Save(System.Threading.Thread.CurrentPrincipal.Identity.Name)
        End If
    End Sub
    
    ''' <summary>
    ''' Nothing is loaded first: every column is overwritten with the arguments, so callers must
    ''' pass all current values, not only the changed ones.
    ''' </summary>
    Public Shared Sub Update(ByVal varMemberid As Guid,ByVal varNewmsgthreshold As DateTime,ByVal varSignature As String,ByVal varBio As String,ByVal varSortdesc As Boolean,ByVal varMsgsperpage As Integer,ByVal varShowavatars As Boolean,ByVal varShowsignatures As Boolean,ByVal varSendwatchemails As Boolean,ByVal varShowemail As Boolean)
        Dim item As New MemberProfile()
        
            item.Memberid = varMemberid
        
            item.Newmsgthreshold = varNewmsgthreshold
        
            item.Signature = varSignature
        
            item.Bio = varBio
        
            item.Sortdesc = varSortdesc
        
            item.Msgsperpage = varMsgsperpage
        
            item.Showavatars = varShowavatars
        
            item.Showsignatures = varShowsignatures
        
            item.Sendwatchemails = varSendwatchemails
        
            item.Showemail = varShowemail
        
        ' Clearing IsNew makes Save treat the record as the existing row keyed by varMemberid
        ' instead of inserting a new one.
        item.IsNew = False
        
        If System.Web.HttpContext.Current IsNot Nothing Then
            item.Save(System.Web.HttpContext.Current.User.Identity.Name)
        Else
            item.Save(System.Threading.Thread.CurrentPrincipal.Identity.Name)
        End If
    End Sub
    
    #End Region

    #Region "Columns Struct"
    ''' <summary>
    ''' Column-name constants, so queries such as Where(MemberProfile.Columns.Bio, value) use the
    ''' registered names instead of hand-typed strings.
    ''' </summary>
    Public Structure Columns
        ''' <summary>
        ''' A Visual Basic structure must declare at least one instance member, so x only makes the
        ''' structure legal; the useful members are shared.
        ''' </summary>
        Public x As Integer
       Public Shared Memberid As String = "memberid"
       Public Shared Newmsgthreshold As String = "newmsgthreshold"
       Public Shared Signature As String = "signature"
       Public Shared Bio As String = "bio"
       Public Shared Sortdesc As String = "sortdesc"
       Public Shared Msgsperpage As String = "msgsperpage"
       Public Shared Showavatars As String = "showavatars"
       Public Shared Showsignatures As String = "showsignatures"
       Public Shared Sendwatchemails As String = "sendwatchemails"
       Public Shared Showemail As String = "showemail"
    End Structure
    
    #End Region
    
End Class
