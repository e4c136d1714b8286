''' <summary>
''' The club's stored procedures in the library's schema, run through SPs as a caller runs them, on
''' rows each test puts in; one test per area, each with a harmless mistake (an id that does not exist).
''' </summary>
Public Class ClubProcedureTests
    ''' <summary>
    ''' Fixed member ids with no membership user behind them; rows keyed by them are written
    ''' directly.
    ''' </summary>
    Private Shared ReadOnly Member1 As New Guid("11111111-1111-1111-1111-111111111111")
    Private Shared ReadOnly Member2 As New Guid("22222222-2222-2222-2222-222222222222")
    Private Shared ReadOnly Day1 As New DateTime(2024, 5, 1, 18, 30, 0)

    <Fact>
    Public Sub Forum_TopicsThreadsMessagesAndReading()
        ' Role tables are cleared too because the moderator check at the end creates a role.
        Db.Clear("Topics", "Threads", "Messages", "MembersThreads", "MemberProfile", "aspnet_UsersInRoles", "aspnet_Roles")
        Exec("INSERT INTO Topics (title) VALUES (@title)", "@title", "General")
        ' The topic id is generated by the database, so it is read back rather than assumed.
        Dim topic As Integer = CInt(Read(SPs.GetTopics(), "topicid").Single())
        Assert.Equal({"General"}, Read(SPs.GetTopics(), "title"))
        ' Parent 0 starts a new thread in the given topic; the procedure selects the new message's
        ' id as its result.
        Dim first As Integer = CInt(Read(SPs.AddMessage(0, Member1, "Hello all", "Welcome", False, topic), "id").Single())
        Dim thread As Integer = CInt(Read(SPs.GetMessage(first), "threadid").Single())
        ' A reply names its parent and passes topic 0; the assertion below expects it to join the
        ' parent's thread.
        Dim reply As Integer = CInt(Read(SPs.AddMessage(first, Member2, "Thanks", "Re: Welcome", False, 0), "id").Single())
        Assert.Equal(New Object() {thread}, Read(SPs.GetMessage(reply), "threadid"))
        Assert.Equal(New Object() {thread}, Read(SPs.GetThreads(topic, False, False), "threadid"))
        ' With the first flag set, the thread is filtered out.
        Assert.Empty(Read(SPs.GetThreads(topic, True, False), "threadid"))
        Assert.Equal(New Object() {topic}, Read(SPs.GetThread(thread), "topicid"))
        ' Pages count from 1: with size 1, DESC puts the newer reply on page 1, and ASC puts the
        ' first post there and the reply on page 2.
        Assert.Equal(New Object() {reply}, Read(SPs.GetThreadPage(thread, 1, 1, "DESC"), "id"))
        Assert.Equal(New Object() {first}, Read(SPs.GetThreadPage(thread, 1, 1, "ASC"), "id"))
        Assert.Equal(New Object() {reply}, Read(SPs.GetThreadPage(thread, 2, 1, "ASC"), "id"))

        SPs.SaveEditMessage(reply, "Thanks!", "Re").Execute()
        Assert.Equal({"Thanks!"}, Read(SPs.GetMessage(reply), "body"))
        SPs.DeleteMessage(reply).Execute()
        Assert.Empty(Read(SPs.GetMessage(reply), "id"))
        ' An id that does not exist returns no rows instead of failing.
        Assert.Empty(Read(SPs.GetThread(thread + 1000), "threadid"))

        SPs.MarkThreadRead(thread, Member1).Execute()
        ' Called twice, yet the member keeps a single thread row whose last-read time is near now;
        ' the day-wide window absorbs clock and time-zone differences.
        SPs.MarkThreadRead(thread, Member1).Execute()
        Assert.InRange(Assert.Single(New MembersThreadsController().FetchByID(Member1)).Lastread, DateTime.Now.AddDays(-1), DateTime.Now.AddDays(1))
        ' Marking a thread read leaves the watch flag off, so nothing is watched until the update
        ' below sets it.
        Assert.Empty(Read(SPs.GetWatchedThreads(Member1), "threadid"))
        ClubStarterKit.Data.MembersThreads.Update(Member1, thread, Day1, True)
        Assert.Equal(New Object() {thread}, Read(SPs.GetWatchedThreads(Member1), "threadid"))
        ' The profile starts with its new-message threshold at Day1, and MarkAllRead is expected
        ' to move it later.
        MemberProfile.Insert(Member1, Day1, "", "", False, 10, True, True, True, False)
        SPs.MarkAllRead(Member1).Execute()
        Assert.True(New MemberProfile(Member1).Newmsgthreshold > Day1)

        ' ListModerators is expected to return the members of the Moderators role in the ClubSite
        ' application.
        SPs.AspnetRolesCreateRole("ClubSite", "Moderators").Execute()
        SPs.AspnetUsersInRolesAddUsersToRoles("ClubSite", "mod", "Moderators", Day1).Execute()
        Assert.Equal({"mod"}, Read(SPs.ListModerators(), "UserName"))
    End Sub

    <Fact>
    Public Sub Members_CountedListedAndNamed()
        Db.Clear("MemberInfo", "aspnet_Membership", "aspnet_Users", "aspnet_Applications")
        ' ann is approved and bob is not; Cy, under Member1, has member details but no membership
        ' user.
        Dim ann As Guid = NewMember("ann", True)
        Dim bob As Guid = NewMember("bob", False)
        MemberInfo.Insert(Nothing, Nothing, "Ann", "Lee", Nothing, ann, Nothing)
        MemberInfo.Insert(Nothing, Nothing, "Bob", "lane", Nothing, bob, Nothing)
        MemberInfo.Insert(Nothing, Nothing, "Cy", "Moss", Nothing, Member1, Nothing)
        ' Letters come from last names, ignoring case: Lee and lane make L with 2, and Moss makes
        ' M with 1 even without a membership user; counts come back as Long.
        Assert.Equal({"L", "M"}, Read(SPs.MemberCountByLetter(), "Letter"))
        Assert.Equal(New Object() {2L, 1L}, Read(SPs.MemberCountByLetter(), "Members"))
        Assert.Equal({"ann"}, Read(SPs.GetUsersByApproval(True), "UserName"))
        ' Listing by approval covers membership users only, so Moss never appears; bob, surnamed
        ' lane, is the unapproved one.
        Assert.Equal({"lane"}, Read(SPs.GetUsersByApproval(False), "lastname"))
        Assert.Equal({"ann", "bob"}, Read(SPs.GetUsersAll(), "UserName"))
        ' First and last names come back as two outputs; for an unknown id both stay Nothing.
        Dim names As StoredProcedure = SPs.GetMembershipInfoFirstLastName(ann, Nothing, Nothing)
        names.Execute()
        Assert.Equal({"Ann", "Lee"}, names.OutputValues)
        Dim nobody As StoredProcedure = SPs.GetMembershipInfoFirstLastName(Guid.NewGuid(), Nothing, Nothing)
        nobody.Execute()
        Assert.Equal(New Object() {Nothing, Nothing}, nobody.OutputValues)
    End Sub

    <Fact>
    Public Sub Attendance_RecordedAndReadOnTheEvents()
        Db.Clear("Attendance")
        NewEventsTable()
        Dim eventId As Integer = AddEvent("Match", "Home game", Day1)
        ' A second call for the same member and event replaces the guest count, giving 4, not 7.
        SPs.AddAttendance(Member1, 3, eventId).Execute()
        SPs.AddAttendance(Member1, 4, eventId).Execute()
        Assert.Equal(New Object() {4}, OutputsOf(SPs.GetUserAttendance(eventId, Member1, Nothing)))
        ' Outputs are RSVP, total and current attendance as AddEvent stored them; member
        ' attendance leaves the current figure at 12.
        Assert.Equal(New Object() {True, 20, 12}, OutputsOf(SPs.GetAttendance(eventId, Nothing, Nothing, Nothing)))
        ' Sets the current attendance to 15 rather than adding to 12.
        SPs.AddEventsAttendance(eventId, 15).Execute()
        Assert.Equal(New Object() {True, 20, 15}, OutputsOf(SPs.GetAttendance(eventId, Nothing, Nothing, Nothing)))
        ' For an unknown event every output stays Nothing.
        Assert.Equal(New Object() {Nothing}, OutputsOf(SPs.GetUserAttendance(eventId + 1000, Member1, Nothing)))
        Assert.Equal(New Object() {Nothing, Nothing, Nothing}, OutputsOf(SPs.GetAttendance(eventId + 1000, Nothing, Nothing, Nothing)))
    End Sub

    <Fact>
    Public Sub Downloads_ListedByEventAndByNews()
        Db.Clear("Downloads", "DownloadsInEvents", "DownloadsInNews")
        Dim downloads As New DownloadsController()
        downloads.Insert("http://club/rules.pdf", "Rules")
        downloads.Insert("http://club/map.pdf", "Map")
        Dim ids As Integer() = downloads.FetchAll().Select(Function(d) d.Id).ToArray()
        ' Event 7 gets both downloads and news 9 only the map; the link tables hold plain numbers
        ' here.
        DownloadsInEvents.Insert(7, ids(0))
        DownloadsInEvents.Insert(7, ids(1))
        DownloadsInNews.Insert(9, ids(1))
        ' Titles come back in the order the downloads were inserted.
        Assert.Equal({"Rules", "Map"}, Read(SPs.DownloadsByEvent(7), "title"))
        Assert.Equal({"Map"}, Read(SPs.DownloadsByNews(9), "title"))
        Assert.Empty(Read(SPs.DownloadsByEvent(8), "title"))
    End Sub

    <Fact>
    Public Sub Blog_TitleOfAPost()
        Db.Clear("BlogPosts")
        BlogPosts.Insert("Opening day", "We won", Day1, Member1)
        Dim postId As Integer = Assert.Single(New BlogPostsCollection().Load()).Postid
        ' The post id is passed as text; an unknown id leaves the title output Nothing.
        Assert.Equal(New Object() {"Opening day"}, OutputsOf(SPs.GetBlogTitle(postId.ToString(), Nothing)))
        Assert.Equal(New Object() {Nothing}, OutputsOf(SPs.GetBlogTitle((postId + 1000).ToString(), Nothing)))
    End Sub

    <Fact>
    Public Sub Locations_NeighboursAndPages()
        Db.Clear("Locations")
        Dim locations As New LocationsController()
        For Each title As String In {"Field", "Hall", "Gym"}
            locations.Insert(title, Nothing, Nothing, 0, Nothing, Nothing)
        Next
        Dim ids As Integer() = locations.FetchAll().Select(Function(l) l.Id).ToArray()
        ' Outputs are previous then next, so the middle location gets Field's and Gym's ids.
        Assert.Equal(New Object() {ids(0), ids(2)}, OutputsOf(SPs.NextPrevLocation(ids(1), Nothing, Nothing)))
        Assert.Equal(New Object() {Nothing, ids(1)}, OutputsOf(SPs.NextPrevLocation(ids(0), Nothing, Nothing)))
        ' An id past the last row still finds the nearest lower id as previous, with no next.
        Assert.Equal(New Object() {ids(2), Nothing}, OutputsOf(SPs.NextPrevLocation(ids(2) + 1000, Nothing, Nothing)))
        ' Page numbers start at 1, and page 2 of size 2 holds the one remaining location.
        Assert.Equal({"Field", "Hall"}, Read(SPs.PagedLocationsList(1, 2), "title"))
        Assert.Equal({"Gym"}, Read(SPs.PagedLocationsList(2, 2), "title"))
    End Sub

    <Fact>
    Public Sub Albums_OfAnOwner_AllOrOnePage()
        Db.Clear("Albums")
        For Each title As String In {"2022", "2023", "2024"}
            Exec("INSERT INTO Albums (ownerid, title) VALUES (@owner, @title)", "@owner", Member1, "@title", title)
        Next
        Exec("INSERT INTO Albums (ownerid, title) VALUES (@owner, @title)", "@owner", Member2, "@title", "Other")
        Assert.Equal({"2022", "2023", "2024"}, Read(SPs.AlbumList(Member1), "title"))
        ' Page 2 of size 2 over Member1's three albums leaves only 2024; Member2's album is never
        ' counted.
        Assert.Equal({"2024"}, Read(SPs.PagedAlbumList(Member1, 2, 2), "title"))
        Assert.Equal({"2022", "2023"}, Read(SPs.PagedAlbumList1(Member1, 1, 2), "title"))
        Assert.Empty(Read(SPs.AlbumList(Guid.NewGuid()), "title"))
    End Sub

    Private Shared Function NewMember(ByVal name As String, ByVal approved As Boolean) As Guid
        ' Creates a membership user with the given approval; the single output is the new user's
        ' id.
        Dim sp As StoredProcedure = SPs.AspnetMembershipCreateUser("ClubSite", name, "pw", "salt", name & "@club", "Q", "A", approved, Day1, Day1, 1, 1, Nothing)
        sp.Execute()
        ' AsGuid accepts the id whether it comes back as a Guid or as text.
        Return AsGuid(sp.OutputValues.Single())
    End Function

    ''' <summary>
    ''' Runs the procedure and returns all its outputs, which callers compare as a whole list.
    ''' </summary>
    Private Shared Function OutputsOf(ByVal sp As StoredProcedure) As List(Of Object)
        sp.Execute()
        Return sp.OutputValues
    End Function
End Class
