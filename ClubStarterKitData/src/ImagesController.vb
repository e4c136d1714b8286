' Gives data-source controls CRUD access to the images table through DataObjectMethod-tagged
' members. Constructing the controller creates an Images record, which builds the table schema
' ahead of any fetch. Fetch methods fill an ImagesCollection from all rows, from an id filter or
' from a caller-built Query. Insert and Update populate an Images record and Save it under the
' cached UserName.
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.ComponentModel
Imports SubSonic
Imports SubSonic.Utilities
Imports System.Web
Imports System.Threading
''' <summary>
''' Controller class for Images
''' </summary>
<DataObject()> _
   Public Class ImagesController
       ' Preload our schema..
       Private thisSchemaLoad As New Images()
       Private strUserName As String = String.Empty
       ''' <summary>
       ''' Caches the acting user's name per controller instance. Because the cache test is Length =
       ''' 0, an empty name, as for an anonymous user, is looked up again on every read.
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

       <DataObjectMethod(DataObjectMethodType.Select, True)> _
       Public Function FetchAll() As ImagesCollection
           Dim coll As New ImagesCollection()
           Dim qry As New Query(Images.Schema)
           ' LoadAndCloseReader closes the reader once the rows are in the collection.
           coll.LoadAndCloseReader(qry.ExecuteReader())
           Return coll
       End Function

       <DataObjectMethod(DataObjectMethodType.Select, True)> _
       Public Function FetchByID(ByVal Id As Object) As ImagesCollection
           ' id is the primary key, so the result has at most one item, and an unknown Id yields
           ' an empty collection.
           Dim coll As ImagesCollection = New ImagesCollection().Where("id", Id).Load()
           Return coll
       End Function

       <DataObjectMethod(DataObjectMethodType.Select, True)> _
       Public Function FetchByQuery(ByVal qry As Query) As ImagesCollection
           ' Runs the caller's query unchanged. It should be built against Images.Schema, for
           ' example through Images.CreateQuery(), so that its columns match the records being
           ' loaded.
           Dim coll As New ImagesCollection()
           coll.LoadAndCloseReader(qry.ExecuteReader())
           Return coll
       End Function

       <DataObjectMethod(DataObjectMethodType.Delete, True)> _
       Public Function Delete(ByVal Id As Object) As Boolean
           ' Returns True only if exactly one row was reported affected; zero rows gives False.
           Return (Images.Delete(Id) = 1)
       End Function

       <DataObjectMethod(DataObjectMethodType.Delete, False)> _
       Public Function Destroy(ByVal Id As Object) As Boolean
           ' Uses the same one-row test as Delete but calls Destroy. The attribute marks Delete,
           ' not this method, as the default delete method.
           Return (Images.Destroy(Id) = 1)
       End Function


       <DataObjectMethod(DataObjectMethodType.Insert, True)> _
       Public Sub Insert(ByVal Title As String, ByVal Largeimage As Byte(), ByVal Thumbimage As Byte(), ByVal Origimage As Byte(), ByVal Album As Integer, ByVal Notes As String)
           Dim item As New Images()

           item.Title = Title

           item.Largeimage = Largeimage

           item.Thumbimage = Thumbimage

           item.Origimage = Origimage

           item.Album = Album

           item.Notes = Notes

           ' Id is not set because the key is auto-increment, and the new record makes Save
           ' insert.
           item.Save(UserName)
       End Sub

       <DataObjectMethod(DataObjectMethodType.Update, True)> _
       Public Sub Update(ByVal Id As Integer, ByVal Title As String, ByVal Largeimage As Byte(), ByVal Thumbimage As Byte(), ByVal Origimage As Byte(), ByVal Album As Integer, ByVal Notes As String)
           Dim item As New Images()

           item.Id = Id

           item.Title = Title

           item.Largeimage = Largeimage

           item.Thumbimage = Thumbimage

           item.Origimage = Origimage

           item.Album = Album

           item.Notes = Notes

           ' MarkOld flags the record as existing, so Save updates row Id. Every column, including
           ' the image arrays, is written from the arguments.
           item.MarkOld()
           item.Save(UserName)
       End Sub


   End Class
