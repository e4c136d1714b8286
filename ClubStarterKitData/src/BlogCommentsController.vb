' Binds BlogComments rows to data-source controls through methods tagged as select, insert, update
' and delete operations. Reads run queries against BlogComments.Schema and load a
' BlogCommentsCollection. Writes fill a new record and save it under the name from UserName, which
' is looked up once and then reused.
Imports System
Imports SubSonic
Imports SubSonic.Utilities
Imports System.ComponentModel
Imports System.Web


''' <summary>
''' Controller class for BlogComments
''' </summary>
<System.ComponentModel.DataObject()> _
Public Class BlogCommentsController
    ' Preload our schema..
    Private thisSchemaLoad As New BlogComments()
''' <summary>
''' Holds the first non-empty name for the life of the controller. An empty result, such as one from
''' an anonymous principal, is looked up again on every read.
''' </summary>
Private strUserName As String = String.Empty
    Protected ReadOnly Property UserName() As String
        Get

            If strUserName.Length = 0 Then
                ' HttpContext.Current is Nothing outside a web request, so the thread principal's
                ' name is used there.
                If HttpContext.Current Is Nothing Then
                    strUserName = System.Threading.Thread.CurrentPrincipal.Identity.Name
                Else
                    strUserName = HttpContext.Current.User.Identity.Name
                End If
                Return strUserName
            Else
                Return strUserName
            End If

        End Get
    End Property

    <DataObjectMethod(DataObjectMethodType.Select, True)> _
    Public Function FetchAll() As BlogCommentsCollection
        Dim result As New BlogCommentsCollection()
        Dim qry As New Query(BlogComments.Schema)
        result.LoadAndCloseReader(qry.ExecuteReader())            
        Return result
    End Function

    <DataObjectMethod(DataObjectMethodType.Select, True)> _
    Public Function FetchByID(ByVal Commentid As Object) As BlogCommentsCollection
        ' commentid is the sole primary key, so this returns at most one comment, wrapped in a
        ' collection for data binding.
        Dim result As BlogCommentsCollection = (New BlogCommentsCollection).Where("commentid", Commentid).Load()
Return result
    End Function

    <DataObjectMethod(DataObjectMethodType.Select, True)> _
    Public Function FetchByQuery(ByVal qry As Query) As BlogCommentsCollection
        Dim result As New BlogCommentsCollection()
        result.LoadAndCloseReader(qry.ExecuteReader())
        Return result
    End Function

    <DataObjectMethod(DataObjectMethodType.Delete, True)> _
    Public Function Delete(ByVal Commentid As Object) As Boolean
        ' Returns True only when exactly one row is reported deleted; zero rows, such as for an
        ' unknown id, gives False.
        Return (BlogComments.Delete(Commentid) = 1)
    End Function

    <DataObjectMethodAttribute(DataObjectMethodType.Delete, False)> _
    Public Function Destroy(ByVal Commentid As Object) As Boolean
        Return (BlogComments.Destroy(Commentid) = 1)
    End Function


    ''' <summary>
    ''' commentid is left unset because the database numbers new comments. The record's new state
    ''' makes Save insert it.
    ''' </summary>
    <DataObjectMethod(DataObjectMethodType.Insert, True)> _
    Public Sub Insert(ByVal Postid As Int32, ByVal Name As String, ByVal Email As String, ByVal Comment As String)
        Dim item As New BlogComments()
        

        item.Postid = Postid

        item.Name = Name

        item.Email = Email

        item.Comment = Comment


        item.Save(UserName)
    End Sub


    <DataObjectMethod(DataObjectMethodType.Update, True)> _
    Public Sub Update(ByVal Commentid As Int32, ByVal Postid As Int32, ByVal Name As String, ByVal Email As String, ByVal Comment As String)
        Dim item As New BlogComments()
        item.Commentid = Commentid

        item.Postid = Postid

        item.Name = Name

        item.Email = Email

        item.Comment = Comment

        ' MarkOld makes Save update the existing row matched by commentid rather than insert a
        ' copy. Every column is overwritten with the values passed in.
        item.MarkOld()

        item.Save(UserName)
    End Sub


End Class
