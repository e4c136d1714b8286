' Exposes Attendance rows to data-bound controls through methods tagged as select, insert, update
' and delete operations. Reads run SubSonic queries against Attendance.Schema and load the results
' into an AttendanceCollection. Writes build a record and save it under the name returned by
' UserName.
Imports System
Imports SubSonic
Imports SubSonic.Utilities
Imports System.ComponentModel
Imports System.Web


''' <summary>
''' Controller class for Attendance
''' </summary>
<System.ComponentModel.DataObject()> _
Public Class AttendanceController
    ' Preload our schema..
    Private thisSchemaLoad As New Attendance()
''' <summary>
''' Holds the first non-empty user name for the life of the controller instance. An empty name is
''' looked up again on every read of UserName.
''' </summary>
Private strUserName As String = String.Empty
    Protected ReadOnly Property UserName() As String
        Get

            If strUserName.Length = 0 Then
                ' Outside a web request HttpContext.Current is Nothing, so the thread principal
                ' supplies the name instead.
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
    Public Function FetchAll() As AttendanceCollection
        Dim result As New AttendanceCollection()
        Dim qry As New Query(Attendance.Schema)
        result.LoadAndCloseReader(qry.ExecuteReader())            
        Return result
    End Function

    <DataObjectMethod(DataObjectMethodType.Select, True)> _
    Public Function FetchByID(ByVal Eventid As Object) As AttendanceCollection
        ' Filters on eventid alone, so the collection holds the attendance row of every member for
        ' that event.
        Dim result As AttendanceCollection = (New AttendanceCollection).Where("eventid", Eventid).Load()
Return result
    End Function

    <DataObjectMethod(DataObjectMethodType.Select, True)> _
    Public Function FetchByQuery(ByVal qry As Query) As AttendanceCollection
        Dim result As New AttendanceCollection()
        result.LoadAndCloseReader(qry.ExecuteReader())
        Return result
    End Function

    ''' <summary>
    ''' Returns True only when the shared Delete reports exactly one affected row; any other count
    ''' gives False.
    ''' </summary>
    <DataObjectMethod(DataObjectMethodType.Delete, True)> _
    Public Function Delete(ByVal Eventid As Object) As Boolean
        Return (Attendance.Delete(Eventid) = 1)
    End Function

    <DataObjectMethodAttribute(DataObjectMethodType.Delete, False)> _
    Public Function Destroy(ByVal Eventid As Object) As Boolean
        Return (Attendance.Destroy(Eventid) = 1)
    End Function


    ''' <summary>
    ''' Matches both key columns, so only the one row for this member at this event is targeted. The
    ''' method returns True whenever Execute completes without an exception, whether or not a row
    ''' matched.
    ''' </summary>
    <DataObjectMethod(DataObjectMethodType.Delete, True)> _
    Public Function Delete(ByVal Eventid As Int32, ByVal Member As Guid) As Boolean
        Dim qry As Query = New Query(Attendance.Schema)
        With qry
            .QueryType = QueryType.Delete
            .AddWhere("Eventid", Eventid).[AND]("Member", Member)
            .Execute()
        End With
        Return True
    End Function

    <DataObjectMethod(DataObjectMethodType.Insert, True)> _
    Public Sub Insert(ByVal Eventid As Int32, ByVal Member As Guid, ByVal Numofguest As Int32)
        Dim item As New Attendance()
        item.Eventid = Eventid

        item.Member = Member

        item.Numofguest = Numofguest


        item.Save(UserName)
    End Sub


    ''' <summary>
    ''' MarkOld makes Save update the row with this eventid and member instead of inserting. The row
    ''' is not loaded first, so numofguest is overwritten with the given value.
    ''' </summary>
    <DataObjectMethod(DataObjectMethodType.Update, True)> _
    Public Sub Update(ByVal Eventid As Int32, ByVal Member As Guid, ByVal Numofguest As Int32)
        Dim item As New Attendance()
        item.Eventid = Eventid

        item.Member = Member

        item.Numofguest = Numofguest

        item.MarkOld()

        item.Save(UserName)
    End Sub


End Class
