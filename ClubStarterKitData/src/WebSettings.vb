' Maps one row of the dbo WebSettings table, a record of site-wide configuration values, onto a
' SubSonic ActiveRecord object and a matching ActiveList collection. GetTableSchema builds the
' table layout once in code and keeps it in the shared BaseSchema. Every constructor and the
' Schema property touch it first, so queries and column access always have metadata. Each typed
' property reads or writes a named column through GetColumnValue and SetColumnValue, using names
' from the Columns structure. The shared Insert and Update methods fill every column from their
' arguments and save under the current user's name.
Imports SubSonic
Imports System.Xml.Serialization

''' <summary>
''' Strongly-typed collection for the WebSettings class.
''' </summary>
<Serializable()> _
Public Class WebSettingsCollection
    Inherits ActiveList(Of WebSettings, WebSettingsCollection)
End Class

''' <summary>
''' One instance holds one WebSettings row. Whether Save inserts or updates depends on the new or
''' old mark, which the constructor sets and a caller can change, as Update below does.
''' </summary>
<Serializable()> _
Public Class WebSettings
    Inherits ActiveRecord(Of WebSettings)
#Region ".ctors and Default Settings"
    
    ''' <summary>
    ''' Blank record for inserting. SetSQLProps comes first so the defaults applied by
    ''' InitSetDefaults run against a built schema. MarkNew makes a later Save insert a row rather
    ''' than update one.
    ''' </summary>
    Public Sub New()
        SetSQLProps
        InitSetDefaults
        MarkNew
    End Sub
    
    ''' <summary>
    ''' When useDatabaseDefaults is False, no defaults are applied at all, not even those
    ''' InitSetDefaults would set, so columns stay unset until assigned. True calls ForceDefaults
    ''' instead. Either way the record is marked new.
    ''' </summary>
    Public Sub New(ByVal useDatabaseDefaults As Boolean)
        SetSQLProps
        If useDatabaseDefaults then
            ForceDefaults
        End If
        MarkNew
    End Sub
    
    ''' <summary>
    ''' Loads the row whose primary key, the ID column, equals keyID. MarkNew is not called, so a
    ''' record loaded this way saves as an update. Defaults are set before the load and are replaced
    ''' by whatever the load reads.
    ''' </summary>
    Public Sub New(ByVal keyID As Object )
        SetSQLProps
        InitSetDefaults
        LoadByKey( keyID )
    End Sub
    
    ''' <summary>
    ''' Loads by any single column, for example passing Columns.Webmaster with a value to look up by
    ''' that column. columnName should be one of the names in the Columns structure so it matches
    ''' the schema.
    ''' </summary>
    Public Sub New(ByVal columnName As String, ByVal columnValue As Object)
        SetSQLProps
        InitSetDefaults
        LoadByParam(columnName,columnValue)
    End Sub
    
    ''' <summary>
    ''' Only the constructors that want defaults call this; the useDatabaseDefaults constructor
    ''' skips it.
    ''' </summary>
    Private Sub InitSetDefaults()
        SetDefaults
    End Sub
    
#End Region

    
#Region "Schema and Query Accessor"
    
    ''' <summary>
    ''' Every constructor and the Schema getter call this. Repeated calls do no rebuilding, because
    ''' GetTableSchema only builds while IsSchemaInitialized is false.
    ''' </summary>
    Protected Shared Sub SetSQLProps()
        GetTableSchema()
    End Sub
    
    ''' <summary>
    ''' Lazy accessor: the first read builds the schema if no constructor has run yet. That lets
    ''' CreateQuery and the controller's queries use it without first creating a record.
    ''' </summary>
    Public Shared ReadOnly Property Schema() As TableSchema.Table
    Get
         If BaseSchema Is Nothing Then
            SetSQLProps
         End If
        Return BaseSchema
    End Get
    End Property
    
    ''' <summary>
    ''' Builds the table description one column at a time. The order of the last steps matters:
    ''' BaseSchema is assigned, then the table is registered with the ClubStarterKitData provider
    ''' under the name WebSettings, which lets queries resolve it by name. Every column is declared
    ''' non-nullable, so each must hold a value by the time the row reaches the database.
    ''' </summary>
    Private Shared Sub GetTableSchema()
        If Not IsSchemaInitialized
            'Schema declaration
            Dim tbl As TableSchema.Table = New TableSchema.Table("WebSettings", TableType.Table, DataService.GetInstance("ClubStarterKitData"))
            tbl.Columns = New TableSchema.TableColumnCollection()
            tbl.SchemaName = "dbo"
            'columns
            
            Dim colvarId As TableSchema.TableColumn = New TableSchema.TableColumn(tbl)
            ' ID is the auto-incrementing primary key. That is why the Insert methods never assign
            ' it and why Update must.
            colvarId.ColumnName = "ID"
            colvarId.DataType = DbType.Int32
            ' Fixed-size types such as Int32 and Boolean carry MaxLength 0, because a length
            ' applies only to string columns.
            colvarId.MaxLength = 0
            colvarId.AutoIncrement = true
            colvarId.IsNullable = false
            colvarId.IsPrimaryKey = true
            colvarId.IsForeignKey = false
            colvarId.IsReadOnly = false
            
            tbl.Columns.Add(colvarId)
            
            Dim colvarName As TableSchema.TableColumn = New TableSchema.TableColumn(tbl)
            ' String columns here declare MaxLength 50, so a value longer than 50 characters
            ' exceeds the declared column size.
            colvarName.ColumnName = "Name"
            colvarName.DataType = DbType.String
            colvarName.MaxLength = 50
            colvarName.AutoIncrement = false
            colvarName.IsNullable = false
            colvarName.IsPrimaryKey = false
            colvarName.IsForeignKey = false
            colvarName.IsReadOnly = false
            
            tbl.Columns.Add(colvarName)
            
            Dim colvarSlogan As TableSchema.TableColumn = New TableSchema.TableColumn(tbl)
            colvarSlogan.ColumnName = "Slogan"
            colvarSlogan.DataType = DbType.String
            colvarSlogan.MaxLength = 50
            colvarSlogan.AutoIncrement = false
            colvarSlogan.IsNullable = false
            colvarSlogan.IsPrimaryKey = false
            colvarSlogan.IsForeignKey = false
            colvarSlogan.IsReadOnly = false
            
            tbl.Columns.Add(colvarSlogan)
            
            Dim colvarCopyright As TableSchema.TableColumn = New TableSchema.TableColumn(tbl)
            colvarCopyright.ColumnName = "Copyright"
            colvarCopyright.DataType = DbType.String
            colvarCopyright.MaxLength = 50
            colvarCopyright.AutoIncrement = false
            colvarCopyright.IsNullable = false
            colvarCopyright.IsPrimaryKey = false
            colvarCopyright.IsForeignKey = false
            colvarCopyright.IsReadOnly = false
            
            tbl.Columns.Add(colvarCopyright)
            
            Dim colvarAddress As TableSchema.TableColumn = New TableSchema.TableColumn(tbl)
            colvarAddress.ColumnName = "Address"
            colvarAddress.DataType = DbType.String
            colvarAddress.MaxLength = 50
            colvarAddress.AutoIncrement = false
            colvarAddress.IsNullable = false
            colvarAddress.IsPrimaryKey = false
            colvarAddress.IsForeignKey = false
            colvarAddress.IsReadOnly = false
            
            tbl.Columns.Add(colvarAddress)
            
            Dim colvarSiteURL As TableSchema.TableColumn = New TableSchema.TableColumn(tbl)
            colvarSiteURL.ColumnName = "SiteURL"
            colvarSiteURL.DataType = DbType.String
            ' SiteURL is the only string column without the 50 limit; it declares -1 instead of a
            ' positive length.
            colvarSiteURL.MaxLength = -1
            colvarSiteURL.AutoIncrement = false
            colvarSiteURL.IsNullable = false
            colvarSiteURL.IsPrimaryKey = false
            colvarSiteURL.IsForeignKey = false
            colvarSiteURL.IsReadOnly = false
            
            tbl.Columns.Add(colvarSiteURL)
            
            Dim colvarMailServer As TableSchema.TableColumn = New TableSchema.TableColumn(tbl)
            colvarMailServer.ColumnName = "MailServer"
            colvarMailServer.DataType = DbType.String
            colvarMailServer.MaxLength = 50
            colvarMailServer.AutoIncrement = false
            colvarMailServer.IsNullable = false
            colvarMailServer.IsPrimaryKey = false
            colvarMailServer.IsForeignKey = false
            colvarMailServer.IsReadOnly = false
            
            tbl.Columns.Add(colvarMailServer)
            
            Dim colvarMailUsername As TableSchema.TableColumn = New TableSchema.TableColumn(tbl)
            colvarMailUsername.ColumnName = "MailUsername"
            colvarMailUsername.DataType = DbType.String
            colvarMailUsername.MaxLength = 50
            colvarMailUsername.AutoIncrement = false
            colvarMailUsername.IsNullable = false
            colvarMailUsername.IsPrimaryKey = false
            colvarMailUsername.IsForeignKey = false
            colvarMailUsername.IsReadOnly = false
            
            tbl.Columns.Add(colvarMailUsername)
            
            Dim colvarMailPassword As TableSchema.TableColumn = New TableSchema.TableColumn(tbl)
            colvarMailPassword.ColumnName = "MailPassword"
            colvarMailPassword.DataType = DbType.String
            colvarMailPassword.MaxLength = 50
            colvarMailPassword.AutoIncrement = false
            colvarMailPassword.IsNullable = false
            colvarMailPassword.IsPrimaryKey = false
            colvarMailPassword.IsForeignKey = false
            colvarMailPassword.IsReadOnly = false
            
            tbl.Columns.Add(colvarMailPassword)
            
            Dim colvarEmailVerification As TableSchema.TableColumn = New TableSchema.TableColumn(tbl)
            colvarEmailVerification.ColumnName = "EmailVerification"
            ' The Boolean columns are on/off flags. Besides ID, the only Int32 columns are
            ' PageSize, ModerationLevel and CurrentSeason.
            colvarEmailVerification.DataType = DbType.Boolean
            colvarEmailVerification.MaxLength = 0
            colvarEmailVerification.AutoIncrement = false
            colvarEmailVerification.IsNullable = false
            colvarEmailVerification.IsPrimaryKey = false
            colvarEmailVerification.IsForeignKey = false
            colvarEmailVerification.IsReadOnly = false
            
            tbl.Columns.Add(colvarEmailVerification)
            
            Dim colvarAdminVerification As TableSchema.TableColumn = New TableSchema.TableColumn(tbl)
            colvarAdminVerification.ColumnName = "AdminVerification"
            colvarAdminVerification.DataType = DbType.Boolean
            colvarAdminVerification.MaxLength = 0
            colvarAdminVerification.AutoIncrement = false
            colvarAdminVerification.IsNullable = false
            colvarAdminVerification.IsPrimaryKey = false
            colvarAdminVerification.IsForeignKey = false
            colvarAdminVerification.IsReadOnly = false
            
            tbl.Columns.Add(colvarAdminVerification)
            
            Dim colvarPageSize As TableSchema.TableColumn = New TableSchema.TableColumn(tbl)
            colvarPageSize.ColumnName = "PageSize"
            colvarPageSize.DataType = DbType.Int32
            colvarPageSize.MaxLength = 0
            colvarPageSize.AutoIncrement = false
            colvarPageSize.IsNullable = false
            colvarPageSize.IsPrimaryKey = false
            colvarPageSize.IsForeignKey = false
            colvarPageSize.IsReadOnly = false
            
            tbl.Columns.Add(colvarPageSize)
            
            Dim colvarReportCMS As TableSchema.TableColumn = New TableSchema.TableColumn(tbl)
            colvarReportCMS.ColumnName = "ReportCMS"
            colvarReportCMS.DataType = DbType.Boolean
            colvarReportCMS.MaxLength = 0
            colvarReportCMS.AutoIncrement = false
            colvarReportCMS.IsNullable = false
            colvarReportCMS.IsPrimaryKey = false
            colvarReportCMS.IsForeignKey = false
            colvarReportCMS.IsReadOnly = false
            
            tbl.Columns.Add(colvarReportCMS)
            
            Dim colvarWebmaster As TableSchema.TableColumn = New TableSchema.TableColumn(tbl)
            colvarWebmaster.ColumnName = "Webmaster"
            colvarWebmaster.DataType = DbType.String
            colvarWebmaster.MaxLength = 50
            colvarWebmaster.AutoIncrement = false
            colvarWebmaster.IsNullable = false
            colvarWebmaster.IsPrimaryKey = false
            colvarWebmaster.IsForeignKey = false
            colvarWebmaster.IsReadOnly = false
            
            tbl.Columns.Add(colvarWebmaster)
            
            Dim colvarIsHighestWinner As TableSchema.TableColumn = New TableSchema.TableColumn(tbl)
            colvarIsHighestWinner.ColumnName = "IsHighestWinner"
            colvarIsHighestWinner.DataType = DbType.Boolean
            colvarIsHighestWinner.MaxLength = 0
            colvarIsHighestWinner.AutoIncrement = false
            colvarIsHighestWinner.IsNullable = false
            colvarIsHighestWinner.IsPrimaryKey = false
            colvarIsHighestWinner.IsForeignKey = false
            colvarIsHighestWinner.IsReadOnly = false
            
            tbl.Columns.Add(colvarIsHighestWinner)
            
            Dim colvarModerationLevel As TableSchema.TableColumn = New TableSchema.TableColumn(tbl)
            colvarModerationLevel.ColumnName = "ModerationLevel"
            colvarModerationLevel.DataType = DbType.Int32
            colvarModerationLevel.MaxLength = 0
            colvarModerationLevel.AutoIncrement = false
            colvarModerationLevel.IsNullable = false
            colvarModerationLevel.IsPrimaryKey = false
            colvarModerationLevel.IsForeignKey = false
            colvarModerationLevel.IsReadOnly = false
            
            tbl.Columns.Add(colvarModerationLevel)
            
            Dim colvarCurrentSeason As TableSchema.TableColumn = New TableSchema.TableColumn(tbl)
            colvarCurrentSeason.ColumnName = "CurrentSeason"
            colvarCurrentSeason.DataType = DbType.Int32
            colvarCurrentSeason.MaxLength = 0
            colvarCurrentSeason.AutoIncrement = false
            colvarCurrentSeason.IsNullable = false
            colvarCurrentSeason.IsPrimaryKey = false
            colvarCurrentSeason.IsForeignKey = false
            colvarCurrentSeason.IsReadOnly = false
            
            tbl.Columns.Add(colvarCurrentSeason)
            
            ' Assigned before registration, so Schema returns the same table object that the
            ' provider holds.
            BaseSchema = tbl
            'add this schema to the provider
            'so we can query it later
            DataService.Providers("ClubStarterKitData").AddSchema("WebSettings",tbl)
        End If
    End Sub
    
    ''' <summary>
    ''' Returns a Query over the whole table. Reading Schema here ensures the table is built before
    ''' the query is constructed.
    ''' </summary>
    Public Shared Function CreateQuery() As Query
        Return New Query(Schema)
    End Function
#End Region

    
#Region "Props"
    
    ''' <summary>
    ''' Each property below is a thin typed wrapper. The getter reads the stored value with
    ''' GetColumnValue(Of T), and the setter records it with SetColumnValue, both keyed by the
    ''' matching Columns name. The XmlAttribute markers make XmlSerializer write each value as an
    ''' attribute of the same name.
    ''' </summary>
    <XmlAttribute("Id")>
    Public Property Id As Integer 
        Get
            Return GetColumnValue(Of Integer)(Columns.Id)
        End Get
        Set(ByVal value As Integer)
            SetColumnValue(Columns.Id, value)
        End Set
    End Property
  
    <XmlAttribute("Name")>
    Public Property Name As String 
        Get
            Return GetColumnValue(Of String)(Columns.Name)
        End Get
        Set(ByVal value As String)
            SetColumnValue(Columns.Name, value)
        End Set
    End Property
  
    <XmlAttribute("Slogan")>
    Public Property Slogan As String 
        Get
            Return GetColumnValue(Of String)(Columns.Slogan)
        End Get
        Set(ByVal value As String)
            SetColumnValue(Columns.Slogan, value)
        End Set
    End Property
  
    <XmlAttribute("Copyright")>
    Public Property Copyright As String 
        Get
            Return GetColumnValue(Of String)(Columns.Copyright)
        End Get
        Set(ByVal value As String)
            SetColumnValue(Columns.Copyright, value)
        End Set
    End Property
  
    <XmlAttribute("Address")>
    Public Property Address As String 
        Get
            Return GetColumnValue(Of String)(Columns.Address)
        End Get
        Set(ByVal value As String)
            SetColumnValue(Columns.Address, value)
        End Set
    End Property
  
    <XmlAttribute("SiteURL")>
    Public Property SiteURL As String 
        Get
            Return GetColumnValue(Of String)(Columns.SiteURL)
        End Get
        Set(ByVal value As String)
            SetColumnValue(Columns.SiteURL, value)
        End Set
    End Property
  
    <XmlAttribute("MailServer")>
    Public Property MailServer As String 
        Get
            Return GetColumnValue(Of String)(Columns.MailServer)
        End Get
        Set(ByVal value As String)
            SetColumnValue(Columns.MailServer, value)
        End Set
    End Property
  
    <XmlAttribute("MailUsername")>
    Public Property MailUsername As String 
        Get
            Return GetColumnValue(Of String)(Columns.MailUsername)
        End Get
        Set(ByVal value As String)
            SetColumnValue(Columns.MailUsername, value)
        End Set
    End Property
  
    <XmlAttribute("MailPassword")>
    Public Property MailPassword As String 
        Get
            Return GetColumnValue(Of String)(Columns.MailPassword)
        End Get
        Set(ByVal value As String)
            SetColumnValue(Columns.MailPassword, value)
        End Set
    End Property
  
    <XmlAttribute("EmailVerification")>
    Public Property EmailVerification As Boolean 
        Get
            Return GetColumnValue(Of Boolean)(Columns.EmailVerification)
        End Get
        Set(ByVal value As Boolean)
            SetColumnValue(Columns.EmailVerification, value)
        End Set
    End Property
  
    <XmlAttribute("AdminVerification")>
    Public Property AdminVerification As Boolean 
        Get
            Return GetColumnValue(Of Boolean)(Columns.AdminVerification)
        End Get
        Set(ByVal value As Boolean)
            SetColumnValue(Columns.AdminVerification, value)
        End Set
    End Property
  
    <XmlAttribute("PageSize")>
    Public Property PageSize As Integer 
        Get
            Return GetColumnValue(Of Integer)(Columns.PageSize)
        End Get
        Set(ByVal value As Integer)
            SetColumnValue(Columns.PageSize, value)
        End Set
    End Property
  
    <XmlAttribute("ReportCMS")>
    Public Property ReportCMS As Boolean 
        Get
            Return GetColumnValue(Of Boolean)(Columns.ReportCMS)
        End Get
        Set(ByVal value As Boolean)
            SetColumnValue(Columns.ReportCMS, value)
        End Set
    End Property
  
    <XmlAttribute("Webmaster")>
    Public Property Webmaster As String 
        Get
            Return GetColumnValue(Of String)(Columns.Webmaster)
        End Get
        Set(ByVal value As String)
            SetColumnValue(Columns.Webmaster, value)
        End Set
    End Property
  
    <XmlAttribute("IsHighestWinner")>
    Public Property IsHighestWinner As Boolean 
        Get
            Return GetColumnValue(Of Boolean)(Columns.IsHighestWinner)
        End Get
        Set(ByVal value As Boolean)
            SetColumnValue(Columns.IsHighestWinner, value)
        End Set
    End Property
  
    <XmlAttribute("ModerationLevel")>
    Public Property ModerationLevel As Integer 
        Get
            Return GetColumnValue(Of Integer)(Columns.ModerationLevel)
        End Get
        Set(ByVal value As Integer)
            SetColumnValue(Columns.ModerationLevel, value)
        End Set
    End Property
  
    <XmlAttribute("CurrentSeason")>
    Public Property CurrentSeason As Integer 
        Get
            Return GetColumnValue(Of Integer)(Columns.CurrentSeason)
        End Get
        Set(ByVal value As Integer)
            SetColumnValue(Columns.CurrentSeason, value)
        End Set
    End Property
  
#End Region

    
#Region "ObjectDataSource support"
    
    ''' <summary>
    ''' Insert entry point for ObjectDataSource. It builds a fresh record through the default
    ''' constructor, which already marks it new, so Save inserts. ID is not assigned because the
    ''' database generates it.
    ''' </summary>
    Public Shared Sub Insert(ByVal varName As String,ByVal varSlogan As String,ByVal varCopyright As String,ByVal varAddress As String,ByVal varSiteURL As String,ByVal varMailServer As String,ByVal varMailUsername As String,ByVal varMailPassword As String,ByVal varEmailVerification As Boolean,ByVal varAdminVerification As Boolean,ByVal varPageSize As Integer,ByVal varReportCMS As Boolean,ByVal varWebmaster As String,ByVal varIsHighestWinner As Boolean,ByVal varModerationLevel As Integer,ByVal varCurrentSeason As Integer)
      Dim item As WebSettings = New WebSettings()
      
	  item.Name = varName
	  
	  item.Slogan = varSlogan
	  
	  item.Copyright = varCopyright
	  
	  item.Address = varAddress
	  
	  item.SiteURL = varSiteURL
	  
	  item.MailServer = varMailServer
	  
	  item.MailUsername = varMailUsername
	  
	  item.MailPassword = varMailPassword
	  
	  item.EmailVerification = varEmailVerification
	  
	  item.AdminVerification = varAdminVerification
	  
	  item.PageSize = varPageSize
	  
	  item.ReportCMS = varReportCMS
	  
	  item.Webmaster = varWebmaster
	  
	  item.IsHighestWinner = varIsHighestWinner
	  
	  item.ModerationLevel = varModerationLevel
	  
	  item.CurrentSeason = varCurrentSeason
	  
	  ' Save receives the acting user's name. Inside an ASP.NET request it comes from the
	  ' request's user. Otherwise, for example in a console or test run where HttpContext.Current
	  ' is Nothing, it comes from the thread's principal.
	  If System.Web.HttpContext.Current IsNot Nothing Then
	    item.Save(System.Web.HttpContext.Current.User.Identity.Name)
	  Else
	    item.Save(System.Threading.Thread.CurrentPrincipal.Identity.Name)
	  End If
    End Sub
    
    ''' <summary>
    ''' Overwrites every column of the row whose ID is varId. Nothing is read from the database
    ''' first, so each stored value is replaced by the matching argument.
    ''' </summary>
    Public Shared Sub Update(ByVal varId As Integer,ByVal varName As String,ByVal varSlogan As String,ByVal varCopyright As String,ByVal varAddress As String,ByVal varSiteURL As String,ByVal varMailServer As String,ByVal varMailUsername As String,ByVal varMailPassword As String,ByVal varEmailVerification As Boolean,ByVal varAdminVerification As Boolean,ByVal varPageSize As Integer,ByVal varReportCMS As Boolean,ByVal varWebmaster As String,ByVal varIsHighestWinner As Boolean,ByVal varModerationLevel As Integer,ByVal varCurrentSeason As Integer)
      Dim item As WebSettings = New WebSettings()
      
	  ' This Id selects which row the update targets.
	  item.Id = varId
	  
	  item.Name = varName
	  
	  item.Slogan = varSlogan
	  
	  item.Copyright = varCopyright
	  
	  item.Address = varAddress
	  
	  item.SiteURL = varSiteURL
	  
	  item.MailServer = varMailServer
	  
	  item.MailUsername = varMailUsername
	  
	  item.MailPassword = varMailPassword
	  
	  item.EmailVerification = varEmailVerification
	  
	  item.AdminVerification = varAdminVerification
	  
	  item.PageSize = varPageSize
	  
	  item.ReportCMS = varReportCMS
	  
	  item.Webmaster = varWebmaster
	  
	  item.IsHighestWinner = varIsHighestWinner
	  
	  item.ModerationLevel = varModerationLevel
	  
	  item.CurrentSeason = varCurrentSeason
	  ' The default constructor marked the record new. Clearing IsNew makes Save update the
	  ' existing row; without this line, Save would insert another row instead.
	  item.IsNew = false
	  If System.Web.HttpContext.Current IsNot Nothing Then
	    item.Save(System.Web.HttpContext.Current.User.Identity.Name)
	  Else
	    item.Save(System.Threading.Thread.CurrentPrincipal.Identity.Name)
	  End If
	  
    End Sub
    
#End Region

    
#Region "Columns Struct"
    ''' <summary>
    ''' Column-name constants used by the property accessors and usable in lookups such as
    ''' LoadByParam. Each value must match the ColumnName given in GetTableSchema, or the accessors
    ''' would address a column the schema doesn't have.
    ''' </summary>
    Public Structure Columns
        
        ''' <summary>
        ''' A Visual Basic Structure must declare at least one instance member, and x satisfies that
        ''' rule; every other member is Shared.
        ''' </summary>
        Dim x As Integer
        
        Public shared Id As String = "ID"
        
        Public shared Name As String = "Name"
        
        Public shared Slogan As String = "Slogan"
        
        Public shared Copyright As String = "Copyright"
        
        Public shared Address As String = "Address"
        
        Public shared SiteURL As String = "SiteURL"
        
        Public shared MailServer As String = "MailServer"
        
        Public shared MailUsername As String = "MailUsername"
        
        Public shared MailPassword As String = "MailPassword"
        
        Public shared EmailVerification As String = "EmailVerification"
        
        Public shared AdminVerification As String = "AdminVerification"
        
        Public shared PageSize As String = "PageSize"
        
        Public shared ReportCMS As String = "ReportCMS"
        
        Public shared Webmaster As String = "Webmaster"
        
        Public shared IsHighestWinner As String = "IsHighestWinner"
        
        Public shared ModerationLevel As String = "ModerationLevel"
        
        Public shared CurrentSeason As String = "CurrentSeason"
        
    End Structure
    
#End Region

    
End Class
