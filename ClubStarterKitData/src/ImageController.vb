' Exposes the image table to ASP.NET data-source controls as select, delete, insert and update
' methods marked with DataObjectMethod attributes. Creating the controller constructs an Image,
' which builds and registers the table schema before any query runs. Reads load an ImageCollection
' from a reader. Writes build an Image, fill its columns and call Save with the user name cached
' in UserName.
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.ComponentModel
Imports SubSonic
Imports SubSonic.Utilities
Imports System.Web
Imports System.Threading
''' <summary>
''' Controller class for image
''' </summary>
<DataObject()> _
   Public Class ImageController
       ' Preload our schema..
       Private thisSchemaLoad As New Image()
       Private strUserName As String = String.Empty
       ''' <summary>
       ''' The name is resolved on first use and cached for the controller's lifetime. The cache
       ''' test is Length = 0, so an empty resolved name, as for an anonymous web user, leaves
       ''' strUserName empty and the lookup repeats on each read.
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
       Public Function FetchAll() As ImageCollection
           Dim coll As New ImageCollection()
           Dim qry As New Query(Image.Schema)
           ' LoadAndCloseReader closes the reader after the rows are loaded into the collection.
           coll.LoadAndCloseReader(qry.ExecuteReader())
           Return coll
       End Function

       <DataObjectMethod(DataObjectMethodType.Select, True)> _
       Public Function FetchByID(ByVal Id As Object) As ImageCollection
           ' Filters on the id key, so the collection holds one item when the row exists and none
           ' otherwise.
           Dim coll As ImageCollection = New ImageCollection().Where("id", Id).Load()
           Return coll
       End Function

       <DataObjectMethod(DataObjectMethodType.Select, True)> _
       Public Function FetchByQuery(ByVal qry As Query) As ImageCollection
           Dim coll As New ImageCollection()
           coll.LoadAndCloseReader(qry.ExecuteReader())
           Return coll
       End Function

       <DataObjectMethod(DataObjectMethodType.Delete, True)> _
       Public Function Delete(ByVal Id As Object) As Boolean
           ' Returns True only when exactly one row was reported affected. A missing id gives 0,
           ' and so False.
           Return (Image.Delete(Id) = 1)
       End Function

       <DataObjectMethod(DataObjectMethodType.Delete, False)> _
       Public Function Destroy(ByVal Id As Object) As Boolean
           ' Uses the same one-row test as Delete but calls Destroy. The attribute's False marks
           ' Delete, not this method, as the default delete method.
           Return (Image.Destroy(Id) = 1)
       End Function


       <DataObjectMethod(DataObjectMethodType.Insert, True)> _
       Public Sub Insert(ByVal Title As String, ByVal ImageFileName As String, ByVal Album As Integer, ByVal Notes As String)
           Dim item As New Image()

           item.Title = Title

           item.ImageFileName = ImageFileName

           item.Album = Album

           item.Notes = Notes

           item.Save(UserName)
       End Sub

       <DataObjectMethod(DataObjectMethodType.Update, True)> _
       Public Sub Update(ByVal Id As Integer, ByVal Title As String, ByVal ImageFileName As String, ByVal Album As Integer, ByVal Notes As String)
           Dim item As New Image()

           item.Id = Id

           item.Title = Title

           item.ImageFileName = ImageFileName

           item.Album = Album

           item.Notes = Notes

           ' MarkOld makes Save issue an update of row Id. Without it, the freshly constructed
           ' record would be inserted.
           item.MarkOld()
           item.Save(UserName)
       End Sub


   End Class
