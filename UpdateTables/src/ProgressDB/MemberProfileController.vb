' Exposes MemberProfile rows to data-bound controls through methods tagged for ObjectDataSource.
' Three select methods return collections, and two delete methods report success only when exactly
' one row was affected. Insert and Update build a record from ten arguments and save it under a
' cached user name. Each method works on a fresh record or collection, so the controller keeps no
' row state beyond that name.
Imports System.Data.Common
Imports System.ComponentModel
Imports System.Security.Permissions
Imports SubSonic
Imports SubSonic.Utilities

Namespace ProgressDB
	<System.ComponentModel.DataObject()> _
	Public Class MemberProfileController

		' Preload our schema..
		Dim thisSchemaLoad As MemberProfile = New MemberProfile
		''' <summary>
		''' An empty value means the name has not been looked up yet. If the identity name itself is
		''' empty, the lookup in UserName runs again on every call.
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
				End If
				Return strUserName
			End Get
		End Property


		''' <summary>
		''' Reads every row of the table; LoadAndCloseReader closes the reader once the collection
		''' is filled.
		''' </summary>
		<DataObjectMethod(DataObjectMethodType.Select, True)> _
		Public Function FetchAll() As MemberProfileCollection
			Dim coll As New MemberProfileCollection()
			Dim qry As New Query(MemberProfile.Schema)
			coll.LoadAndCloseReader(qry.ExecuteReader())
			Return coll
		End Function

		<DataObjectMethod(DataObjectMethodType.Select, True)> _
		Public Function FetchByID(ByVal Memberid As Object) As MemberProfileCollection
			' Because memberid is the primary key, the result holds zero or one record, and an
			' unknown id gives an empty collection.
			Dim coll As MemberProfileCollection = New MemberProfileCollection().Where("memberid", Memberid).Load()
			Return coll
		End Function

		<DataObjectMethod(DataObjectMethodType.Select, True)> _
		Public Function FetchByQuery(ByVal qry As Query) As MemberProfileCollection
			Dim coll As New MemberProfileCollection()
			coll.LoadAndCloseReader(qry.ExecuteReader())
			Return coll
		End Function

		<DataObjectMethod(DataObjectMethodType.Delete, True)> _
		Public Function Delete(ByVal Memberid As Object) As Boolean
			' True only when the call returns exactly 1, so an id that matches no row gives False.
			Return (MemberProfile.Delete(Memberid) = 1)
		End Function

		<DataObjectMethod(DataObjectMethodType.Delete, False)> _
		Public Function Destroy(ByVal Memberid As Object) As Boolean
			Return (MemberProfile.Destroy(Memberid) = 1)
		End Function

		<DataObjectMethod(DataObjectMethodType.Insert, True)> _
		Public Sub Insert(ByVal Memberid As Guid,ByVal Newmsgthreshold As DateTime,ByVal Signature As String,ByVal Bio As String,ByVal Sortdesc As Boolean,ByVal Msgsperpage As Integer,ByVal Showavatars As Boolean,ByVal Showsignatures As Boolean,ByVal Sendwatchemails As Boolean,ByVal Showemail As Boolean)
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
			item.Save(UserName)
		End Sub

		<DataObjectMethod(DataObjectMethodType.Update, True)> _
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
			' MarkOld makes Save update the row keyed on Memberid instead of inserting one. All
			' ten columns are written from the arguments.
			item.MarkOld()
			item.Save(UserName)
		End Sub

	End Class
End Namespace
