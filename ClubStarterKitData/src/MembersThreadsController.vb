' Exposes the Members_Threads rows to data-bound pages through methods marked with
' DataObjectMethod. The select methods fill MembersThreadsCollection lists from SubSonic queries.
' The delete methods go either through the MembersThreads record type or through a raw delete
' Query. Insert and Update copy their arguments onto a new MembersThreads record and pass the name
' from UserName to Save.
Imports System.ComponentModel
Imports SubSonic

''' <summary>
''' Controller class for Members_Threads
''' </summary>
<System.ComponentModel.DataObject> _
Public Class MembersThreadsController
	' Preload our schema..
	Dim thisSchemaLoad As MembersThreads = New MembersThreads()
	''' <summary>
	''' Cached once a non-empty name is found; while it stays empty, as for an anonymous caller,
	''' UserName looks the name up again on every read.
	''' </summary>
	Private strUserName As String = String.Empty
	''' <summary>
	''' Gets the name of the current user.
	''' </summary>
	''' <value>The name of the user.</value>
	Protected ReadOnly Property UserName() As String
		Get
			If strUserName.Length = 0 Then
				' Inside a web request the name comes from the request's user; outside one, it
				' comes from the thread's current principal.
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
	
	
	#Region "CRUD Methods"
	<DataObjectMethod(DataObjectMethodType.Select, True)> _
	Public Function FetchAll() As MembersThreadsCollection
		Dim coll As New MembersThreadsCollection()
           ' A Query built from the schema with no conditions selects every row, and
           ' LoadAndCloseReader closes the reader after filling the collection.
           Dim qry As Query = New Query(MembersThreads.Schema)
		coll.LoadAndCloseReader(qry.ExecuteReader())
		Return coll
		
	End Function


	<DataObjectMethod(DataObjectMethodType.Select, True)> _
	Public Function FetchByID(Memberid As Object) As MembersThreadsCollection 
		' Filters on memberid alone, while Delete(Guid, Integer) matches memberid and threadid
		' together, so one member can yield several rows here.
		Dim coll As MembersThreadsCollection = new MembersThreadsCollection().Where("memberid", Memberid).Load()
		Return coll 
	End Function

	<DataObjectMethod(DataObjectMethodType.Select, True)> _
	Public Function FetchByQuery(qry As Query) As MembersThreadsCollection
		Dim coll As New MembersThreadsCollection
		coll.LoadAndCloseReader(qry.ExecuteReader())
		Return coll 
	End Function

	<DataObjectMethod(DataObjectMethodType.Delete, True)> _
	Public Function Delete(Memberid As Object) As Boolean
		' True only when the record-level delete reports exactly one; any other count gives False.
		Return (MembersThreads.Delete(Memberid) = 1)
	End Function
	
	<DataObjectMethod(DataObjectMethodType.Delete, False)> _
	Public Function Destroy(Memberid As Object) As Boolean
	    Return (MembersThreads.Destroy(Memberid) = 1)
	End Function

	''' <summary>
	''' Deletes one record from the Members_Threads table by it's composite primary key
	''' </summary>
	<DataObjectMethod(DataObjectMethodType.Delete, True)> _
	Public Function Delete(Memberid As Guid, Threadid As Integer) As Boolean
	' Deletes by both key columns through a delete Query, and returns True whenever Execute
	' completes, whether or not a row matched.
	Dim qry As New Query(MembersThreads.Schema)
	qry.QueryType = QueryType.Delete
	qry.AddWhere("Memberid", Memberid).AND("Threadid", Threadid)
	qry.Execute()
		Return True
	End Function


	<DataObjectMethod(DataObjectMethodType.Insert, True)> _
	Public Sub Insert(Memberid As Guid,Threadid As Integer,Lastread As DateTime,Watch As Boolean) 
		Dim item As MembersThreads = New MembersThreads()
		
			item.Memberid = Memberid
			
			item.Threadid = Threadid
			
			item.Lastread = Lastread
			
			item.Watch = Watch
			
		item.Save(UserName)
	End Sub

	<DataObjectMethod(DataObjectMethodType.Update, True)> _
	Public Sub Update(Memberid As Guid,Threadid As Integer,Lastread As DateTime,Watch As Boolean) 
		Dim item As MembersThreads = New MembersThreads()
		
			item.Memberid = Memberid
			
			item.Threadid = Threadid
			
			item.Lastread = Lastread
			
			item.Watch = Watch
			
		' MarkOld makes Save update the row keyed by Memberid and Threadid instead of inserting;
		' nothing is loaded first, so every column takes the given values.
		item.MarkOld()
		item.Save(UserName)
	End Sub
	
	#End Region
	
	
	
End Class
