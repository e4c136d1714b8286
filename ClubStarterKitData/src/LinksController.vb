' Gives data-bound controls a select, insert, update and delete object for the Links table, built
' on SubSonic's ActiveRecord and Query types. Fetch methods load a LinksCollection from a reader.
' Insert and Update fill a fresh Links record and save it under the caller's name from UserName.
' The field initializer creates one Links record per controller, so that table's schema is set up
' before any of these calls run.
Option Explicit On 
Option Strict On

Imports System
Imports System.Xml.Serialization
Imports SubSonic
Imports SubSonic.Utilities
Imports System.ComponentModel
'/ <summary>
'/ Controller class for Links
'/ </summary>
<System.ComponentModel.DataObject()> _
Public Class LinksController

        ' Preload our schema..
        Dim thisSchemaLoad As Links = New Links()
        ''' <summary>
        ''' Caches the resolved user name; an empty string means it has not been resolved yet.
        ''' </summary>
        Private strUserName As String = String.Empty
        Protected ReadOnly Property UserName() As String
            Get
                ' Only a non-empty name is kept. If the identity name is empty, each later read
                ' looks it up again, from the web context during a request or from the thread
                ' principal outside one.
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
        Public Function FetchAll() As LinksCollection
            Dim coll As New LinksCollection()
            Dim qry As New Query(Links.Schema)
            coll.LoadAndCloseReader(qry.ExecuteReader())
            Return coll
        End Function

        <DataObjectMethod(DataObjectMethodType.[Select], True)> _
        Public Function FetchByID(ByVal Linkid As Object) As LinksCollection
            Dim coll As LinksCollection = New LinksCollection(). _
                Where("linkid", Linkid). _
                Load()
            Return coll
        End Function

        <DataObjectMethod(DataObjectMethodType.[Select], True)> _
        Public Function FetchByQuery(ByVal qry As Query) As LinksCollection
            Dim coll As New LinksCollection()
            coll.LoadAndCloseReader(qry.ExecuteReader())

            Return coll
        End Function
#End Region

#Region "Delete"
        <DataObjectMethod(DataObjectMethodType.Delete, True)> _
        Public Function Delete(ByVal Linkid As Object) As Boolean
            ' True only when exactly one affected row is reported. For example, an unknown id
            ' gives 0 rows and so returns False.
            Return (Links.Delete(Linkid) = 1)
        End Function

        <DataObjectMethod(DataObjectMethodType.Delete, False)> _
        Public Function Destroy(ByVal Linkid As Object) As Boolean
            Return (Links.Destroy(Linkid) = 1)
        End Function

#End Region

#Region "Insert an item"

        <DataObjectMethod(DataObjectMethodType.Insert, True)> _
        Public Sub Insert(ByVal Name As String, ByVal Url As String)

            Dim item As New Links()

            item.Name = Name
            item.Url = Url

            item.Save(UserName)
        End Sub
#End Region

#Region "Update an item"

        <DataObjectMethod(DataObjectMethodType.Update, True)> _
        Public Sub Update(ByVal Linkid As Integer, ByVal Name As String, ByVal Url As String)

            Dim item As New Links()

            item.Linkid = Linkid
            item.Name = Name
            item.Url = Url
            ' Marks this unloaded record as existing, so Save issues an update keyed on Linkid
            ' instead of an insert. Every listed column is written from the arguments.
            item.MarkOld()

            item.Save(UserName)
        End Sub
#End Region


End Class
