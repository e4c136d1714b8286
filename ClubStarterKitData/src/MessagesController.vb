' Exposes the Messages table to data-bound pages. The select methods fill MessagesCollection lists
' from SubSonic queries, and Delete and Destroy pass a primary key to the Messages record type.
' Insert and Update copy their arguments onto a new Messages record and save it under the name
' from UserName. Creating the controller constructs a Messages record, whose constructor builds
' and registers the table schema before any method here queries.
Imports System.ComponentModel
Imports SubSonic

''' <summary>
''' Controller class for Messages
''' </summary>
<System.ComponentModel.DataObject> _
Public Class MessagesController
	' Preload our schema..
	Dim thisSchemaLoad As Messages = New Messages()
	''' <summary>
	''' Cached once a non-empty name is found; an empty name, as for an anonymous caller, is looked
	''' up again on each read.
	''' </summary>
	Private strUserName As String = String.Empty
	''' <summary>
	''' Gets the name of the current user.
	''' </summary>
	''' <value>The name of the user.</value>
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
	
	
	#Region "CRUD Methods"
	<DataObjectMethod(DataObjectMethodType.Select, True)> _
	Public Function FetchAll() As MessagesCollection
		Dim coll As New MessagesCollection()
           Dim qry As Query = New Query(Messages.Schema)
		coll.LoadAndCloseReader(qry.ExecuteReader())
		Return coll
		
	End Function


	<DataObjectMethod(DataObjectMethodType.Select, True)> _
	Public Function FetchByID(Id As Object) As MessagesCollection 
		' id is the primary key, so the collection holds one message, or none when no row matches.
		Dim coll As MessagesCollection = new MessagesCollection().Where("id", Id).Load()
		Return coll 
	End Function

	<DataObjectMethod(DataObjectMethodType.Select, True)> _
	Public Function FetchByQuery(qry As Query) As MessagesCollection
		Dim coll As New MessagesCollection
		coll.LoadAndCloseReader(qry.ExecuteReader())
		Return coll 
	End Function

	<DataObjectMethod(DataObjectMethodType.Delete, True)> _
	Public Function Delete(Id As Object) As Boolean
		' True only when exactly one row is reported removed.
		Return (Messages.Delete(Id) = 1)
	End Function
	
	<DataObjectMethod(DataObjectMethodType.Delete, False)> _
	Public Function Destroy(Id As Object) As Boolean
	    Return (Messages.Destroy(Id) = 1)
	End Function


	<DataObjectMethod(DataObjectMethodType.Insert, True)> _
	Public Sub Insert(Memberid As Guid,Postdate As DateTime,Subject As String,Body As String,Threadid As Integer,Parentmsgid As Integer,Answer As Boolean) 
		Dim item As Messages = New Messages()
		
			item.Memberid = Memberid
			
			item.Postdate = Postdate
			
			item.Subject = Subject
			
			item.Body = Body
			
			item.Threadid = Threadid
			
			item.Parentmsgid = Parentmsgid
			
			item.Answer = Answer
			
		' Id is never set here because the id column auto-increments and the database assigns it
		' on insert.
		item.Save(UserName)
	End Sub

	<DataObjectMethod(DataObjectMethodType.Update, True)> _
	Public Sub Update(Id As Integer,Memberid As Guid,Postdate As DateTime,Subject As String,Body As String,Threadid As Integer,Parentmsgid As Integer,Answer As Boolean) 
		Dim item As Messages = New Messages()
		
			item.Id = Id
			
			item.Memberid = Memberid
			
			item.Postdate = Postdate
			
			item.Subject = Subject
			
			item.Body = Body
			
			item.Threadid = Threadid
			
			item.Parentmsgid = Parentmsgid
			
			item.Answer = Answer
			
		' MarkOld turns the save into an update of the row with this Id; nothing is loaded first,
		' so the other seven columns all take the passed values.
		item.MarkOld()
		item.Save(UserName)
	End Sub
	
	#End Region
	
	
	
End Class
