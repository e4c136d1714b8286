Imports System.Windows.Forms

''' <summary>
''' UpdateTables: the window's button copies Events into ClubEvents and drops Events; and the
''' ProgressDB records beside ClubEvent. The window needs a display (xvfb-run where there is none).
''' </summary>
Public Class UpdateTablesTests
    Private Shared ReadOnly Member1 As New Guid("11111111-1111-1111-1111-111111111111")
    ''' <summary>
    ''' Events copied from Day1 are expected to end two hours later (Day1.AddHours(2)).
    ''' </summary>
    Private Shared ReadOnly Day1 As New DateTime(2024, 5, 1, 18, 30, 0)

    <Fact>
    Public Sub UpdateTablesButton_CopiesEveryEvent_DropsEvents_AndSaysComplete()
        ' The Events table is rebuilt for each test because a successful run of the button drops
        ' it.
        NewEventsTable()
        AddEvent("Match", "Home game", Day1)
        AddEvent("Party", "End of season", Day1.AddDays(7))
        Db.Exec("UPDATE Events SET staticURL = NULL WHERE title = 'Party'")
        Using window As New UpdateTables.Form1()
            window.Show()
            ' Single throws unless the form has exactly one button. PerformClick runs the copy
            ' synchronously, so the label can be checked right after.
            window.Controls.OfType(Of Button)().Single().PerformClick()
            Assert.Equal("COMPLETE", window.Controls("Label2").Text)
        End Using
        ' Rows are ordered by start time so that Match (Day1) comes before Party (a week later).
        Dim copied As List(Of UpdateTables.ProgressDB.ClubEvent) = New UpdateTables.ProgressDB.ClubEventCollection().Load().OrderBy(Function(e) e.Starttime).ToList()
        Assert.Equal({"Match", "Party"}, copied.Select(Function(e) e.Title))
        Dim first As UpdateTables.ProgressDB.ClubEvent = copied(0)
        Assert.Equal("Home game", first.Description)
        Assert.Equal({Day1, Day1.AddHours(2)}, {first.Starttime, first.Endtime})
        Assert.Equal({3, 5, 20, 12}, {first.Photo, first.Album, first.TotalAttendance, first.CurrentAttendance})
        Assert.True(first.Rsvp)
        ' The copy fills the location fields with empty strings.
        Assert.Equal({"old.htm", "", ""}, {first.StaticURL, first.LocationName, first.LocationDirections})
        Assert.Equal("", copied(1).StaticURL)
        ' The drop is confirmed by querying the schema, not by catching an error from a query.
        Assert.False(EventsTableExists())
    End Sub

    <Fact>
    Public Sub ANullInEvents_StopsTheCopyBeforeTheDrop()
        NewEventsTable()
        ' A null description makes the copy throw, and that exception is what the test relies on.
        AddEvent("Match", Nothing, Day1)
        Using window As New UpdateTables.Form1()
            window.Show()
            ' The exception escapes PerformClick, so the label never reaches COMPLETE.
            Assert.ThrowsAny(Of Exception)(Sub() window.Controls.OfType(Of Button)().Single().PerformClick())
            Assert.NotEqual("COMPLETE", window.Controls("Label2").Text)
        End Using
        ' Because the copy failed, the drop never ran, and no ClubEvent row was left behind.
        Assert.True(EventsTableExists())
        Assert.Empty(New UpdateTables.ProgressDB.ClubEventCollection().Load())
    End Sub

    <Fact>
    Public Sub MembersForums_InsertFetchUpdateDelete()
        Db.Clear("MembersForums")
        UpdateTables.ProgressDB.MembersForums.Insert(Member1, Day1, "sig", "bio", True, 25, False, True, False, True)
        Dim row As New UpdateTables.ProgressDB.MembersForums(Member1)
        Assert.Equal(Day1, row.Newmsgthreshold)
        Assert.Equal({"sig", "bio"}, {row.Signature, row.Bio})
        Assert.Equal(25, row.Msgsperpage)
        Assert.Equal({True, False, True, False, True}, {row.Sortdesc, row.Showavatars, row.Showsignatures, row.Sendwatchemails, row.Showemail})
        UpdateTables.ProgressDB.MembersForums.Update(Member1, Day1, "s2", "b2", False, 5, True, True, True, False)
        row = New UpdateTables.ProgressDB.MembersForums(Member1)
        Assert.Equal("s2", row.Signature)
        Assert.Equal(5, row.Msgsperpage)
        ' Delete returns the number of rows removed, which is 1 for this key.
        Assert.Equal(1, UpdateTables.ProgressDB.MembersForums.Delete(Member1))
        Assert.Empty(New UpdateTables.ProgressDB.MembersForumsCollection().Load())
    End Sub

    <Fact>
    Public Sub ProgressDBMemberProfileController_InsertFetchUpdateDelete()
        Db.Clear("MemberProfile")
        ' The controller takes the same argument order but returns MemberProfile rows. Its Delete
        ' reports a Boolean, not a count.
        Dim ctl As New UpdateTables.ProgressDB.MemberProfileController()
        ctl.Insert(Member1, Day1, "sig", "bio", True, 25, False, True, False, True)
        Dim row As MemberProfile = Assert.Single(ctl.FetchByID(Member1))
        Assert.Equal({"sig", "bio"}, {row.Signature, row.Bio})
        Assert.Equal(25, row.Msgsperpage)
        ctl.Update(Member1, Day1, "s2", "b2", False, 5, True, True, True, False)
        row = Assert.Single(ctl.FetchAll())
        Assert.Equal("s2", row.Signature)
        ' Sortdesc is the first flag, which the update set to False.
        Assert.False(row.Sortdesc)
        Assert.True(ctl.Delete(Member1))
        Assert.Empty(ctl.FetchAll())
    End Sub

    Private Shared Function EventsTableExists() As Boolean
        ' SHOW TABLES LIKE returns one row when the table exists, so Read gives True only in that
        ' case.
        Using reader As IDataReader = DataService.GetReader(New QueryCommand("SHOW TABLES LIKE 'Events'"))
            Return reader.Read()
        End Using
    End Function
End Class
