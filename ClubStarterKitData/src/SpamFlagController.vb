' Exposes SpamFlag records to ASP.NET data-bound controls through methods tagged for
' ObjectDataSource select, insert, update and delete. Reads go through a SpamFlagCollection loaded
' from a query. Writes build a SpamFlag from the arguments and save it under a user name resolved
' once per controller instance.
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.ComponentModel

Imports SubSonic
Imports SubSonic.Utilities
 
''' <summary>
''' Controller class for SpamFlag
''' </summary>
<System.ComponentModel.DataObject> _
Public Class SpamFlagController
    ' Preload our schema..
    Private thisSchemaLoad As New SpamFlag()
    ''' <summary>
    ''' Cached per instance; an empty string means not resolved yet, so a user whose name is empty
    ''' is looked up again on every access.
    ''' </summary>
    Private strUserName As String = String.Empty
    Protected ReadOnly Property UserName() As String
        Get
            If strUserName.Length = 0 Then
                If System.Web.HttpContext.Current Is Nothing Then
                    strUserName = System.Threading.Thread.CurrentPrincipal.Identity.Name
                Else
                    strUserName = System.Web.HttpContext.Current.User.Identity.Name
                End If
            End If
            Return strUserName
        End Get
    End Property
#Region "CRUD Methods"
    
<DataObjectMethod(DataObjectMethodType.Select, True)> _
    Public Function FetchAll() As SpamFlagCollection
        Dim coll As New SpamFlagCollection
        Dim qry As New Query(SpamFlag.Schema)
        ' LoadAndCloseReader fills the collection from the reader and closes it, so no reader
        ' stays open after return.
        coll.LoadAndCloseReader(qry.ExecuteReader)
        Return coll
    End Function

    <DataObjectMethod(DataObjectMethodType.Select, True)> _
    Public Function FetchByID(ByVal Id As Object) As SpamFlagCollection
        ' Returns a collection rather than a single record, holding zero or one row since ID is
        ' the primary key.
        Dim coll As SpamFlagCollection = New SpamFlagCollection().Where("ID", Id).Load
        Return coll
    End Function

<DataObjectMethod(DataObjectMethodType.Select, True)> _
    Public Function FetchByQuery(ByVal qry As Query) As SpamFlagCollection
        Dim coll As New SpamFlagCollection
        coll.LoadAndCloseReader(qry.ExecuteReader)
        Return coll
    End Function

<DataObjectMethod(DataObjectMethodType.Delete, True)> _
    Public Function Delete(ByVal Id As Object) As Boolean
        ' True only when exactly one row is reported; an ID with no row gives zero and so False.
        Return (SpamFlag.Delete(Id) = 1)
    End Function

<DataObjectMethod(DataObjectMethodType.Delete, False)> _
    Public Function Destroy(ByVal Id As Object) As Boolean
        Return (SpamFlag.Destroy(Id) = 1)
    End Function
    
<DataObjectMethod(DataObjectMethodType.Insert, True)> _
Public Sub Insert( ByVal MessageID As Integer, ByVal ReporterKey As Guid, ByVal ModeratorKey As Guid, ByVal Reason As String, ByVal IsResolved As Boolean)

Dim item As SpamFlag = New SpamFlag()
		
item.MessageID = MessageID
		
item.ReporterKey = ReporterKey
		
item.ModeratorKey = ModeratorKey
		
item.Reason = Reason
		
item.IsResolved = IsResolved
		
    
' Id is never set, so the database assigns it on insert.
item.Save(UserName)
End Sub

<DataObjectMethod(DataObjectMethodType.Update, True)> _
    Public Sub Update(ByVal Id As Integer, ByVal MessageID As Integer, ByVal ReporterKey As Guid, ByVal ModeratorKey As Guid, ByVal Reason As String, ByVal IsResolved As Boolean)
        Dim item As SpamFlag = New SpamFlag()
        

item.Id = Id

item.MessageID = MessageID

item.ReporterKey = ReporterKey

item.ModeratorKey = ModeratorKey

item.Reason = Reason

item.IsResolved = IsResolved

     ' MarkOld does what IsNew = False does in SpamFlag.Update: Save then updates the row matching
     ' Id instead of inserting.
     item.MarkOld()


        item.Save(UserName)
    End Sub
#End Region

End Class
