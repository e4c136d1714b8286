' Exposes Locations to data-bound controls as a data object with select, insert, update and delete
' methods. Fetches run a SubSonic query or filter and load a LocationsCollection. Insert and
' Update copy their arguments onto a new Locations record and save it under the name from
' UserName. The field initializer creates one Locations record per controller, so that table's
' schema is registered before the methods run.
Option Explicit On 
Option Strict On

Imports System
Imports System.Xml.Serialization
Imports SubSonic
Imports SubSonic.Utilities
Imports System.ComponentModel
'/ <summary>
'/ Controller class for Locations
'/ </summary>
<System.ComponentModel.DataObject()> _
Public Class LocationsController

        ' Preload our schema..
        Dim thisSchemaLoad As Locations = New Locations()
        ''' <summary>
        ''' Stays empty until UserName is first read. Once a non-empty name is found, it is reused
        ''' for the life of this controller.
        ''' </summary>
        Private strUserName As String = String.Empty
        Protected ReadOnly Property UserName() As String
            Get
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

#Region "Fetch"
        <DataObjectMethod(DataObjectMethodType.[Select], True)> _
        Public Function FetchAll() As LocationsCollection
            Dim coll As New LocationsCollection()
            Dim qry As New Query(Locations.Schema)
            coll.LoadAndCloseReader(qry.ExecuteReader())
            Return coll
        End Function

        <DataObjectMethod(DataObjectMethodType.[Select], True)> _
        Public Function FetchByID(ByVal Id As Object) As LocationsCollection
            ' Because id is the primary key, filtering on it yields at most one row, and an
            ' unknown id gives an empty collection.
            Dim coll As LocationsCollection = New LocationsCollection(). _
                Where("id", Id). _
                Load()
            Return coll
        End Function

        <DataObjectMethod(DataObjectMethodType.[Select], True)> _
        Public Function FetchByQuery(ByVal qry As Query) As LocationsCollection
            Dim coll As New LocationsCollection()
            ' The caller's query decides which rows load, and the reader is closed after loading.
            coll.LoadAndCloseReader(qry.ExecuteReader())

            Return coll
        End Function
#End Region

#Region "Delete"
        <DataObjectMethod(DataObjectMethodType.Delete, True)> _
        Public Function Delete(ByVal Id As Object) As Boolean
            ' Reports success only when exactly one row is affected. For example,
            ' Locations.Delete(3) returning 1 gives True, and returning 0 gives False.
            Return (Locations.Delete(Id) = 1)
        End Function

        <DataObjectMethod(DataObjectMethodType.Delete, False)> _
        Public Function Destroy(ByVal Id As Object) As Boolean
            Return (Locations.Destroy(Id) = 1)
        End Function

#End Region

#Region "Insert an item"

        <DataObjectMethod(DataObjectMethodType.Insert, True)> _
        Public Sub Insert(ByVal Title As String, ByVal Description As String, ByVal LinkURL As String, ByVal Photo As Integer, ByVal Directions As String, ByVal Address As String)

            Dim item As New Locations()

            item.Title = Title
            item.Description = Description
            item.LinkURL = LinkURL
            item.Photo = Photo
            item.Directions = Directions
            item.Address = Address

            ' No Id is set here, because the id column auto-increments.
            item.Save(UserName)
        End Sub
#End Region

#Region "Update an item"

        <DataObjectMethod(DataObjectMethodType.Update, True)> _
        Public Sub Update(ByVal Id As Integer, ByVal Title As String, ByVal Description As String, ByVal LinkURL As String, ByVal Photo As Integer, ByVal Directions As String, ByVal Address As String)

            Dim item As New Locations()

            item.Id = Id
            item.Title = Title
            item.Description = Description
            item.LinkURL = LinkURL
            item.Photo = Photo
            item.Directions = Directions
            item.Address = Address
            ' MarkOld turns this unloaded record into an update of the row with the given Id;
            ' without it, Save would insert a new row.
            item.MarkOld()

            item.Save(UserName)
        End Sub
#End Region


End Class
