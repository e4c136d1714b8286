' Exposes the Players table to data-bound pages. The select methods fill PlayersCollection lists,
' and Delete and Destroy act by primary key. Insert and Update build a Players record from their
' arguments and save it under the name from UserName. Creating the controller constructs a Players
' record, which builds the table schema first.
Imports System.ComponentModel
Imports SubSonic

''' <summary>
''' Controller class for Players
''' </summary>
<System.ComponentModel.DataObject> _
Public Class PlayersController
	' Preload our schema..
	Dim thisSchemaLoad As Players = New Players()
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
	Public Function FetchAll() As PlayersCollection
		Dim coll As New PlayersCollection()
           Dim qry As Query = New Query(Players.Schema)
		coll.LoadAndCloseReader(qry.ExecuteReader())
		Return coll
		
	End Function


	<DataObjectMethod(DataObjectMethodType.Select, True)> _
	Public Function FetchByID(Id As Object) As PlayersCollection 
		' id is the primary key, so this yields one player or an empty collection.
		Dim coll As PlayersCollection = new PlayersCollection().Where("id", Id).Load()
		Return coll 
	End Function

	<DataObjectMethod(DataObjectMethodType.Select, True)> _
	Public Function FetchByQuery(qry As Query) As PlayersCollection
		Dim coll As New PlayersCollection
		coll.LoadAndCloseReader(qry.ExecuteReader())
		Return coll 
	End Function

	<DataObjectMethod(DataObjectMethodType.Delete, True)> _
	Public Function Delete(Id As Object) As Boolean
		' True only when exactly one row is reported affected.
		Return (Players.Delete(Id) = 1)
	End Function
	
	<DataObjectMethod(DataObjectMethodType.Delete, False)> _
	Public Function Destroy(Id As Object) As Boolean
	    Return (Players.Destroy(Id) = 1)
	End Function


	<DataObjectMethod(DataObjectMethodType.Insert, True)> _
	Public Sub Insert(MemKey As Guid) 
		Dim item As Players = New Players()
		
		
		item.MemKey = MemKey
		
		
		' Only MemKey is set; the database assigns the id.
		item.Save(UserName)
	End Sub

	<DataObjectMethod(DataObjectMethodType.Update, True)> _
	Public Sub Update(Id As Integer,MemKey As Guid) 
		Dim item As Players = New Players()
		
			item.Id = Id
			
			item.MemKey = MemKey
			
		' MarkOld makes Save update the row with this Id instead of inserting a new one.
		item.MarkOld()
		item.Save(UserName)
	End Sub
	
	#End Region
	
	
	
End Class
