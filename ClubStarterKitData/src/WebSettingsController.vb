' Exposes WebSettings rows to ASP.NET ObjectDataSource controls through instance methods tagged
' with DataObjectMethodAttribute for select, delete, insert and update. Creating a controller also
' constructs a WebSettings, which builds and registers the table schema before any method queries
' it. Insert and update copy every argument onto a new WebSettings and save it under the name
' returned by UserName.
Imports SubSonic

''' <summary>
''' Controller class for WebSettings
''' </summary>
<System.ComponentModel.DataObject()> _
Public Class WebSettingsController
    ' Preload our schema..
    Dim thisSchemaLoad As New WebSettings()
    ''' <summary>
    ''' Per-instance cache for UserName; an empty string means the name has not been looked up yet.
    ''' </summary>
    Dim strUserName As String = String.Empty
    Protected ReadOnly Property UserName() As String
        Get
            ' Resolves the name only while the cache is empty: inside a web request from the
            ' request's user, otherwise from the thread principal. An anonymous user yields an
            ' empty name, so the cache stays empty and the lookup repeats on every read.
            If strUserName.Length = 0 Then 
                If System.Web.HttpContext.Current IsNot Nothing Then
                    strUserName = System.Web.HttpContext.Current.User.Identity.Name
                Else
                    strUserName = System.Threading.Thread.CurrentPrincipal.Identity.Name
                End If
                Return strUserName
            Else
                Return strUserName
            End If
        End Get
    End Property
    
#Region "Select Methods - Fetch"
	''' <summary>
	''' Reads every row with an unfiltered Query. LoadAndCloseReader closes the reader once the
	''' collection is filled.
	''' </summary>
	<System.ComponentModel.DataObjectMethodAttribute(System.ComponentModel.DataObjectMethodType.Select, True)> _
	Public Function FetchAll() As WebSettingsCollection
	    Dim coll As New WebSettingsCollection()
        Dim qry As New Query(WebSettings.Schema)
        coll.LoadAndCloseReader(qry.ExecuteReader())
        Return coll
		
	End Function
	
	<System.ComponentModel.DataObjectMethodAttribute(System.ComponentModel.DataObjectMethodType.Select, True)> _
	Public Function FetchByID(Id As Object) As WebSettingsCollection
	    ' Filters on the ID column. Since ID is the primary key, at most one row can match.
	    Dim coll as WebSettingsCollection = new WebSettingsCollection().Where("ID", Id).Load()
        Return coll
	End Function
	
	''' <summary>
	''' Runs a Query built by the caller, for example one from WebSettings.CreateQuery() with added
	''' conditions, and loads its rows.
	''' </summary>
	<System.ComponentModel.DataObjectMethodAttribute(System.ComponentModel.DataObjectMethodType.Select, True)> _
	Public Function FetchByQuery(Byval qry As Query) As WebSettingsCollection
	    Dim coll As New WebSettingsCollection()
		coll.LoadAndCloseReader(qry.ExecuteReader())
        Return coll
    End Function
#End Region

#Region "Delete Methods"
    ''' <summary>
    ''' Deletes a record.
    ''' </summary>
    ''' <param name="Id">The Id to Delete</param>
    <System.ComponentModel.DataObjectMethodAttribute(System.ComponentModel.DataObjectMethodType.Delete, True)> _
    Public Function Delete(Id as Object) As Boolean
        ' Returns True only when the call returns exactly 1. A result of 0, for example for an Id
        ' with no row, gives False.
        Return (WebSettings.Delete(Id) = 1)
    End Function
    
    ''' <summary>
    ''' Marked false so Delete stays the default delete method for data source controls. It uses the
    ''' same exactly-one rule for its result.
    ''' </summary>
    <System.ComponentModel.DataObjectMethodAttribute(System.ComponentModel.DataObjectMethodType.Delete, false)> _
    Public Function Destroy(Id as Object) As Boolean
        Return (WebSettings.Destroy(Id) = 1)
    End Function
#End Region

#Region "Insert an item"
    
    ''' <summary>
    ''' The new record is marked new by its constructor, so Save inserts; ID is left for the
    ''' database to generate.
    ''' </summary>
    <System.ComponentModel.DataObjectMethodAttribute(System.ComponentModel.DataObjectMethodType.Insert, True)> _
    Public Sub Insert(Name As String, Slogan As String, Copyright As String, Address As String, SiteURL As String, MailServer As String, MailUsername As String, MailPassword As String, EmailVerification As Boolean, AdminVerification As Boolean, PageSize As Integer, ReportCMS As Boolean, Webmaster As String, IsHighestWinner As Boolean, ModerationLevel As Integer, CurrentSeason As Integer)
        Dim item As New WebSettings()
        item.Name = Name
		item.Slogan = Slogan
		item.Copyright = Copyright
		item.Address = Address
		item.SiteURL = SiteURL
		item.MailServer = MailServer
		item.MailUsername = MailUsername
		item.MailPassword = MailPassword
		item.EmailVerification = EmailVerification
		item.AdminVerification = AdminVerification
		item.PageSize = PageSize
		item.ReportCMS = ReportCMS
		item.Webmaster = Webmaster
		item.IsHighestWinner = IsHighestWinner
		item.ModerationLevel = ModerationLevel
		item.CurrentSeason = CurrentSeason
	
        item.Save(UserName)
    End Sub


#End Region
	
#Region "Update an item"
	
    <System.ComponentModel.DataObjectMethodAttribute(System.ComponentModel.DataObjectMethodType.Update, True)> _
    Public Sub Update(Id As Integer, Name As String, Slogan As String, Copyright As String, Address As String, SiteURL As String, MailServer As String, MailUsername As String, MailPassword As String, EmailVerification As Boolean, AdminVerification As Boolean, PageSize As Integer, ReportCMS As Boolean, Webmaster As String, IsHighestWinner As Boolean, ModerationLevel As Integer, CurrentSeason As Integer)
        Dim item As New WebSettings()
		item.Id = Id
		item.Name = Name
		item.Slogan = Slogan
		item.Copyright = Copyright
		item.Address = Address
		item.SiteURL = SiteURL
		item.MailServer = MailServer
		item.MailUsername = MailUsername
		item.MailPassword = MailPassword
		item.EmailVerification = EmailVerification
		item.AdminVerification = AdminVerification
		item.PageSize = PageSize
		item.ReportCMS = ReportCMS
		item.Webmaster = Webmaster
		item.IsHighestWinner = IsHighestWinner
		item.ModerationLevel = ModerationLevel
		item.CurrentSeason = CurrentSeason
	
        ' MarkOld switches the record from new to existing, so Save updates the row with this Id.
        ' Without it, the new mark set by the default constructor would cause an insert.
        item.MarkOld()
        item.Save(UserName)
    End Sub
#End Region
	
	
End Class
