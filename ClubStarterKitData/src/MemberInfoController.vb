Imports System.ComponentModel
Imports SubSonic

''' <summary>
''' Data-object controller for MemberInfo rows. The DataObject attributes let an ObjectDataSource
''' list this class and its select, insert, update and delete methods.
''' </summary>
<DataObject()> _
Public Class MemberInfoController

        Private thisSchemaLoad As New MemberInfo
        Private strUserName As String = String.Empty
        ''' <summary>
        ''' The name of the object user.
        ''' </summary>
        Protected ReadOnly Property UserName() As String
            Get
                ' An empty string means the name has not been looked up yet. Once found, the name
                ' is kept for the life of this controller. An anonymous user has an empty name, so
                ' the lookup is repeated on every access.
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
        ''' Returns a MemberInfoCollection of all records
        ''' </summary>
        <DataObjectMethodAttribute(DataObjectMethodType.Select, True)> _
        Public Function FetchAll() As MemberInfoCollection
            
            Dim coll As New MemberInfoCollection()
            Dim qry As New Query(MemberInfo.Schema)
            ' No filter is added, so every row is read. The reader is closed once the collection
            ' is loaded.
            coll.LoadAndCloseReader(qry.ExecuteReader())
            
            Return coll
            
        End Function

        ''' <summary>
        ''' Returns a record object using a key
        ''' </summary>
		<DataObjectMethodAttribute(DataObjectMethodType.Select, True)> _
		Public Function FetchByID(ByVal Memberid As Object) As MemberInfoCollection
            
            ' The collection is empty when no member has this id.
            Dim coll As MemberInfoCollection = New MemberInfoCollection().Where("memberid", Memberid).Load()
            Return coll
            
        End Function

        ''' <summary>
        ''' Returns an MemberInfoCollection 
        ''' </summary>
        <DataObjectMethodAttribute(DataObjectMethodType.Select, True)> _
        Public Function FetchByQuery(ByVal qry As Query) As MemberInfoCollection
            
            Dim coll As New MemberInfoCollection()
            coll.LoadAndCloseReader(qry.ExecuteReader())
            
            Return coll
            
        End Function

        ''' <summary>
        ''' Deletes a record from the DB
        ''' </summary>
		<DataObjectMethodAttribute(DataObjectMethodType.Delete, True)> _
		Public Function Delete(ByVal Memberid As Object) As Boolean
            
            ' True only when exactly one row was removed; no matching row gives False.
            Return (MemberInfo.Delete(Memberid) = 1)
            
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
            
            ' Like Delete, this reports True only when exactly one row was affected.
            Return (MemberInfo.Destroy(Memberid) = 1)
            
        End Function

        #End Region
        
        #Region " VALIDATION BLOCK "
        
            
        #End Region

        #Region " INSERT and UPDATE METHODS "

        ''' <summary>
        ''' Inserts a record, can be used with the Object Data Source
        ''' </summary>
        <DataObjectMethodAttribute(DataObjectMethodType.Insert, True)> _
		Public Sub Insert(ByVal Address As String, ByVal Phone As String, ByVal Firstname As String, ByVal Lastname As String, ByVal Avatar As Byte(), ByVal Memberid As Guid, ByVal Newsletter As System.Nullable(Of Boolean))
            
            Dim item As New MemberInfo()
            
            item.Address = Address
            
            item.Phone = Phone
            
            item.Firstname = Firstname
            
            item.Lastname = Lastname
            
            item.Avatar = Avatar
            
            item.Memberid = Memberid
            
            item.Newsletter = Newsletter
            
            item.Save(UserName)
            
        End Sub
        
        ''' <summary>
        ''' Updates a record, can be used with the Object Data Source
        ''' </summary>
        <DataObjectMethodAttribute(DataObjectMethodType.Update, True)> _
		Public Sub Update(ByVal Address As String, ByVal Phone As String, ByVal Firstname As String, ByVal Lastname As String, ByVal Avatar As Byte(), ByVal Memberid As Guid, ByVal Newsletter As System.Nullable(Of Boolean))
            
            Dim item As New MemberInfo()
            
            item.Address = Address
            
            item.Phone = Phone
            
            item.Firstname = Firstname
            
            item.Lastname = Lastname
            
            item.Avatar = Avatar
            
            item.Memberid = Memberid
            
            item.Newsletter = Newsletter
            
            ' MarkOld makes Save write an update instead of an insert, so a row with this Memberid
            ' must already exist. Every column set above is overwritten with the passed values.
            item.MarkOld()
            
            item.Save(UserName)
            
        End Sub

        #End Region

End Class
