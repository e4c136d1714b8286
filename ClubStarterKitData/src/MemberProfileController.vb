Imports System.ComponentModel
Imports SubSonic

''' <summary>
''' Data-object controller for MemberProfile rows, bindable from an ObjectDataSource.
''' </summary>
<DataObject()> _
Public Class MemberProfileController

        ''' <summary>
        ''' Constructing a MemberProfile runs SetSQLProps, so the table schema is built and
        ''' registered with the ClubStarterKitData provider as soon as a controller exists.
        ''' </summary>
        Private thisSchemaLoad As New MemberProfile
        Private strUserName As String = String.Empty
        ''' <summary>
        ''' The name of the object user.
        ''' </summary>
        Protected ReadOnly Property UserName() As String
            Get
                ' The name is cached per controller. An empty name from an anonymous user is
                ' looked up again on each access.
                If strUserName.Length = 0 Then
                    'get the current user - either through Page id, or just from the Thread object in .net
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

        #Region " CRUD METHODS "
        
        ''' <summary>
        ''' Returns a MemberProfileCollection of all records
        ''' </summary>
        <DataObjectMethodAttribute(DataObjectMethodType.Select, True)> _
        Public Function FetchAll() As MemberProfileCollection
            
            Dim coll As New MemberProfileCollection()
            Dim qry As New Query(MemberProfile.Schema)
            ' Reads every profile. The reader is closed once the collection is loaded.
            coll.LoadAndCloseReader(qry.ExecuteReader())
            
            Return coll
            
        End Function

        ''' <summary>
        ''' Returns a record object using a key
        ''' </summary>
		<DataObjectMethodAttribute(DataObjectMethodType.Select, True)> _
		Public Function FetchByID(ByVal Memberid As Object) As MemberProfileCollection
            
            ' memberid is the primary key, so the collection holds at most one profile and is
            ' empty when none matches.
            Dim coll As MemberProfileCollection = New MemberProfileCollection().Where("memberid", Memberid).Load()
            Return coll
            
        End Function

        ''' <summary>
        ''' Returns an MemberProfileCollection 
        ''' </summary>
        <DataObjectMethodAttribute(DataObjectMethodType.Select, True)> _
        Public Function FetchByQuery(ByVal qry As Query) As MemberProfileCollection
            
            Dim coll As New MemberProfileCollection()
            ' The caller's query runs exactly as given; no filter is added here.
            coll.LoadAndCloseReader(qry.ExecuteReader())
            
            Return coll
            
        End Function

        ''' <summary>
        ''' Deletes a record from the DB
        ''' </summary>
		<DataObjectMethodAttribute(DataObjectMethodType.Delete, True)> _
		Public Function Delete(ByVal Memberid As Object) As Boolean
            
            ' True only when exactly one row was deleted; an unknown id gives False.
            Return (MemberProfile.Delete(Memberid) = 1)
            
        End Function

        ''' <summary>
        ''' Destroys a record from the DB - much like a Delete except that it asks
        ''' the record to destroy itself (rather than building the query). This is 
        ''' in a much friendlier, object-oriented way... in a perfect world (PIA)
        ''' this would be the prefered method for deleting records. We do both for
        ''' the sake of flexibility.
        ''' </summary>
		<DataObjectMethodAttribute(DataObjectMethodType.Delete, False)> _
		Public Function Destroy(ByVal Memberid As Object) As Boolean
            
            ' This also reports True only when exactly one row was affected.
            Return (MemberProfile.Destroy(Memberid) = 1)
            
        End Function

        #End Region
        
        #Region " VALIDATION BLOCK "
        
            
        #End Region

        #Region " INSERT and UPDATE METHODS "

        ''' <summary>
        ''' Inserts a record, can be used with the Object Data Source
        ''' </summary>
        <DataObjectMethodAttribute(DataObjectMethodType.Insert, True)> _
		Public Sub Insert(ByVal Memberid As Guid, ByVal Newmsgthreshold As DateTime, ByVal Signature As String, ByVal Bio As String, ByVal Sortdesc As Boolean, ByVal Msgsperpage As Integer, ByVal Showavatars As Boolean, ByVal Showsignatures As Boolean, ByVal Sendwatchemails As Boolean, ByVal Showemail As Boolean)
            
            Dim item As New MemberProfile()
            
            item.Memberid = Memberid
            
            item.Newmsgthreshold = Newmsgthreshold
            
            item.Signature = Signature
            
            item.Bio = Bio
            
            item.Sortdesc = Sortdesc
            
            item.Msgsperpage = Msgsperpage
            
            item.Showavatars = Showavatars
            
            item.Showsignatures = Showsignatures
            
            item.Sendwatchemails = Sendwatchemails
            
            item.Showemail = Showemail
            
            ' The constructor marked the item new, so this Save inserts. All ten columns come from
            ' the arguments.
            item.Save(UserName)
            
        End Sub
        
        ''' <summary>
        ''' Updates a record, can be used with the Object Data Source
        ''' </summary>
        <DataObjectMethodAttribute(DataObjectMethodType.Update, True)> _
		Public Sub Update(ByVal Memberid As Guid, ByVal Newmsgthreshold As DateTime, ByVal Signature As String, ByVal Bio As String, ByVal Sortdesc As Boolean, ByVal Msgsperpage As Integer, ByVal Showavatars As Boolean, ByVal Showsignatures As Boolean, ByVal Sendwatchemails As Boolean, ByVal Showemail As Boolean)
            
            Dim item As New MemberProfile()
            
            item.Memberid = Memberid
            
            item.Newmsgthreshold = Newmsgthreshold
            
            item.Signature = Signature
            
            item.Bio = Bio
            
            item.Sortdesc = Sortdesc
            
            item.Msgsperpage = Msgsperpage
            
            item.Showavatars = Showavatars
            
            item.Showsignatures = Showsignatures
            
            item.Sendwatchemails = Sendwatchemails
            
            item.Showemail = Showemail
            
            ' MarkOld turns the Save into an update of the existing row for Memberid, overwriting
            ' all ten columns.
            item.MarkOld()
            
            item.Save(UserName)
            
        End Sub

        #End Region

End Class
