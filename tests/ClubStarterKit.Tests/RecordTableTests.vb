''' <summary>
''' One test per table: insert through the controller (or the record's shared Insert), fetch by id,
''' update through the controller and the record's shared Update, then delete; what comes back is
''' what was saved.
''' </summary>
Public Class RecordTableTests
    ''' <summary>
    ''' Two distinct member keys, so an update that swaps them is visible.
    ''' </summary>
    Private Shared ReadOnly Member1 As New Guid("11111111-1111-1111-1111-111111111111")
    Private Shared ReadOnly Member2 As New Guid("22222222-2222-2222-2222-222222222222")
    ''' <summary>
    ''' Dates far apart, so each update shows up as a changed value.
    ''' </summary>
    Private Shared ReadOnly Day1 As New DateTime(2024, 5, 1, 18, 30, 0)
    Private Shared ReadOnly Day2 As New DateTime(2024, 6, 2, 9, 15, 0)

    <Fact>
    Public Sub Seasons()
        Db.Clear("Seasons")
        Dim ctl As New SeasonsController()
        ctl.Insert(Day1, Day2, "Spring")
        ' The id is generated by the database, so it is read from the only row rather than
        ' assumed.
        Dim id As Integer = Assert.Single(ctl.FetchAll()).Id
        Dim row As Seasons = Assert.Single(ctl.FetchByID(id))
        Assert.Equal({Day1, Day2}, {row.StartDate, row.EndDate})
        Assert.Equal("Spring", row.SimpleName)
        ' Controller Update takes the key first, then every column.
        ctl.Update(id, Day2, Day2, "Summer")
        Assert.Equal("Summer", Assert.Single(ctl.FetchByID(id)).SimpleName)
        ' The record's shared Update is a separate write path; EndDate back at Day1 shows it took
        ' effect.
        ClubStarterKit.Data.Seasons.Update(id, Day1, Day1, "Autumn")
        Assert.Equal(Day1, Assert.Single(ctl.FetchByID(id)).EndDate)
        ' Delete returns True for a row that existed, and FetchAll is empty afterwards.
        Assert.True(ctl.Delete(id))
        Assert.Empty(ctl.FetchAll())
    End Sub

    <Fact>
    Public Sub Games()
        Db.Clear("Games")
        Dim ctl As New GamesController()
        ' Scores are stored as strings, and NewsID Nothing is stored as null.
        ctl.Insert(1, 2, Day1, "3", "1", Nothing, True)
        Dim id As Integer = Assert.Single(ctl.FetchAll()).Id
        Dim row As Games = Assert.Single(ctl.FetchByID(id))
        Assert.Equal({1, 2}, {row.Team1id, row.Team2id})
        Assert.Equal({"3", "1"}, {row.Team1score, row.Team2score})
        Assert.Equal(Day1, row.Dte)
        Assert.Null(row.NewsID)
        Assert.True(row.IsComplete)
        ctl.Update(id, 1, 2, Day1, "4", "4", 7, False)
        row = Assert.Single(ctl.FetchByID(id))
        Assert.Equal(7, row.NewsID)
        Assert.Equal("4", row.Team1score)
        ' Passing Nothing for NewsID clears the 7 set just before, so an update writes null rather
        ' than keeping the old value.
        ClubStarterKit.Data.Games.Update(id, 5, 6, Day2, "0", "0", Nothing, True)
        row = Assert.Single(ctl.FetchByID(id))
        Assert.Null(row.NewsID)
        Assert.Equal(5, row.Team1id)
        ' Games are removed with Destroy, which is expected to return True like Delete elsewhere.
        Assert.True(ctl.Destroy(id))
        Assert.Empty(ctl.FetchAll())
    End Sub

    <Fact>
    Public Sub Players()
        Db.Clear("Players")
        Dim ctl As New PlayersController()
        ' MemKey is the only column given; the id is generated.
        ctl.Insert(Member1)
        Dim id As Integer = Assert.Single(ctl.FetchAll()).Id
        Assert.Equal(Member1, Assert.Single(ctl.FetchByID(id)).MemKey)
        ctl.Update(id, Member2)
        Assert.Equal(Member2, Assert.Single(ctl.FetchByID(id)).MemKey)
        ClubStarterKit.Data.Players.Update(id, Member1)
        Assert.Equal(Member1, Assert.Single(ctl.FetchByID(id)).MemKey)
        Assert.True(ctl.Delete(id))
        Assert.Empty(ctl.FetchAll())
    End Sub

    <Fact>
    Public Sub Messages()
        Db.Clear("Messages")
        Dim ctl As New MessagesController()
        ' Thread 4 and parent 0 are plain numbers here; no thread or parent message is created for
        ' them.
        ctl.Insert(Member1, Day1, "Hello", "First post", 4, 0, False)
        Dim id As Integer = Assert.Single(ctl.FetchAll()).Id
        Dim row As Messages = Assert.Single(ctl.FetchByID(id))
        Assert.Equal({"Hello", "First post"}, {row.Subject, row.Body})
        Assert.Equal(Member1, row.Memberid)
        Assert.Equal(Day1, row.Postdate)
        Assert.Equal({4, 0}, {row.Threadid, row.Parentmsgid})
        ' Nothing for the body stores null, and Answer becomes True.
        ctl.Update(id, Member1, Day2, "Re", Nothing, 4, 0, True)
        row = Assert.Single(ctl.FetchByID(id))
        Assert.Null(row.Body)
        Assert.True(row.Answer)
        ' Member, parent and subject all change; the subject is the value checked.
        ClubStarterKit.Data.Messages.Update(id, Member2, Day2, "Edited", "Body", 4, 1, False)
        Assert.Equal("Edited", Assert.Single(ctl.FetchByID(id)).Subject)
        Assert.True(ctl.Delete(id))
        Assert.Empty(ctl.FetchAll())
    End Sub

    <Fact>
    Public Sub MembersThreads()
        Db.Clear("MembersThreads")
        Dim ctl As New MembersThreadsController()
        ' The member id is the key the caller supplies, so FetchByID takes Member1 and no id is
        ' read back.
        ctl.Insert(Member1, 3, Day1, True)
        Dim row As MembersThreads = Assert.Single(ctl.FetchByID(Member1))
        Assert.Equal(3, row.Threadid)
        Assert.Equal(Day1, row.Lastread)
        Assert.True(row.Watch)
        ctl.Update(Member1, 3, Day2, False)
        row = Assert.Single(ctl.FetchByID(Member1))
        Assert.Equal(Day2, row.Lastread)
        Assert.False(row.Watch)
        ' Sets last-read back to Day1 and watch back to True through the shared Update.
        ClubStarterKit.Data.MembersThreads.Update(Member1, 3, Day1, True)
        Assert.Equal(Day1, Assert.Single(ctl.FetchAll()).Lastread)
        Assert.True(ctl.Delete(Member1))
        Assert.Empty(ctl.FetchAll())
    End Sub

    <Fact>
    Public Sub MemberInfo()
        Db.Clear("MemberInfo")
        Dim ctl As New MemberInfoController()
        ' Arguments run address, phone, first and last name, avatar bytes, member id, newsletter.
        ctl.Insert("1 Main St", "555", "Ann", "Lee", New Byte() {1, 2, 3}, Member1, True)
        Dim row As MemberInfo = Assert.Single(ctl.FetchByID(Member1))
        Assert.Equal({"1 Main St", "555", "Ann", "Lee"}, {row.Address, row.Phone, row.Firstname, row.Lastname})
        Assert.Equal(New Byte() {1, 2, 3}, row.Avatar)
        Assert.True(row.Newsletter)
        ' An update writes every column: Nothing clears address, avatar and newsletter instead of
        ' leaving them.
        ctl.Update(Nothing, Nothing, "Anne", "Lee", Nothing, Member1, Nothing)
        row = Assert.Single(ctl.FetchByID(Member1))
        Assert.Equal("Anne", row.Firstname)
        Assert.Null(row.Address)
        Assert.Null(row.Avatar)
        Assert.Null(row.Newsletter)
        ClubStarterKit.Data.MemberInfo.Update("2 Side St", Nothing, "Anne", "Lee", Nothing, Member1, False)
        Assert.False(Assert.Single(ctl.FetchAll()).Newsletter)
        ' Removed with Destroy, keyed by the member id.
        Assert.True(ctl.Destroy(Member1))
        Assert.Empty(ctl.FetchAll())
    End Sub

    <Fact>
    Public Sub MemberProfile()
        Db.Clear("MemberProfile")
        Dim ctl As New MemberProfileController()
        ' The fifth argument is sort descending and the sixth the 25 messages per page; the four
        ' booleans after it map to show avatars, show signatures, send watch emails and show
        ' email.
        ctl.Insert(Member1, Day1, "sig", "bio", True, 25, False, True, False, True)
        Dim row As MemberProfile = Assert.Single(ctl.FetchByID(Member1))
        Assert.Equal(Day1, row.Newmsgthreshold)
        Assert.Equal({"sig", "bio"}, {row.Signature, row.Bio})
        Assert.Equal(25, row.Msgsperpage)
        Assert.Equal({True, False, True, False, True}, {row.Sortdesc, row.Showavatars, row.Showsignatures, row.Sendwatchemails, row.Showemail})
        ctl.Update(Member1, Day2, "", "", False, 10, True, True, True, False)
        row = Assert.Single(ctl.FetchByID(Member1))
        Assert.Equal(10, row.Msgsperpage)
        ' Empty strings come back as empty strings, not null.
        Assert.Equal("", row.Signature)
        ClubStarterKit.Data.MemberProfile.Update(Member1, Day2, "s2", "b2", False, 5, True, True, True, False)
        Assert.Equal(5, Assert.Single(ctl.FetchAll()).Msgsperpage)
        Assert.True(ctl.Delete(Member1))
        Assert.Empty(ctl.FetchAll())
    End Sub

    <Fact>
    Public Sub Images()
        Db.Clear("images")
        Dim ctl As New ImagesController()
        ' Byte arrays in order: large, thumbnail, original; 9 is the album number.
        ctl.Insert("Team", New Byte() {1}, New Byte() {2}, New Byte() {3}, 9, "note")
        Dim id As Integer = Assert.Single(ctl.FetchAll()).Id
        Dim row As Images = Assert.Single(ctl.FetchByID(id))
        Assert.Equal("Team", row.Title)
        Assert.Equal({New Byte() {1}, New Byte() {2}, New Byte() {3}}, {row.Largeimage, row.Thumbimage, row.Origimage})
        Assert.Equal(9, row.Album)
        ' Nothing for thumbnail and original clears both, while the large image is replaced.
        ctl.Update(id, "Team 2", New Byte() {4}, Nothing, Nothing, 9, Nothing)
        row = Assert.Single(ctl.FetchByID(id))
        Assert.Null(row.Thumbimage)
        Assert.Null(row.Origimage)
        Assert.Equal(New Byte() {4}, row.Largeimage)
        ClubStarterKit.Data.Images.Update(id, "Team 3", New Byte() {5}, New Byte() {6}, Nothing, 1, "n")
        Assert.Equal(New Byte() {6}, Assert.Single(ctl.FetchByID(id)).Thumbimage)
        Assert.True(ctl.Delete(id))
        Assert.Empty(ctl.FetchAll())
    End Sub

    <Fact>
    Public Sub Image()
        Db.Clear("image")
        Dim ctl As New ImageController()
        ' Nothing for the notes stores null, checked below.
        ctl.Insert("Goal", "goal.jpg", 2, Nothing)
        Dim id As Integer = Assert.Single(ctl.FetchAll()).Id
        Dim row As Image = Assert.Single(ctl.FetchByID(id))
        Assert.Equal({"Goal", "goal.jpg"}, {row.Title, row.ImageFileName})
        Assert.Equal(2, row.Album)
        Assert.Null(row.Notes)
        ctl.Update(id, "Save", "save.jpg", 3, "late")
        Assert.Equal("late", Assert.Single(ctl.FetchByID(id)).Notes)
        ClubStarterKit.Data.Image.Update(id, "Miss", "miss.jpg", 4, Nothing)
        Assert.Equal("Miss", Assert.Single(ctl.FetchByID(id)).Title)
        Assert.True(ctl.Delete(id))
        Assert.Empty(ctl.FetchAll())
    End Sub

    <Fact>
    Public Sub Locations()
        Db.Clear("Locations")
        Dim ctl As New LocationsController()
        ' Photo 1 is a plain number; the strings map to title, description, link, directions and
        ' address.
        ctl.Insert("Field", "Grass", "http://field/", 1, "North", "1 Park Rd")
        Dim id As Integer = Assert.Single(ctl.FetchAll()).Id
        Dim row As Locations = Assert.Single(ctl.FetchByID(id))
        Assert.Equal({"Field", "Grass", "http://field/", "North", "1 Park Rd"}, {row.Title, row.Description, row.LinkURL, row.Directions, row.Address})
        Assert.Equal(1, row.Photo)
        ' Only title and photo are given; the Nothing arguments clear the other columns, as the
        ' null address shows.
        ctl.Update(id, "Hall", Nothing, Nothing, 2, Nothing, Nothing)
        row = Assert.Single(ctl.FetchByID(id))
        Assert.Equal("Hall", row.Title)
        Assert.Null(row.Address)
        ClubStarterKit.Data.Locations.Update(id, "Gym", "d", "l", 3, "dir", "a")
        Assert.Equal("Gym", Assert.Single(ctl.FetchByID(id)).Title)
        Assert.True(ctl.Delete(id))
        Assert.Empty(ctl.FetchAll())
    End Sub

    <Fact>
    Public Sub Links()
        Db.Clear("Links")
        Dim ctl As New LinksController()
        ctl.Insert("League", "http://league/")
        ' This table's key is Linkid rather than Id.
        Dim id As Integer = Assert.Single(ctl.FetchAll()).Linkid
        Dim row As Links = Assert.Single(ctl.FetchByID(id))
        Assert.Equal({"League", "http://league/"}, {row.Name, row.Url})
        ctl.Update(id, "Cup", "http://cup/")
        Assert.Equal("Cup", Assert.Single(ctl.FetchByID(id)).Name)
        ClubStarterKit.Data.Links.Update(id, "Shop", "http://shop/")
        Assert.Equal("http://shop/", Assert.Single(ctl.FetchByID(id)).Url)
        Assert.True(ctl.Delete(id))
        Assert.Empty(ctl.FetchAll())
    End Sub

    <Fact>
    Public Sub WebSettings()
        Db.Clear("WebSettings")
        Dim ctl As New WebSettingsController()
        ' Sixteen values; the assertions below pair each with its property, the strings first,
        ' then the four flags and the three numbers.
        ctl.Insert("Club", "Go", "(c)", "Town", "http://club/", "mail", "user", "pw", True, False, 20, True, "admin", False, 2, 7)
        Dim id As Integer = Assert.Single(ctl.FetchAll()).Id
        Dim row As WebSettings = Assert.Single(ctl.FetchByID(id))
        Assert.Equal({"Club", "Go", "(c)", "Town", "http://club/", "mail", "user", "pw", "admin"},
                     {row.Name, row.Slogan, row.Copyright, row.Address, row.SiteURL, row.MailServer, row.MailUsername, row.MailPassword, row.Webmaster})
        Assert.Equal({True, False, True, False}, {row.EmailVerification, row.AdminVerification, row.ReportCMS, row.IsHighestWinner})
        Assert.Equal({20, 2, 7}, {row.PageSize, row.ModerationLevel, row.CurrentSeason})
        ' Every setting is passed again even when unchanged; name and page size are the values
        ' checked.
        ctl.Update(id, "Club 2", "Go", "(c)", "Town", "http://club/", "mail", "user", "pw", False, True, 30, False, "admin", True, 1, 8)
        row = Assert.Single(ctl.FetchByID(id))
        Assert.Equal("Club 2", row.Name)
        Assert.Equal(30, row.PageSize)
        ClubStarterKit.Data.WebSettings.Update(id, "Club 3", "Go", "(c)", "Town", "http://club/", "mail", "user", "pw", False, True, 40, False, "admin", True, 1, 8)
        Assert.Equal(40, Assert.Single(ctl.FetchByID(id)).PageSize)
        Assert.True(ctl.Delete(id))
        Assert.Empty(ctl.FetchAll())
    End Sub

    <Fact>
    Public Sub HitCounter()
        Db.Clear("HitCounter")
        Dim ctl As New HitCounterController()
        ' Username Nothing is stored as null.
        ctl.Insert(Day1, "/default.aspx", Nothing)
        Dim id As Integer = Assert.Single(ctl.FetchAll()).Id
        Dim row As HitCounter = Assert.Single(ctl.FetchByID(id))
        Assert.Equal(Day1, row.DteTime)
        Assert.Equal("/default.aspx", row.Page)
        Assert.Null(row.Username)
        ctl.Update(id, Day2, "/news.aspx", "ann")
        Assert.Equal("ann", Assert.Single(ctl.FetchByID(id)).Username)
        ClubStarterKit.Data.HitCounter.Update(id, Day2, "/events.aspx", Nothing)
        Assert.Equal("/events.aspx", Assert.Single(ctl.FetchByID(id)).Page)
        Assert.True(ctl.Delete(id))
        Assert.Empty(ctl.FetchAll())
    End Sub

    <Fact>
    Public Sub BlogPosts()
        Db.Clear("BlogPosts")
        ' This table goes in through the record's shared Insert and comes back through a
        ' collection query instead of a controller.
        ClubStarterKit.Data.BlogPosts.Insert("Opening", "We won", Day1, Member1)
        Dim id As Integer = Assert.Single(New BlogPostsCollection().Load()).Postid
        ' Filters the collection on the post id column.
        Dim row As BlogPosts = Assert.Single(New BlogPostsCollection().Where(ClubStarterKit.Data.BlogPosts.Columns.Postid, id).Load())
        Assert.Equal({"Opening", "We won"}, {row.Title, row.PostText})
        Assert.Equal(Day1, row.Postdate)
        Assert.Equal(Member1, row.Memid)
        ClubStarterKit.Data.BlogPosts.Update(id, "Closing", "We lost", Day2, Member2)
        ' Loads the row by its key through the constructor.
        row = New BlogPosts(id)
        Assert.Equal("Closing", row.Title)
        Assert.Equal(Member2, row.Memid)
        ' Unlike the controllers' Boolean result, this Delete returns the number of rows removed.
        Assert.Equal(1, ClubStarterKit.Data.BlogPosts.Delete(id))
        Assert.Empty(New BlogPostsCollection().Load())
    End Sub

    <Fact>
    Public Sub BlogComments()
        Db.Clear("BlogComments")
        Dim ctl As New BlogCommentsController()
        ctl.Insert(3, "Ann", "ann@club", "Nice")
        ' The key is Commentid; 3 is the post number the comment belongs to.
        Dim id As Integer = Assert.Single(ctl.FetchAll()).Commentid
        Dim row As BlogComments = Assert.Single(ctl.FetchByID(id))
        Assert.Equal({"Ann", "ann@club", "Nice"}, {row.Name, row.Email, row.Comment})
        Assert.Equal(3, row.Postid)
        ctl.Update(id, 3, "Ann", "ann@club", "Very nice")
        Assert.Equal("Very nice", Assert.Single(ctl.FetchByID(id)).Comment)
        ClubStarterKit.Data.BlogComments.Update(id, 4, "Bo", "bo@club", "Meh")
        Assert.Equal("Bo", Assert.Single(ctl.FetchByID(id)).Name)
        Assert.True(ctl.Delete(id))
        Assert.Empty(ctl.FetchAll())
    End Sub

    <Fact>
    Public Sub SpamFlag()
        Db.Clear("SpamFlag")
        Dim ctl As New SpamFlagController()
        ' Message 8, reporter Member1, moderator Member2, a reason, and resolved set to False.
        ctl.Insert(8, Member1, Member2, "rude", False)
        Dim id As Integer = Assert.Single(ctl.FetchAll()).Id
        Dim row As SpamFlag = Assert.Single(ctl.FetchByID(id))
        Assert.Equal(8, row.MessageID)
        Assert.Equal({Member1, Member2}, {row.ReporterKey, row.ModeratorKey})
        Assert.Equal("rude", row.Reason)
        ' Reason Nothing stores null, and the flag becomes resolved.
        ctl.Update(id, 8, Member1, Member2, Nothing, True)
        row = Assert.Single(ctl.FetchByID(id))
        Assert.Null(row.Reason)
        Assert.True(row.IsResolved)
        ' Swaps reporter and moderator; the reason is the value checked.
        ClubStarterKit.Data.SpamFlag.Update(id, 9, Member2, Member1, "spam", False)
        Assert.Equal("spam", Assert.Single(ctl.FetchByID(id)).Reason)
        Assert.True(ctl.Delete(id))
        Assert.Empty(ctl.FetchAll())
    End Sub

    <Fact>
    Public Sub Attendance()
        Db.Clear("Attendance")
        Dim ctl As New AttendanceController()
        ' The attendance key is the event number 5 the caller gives, so no id is read back.
        ctl.Insert(5, Member1, 2)
        Dim row As Attendance = Assert.Single(ctl.FetchByID(5))
        Assert.Equal(Member1, row.Member)
        Assert.Equal(2, row.Numofguest)
        ' Changes the guest count for event 5 from 2 to 4.
        ctl.Update(5, Member1, 4)
        Assert.Equal(4, Assert.Single(ctl.FetchByID(5)).Numofguest)
        ClubStarterKit.Data.Attendance.Update(5, Member1, 1)
        Assert.Equal(1, Assert.Single(ctl.FetchAll()).Numofguest)
        Assert.True(ctl.Delete(5))
        Assert.Empty(ctl.FetchAll())
    End Sub

    <Fact>
    Public Sub Downloads()
        Db.Clear("Downloads")
        Dim ctl As New DownloadsController()
        ctl.Insert("http://club/rules.pdf", "Rules")
        Dim id As Integer = Assert.Single(ctl.FetchAll()).Id
        Dim row As Downloads = Assert.Single(ctl.FetchByID(id))
        Assert.Equal({"http://club/rules.pdf", "Rules"}, {row.Url, row.Title})
        ' Only the controller's Update is exercised for downloads.
        ctl.Update(id, "http://club/rules2.pdf", "New rules")
        Assert.Equal("New rules", Assert.Single(ctl.FetchByID(id)).Title)
        Assert.True(ctl.Delete(id))
        Assert.Empty(ctl.FetchAll())
    End Sub

    <Fact>
    Public Sub DownloadsInEvents()
        Db.Clear("DownloadsInEvents")
        Dim ctl As New DownloadsInEventsController()
        ' Link rows hold an event number and a download number, in that order.
        ctl.Insert(3, 4)
        Dim id As Integer = Assert.Single(ctl.FetchAll()).Id
        Dim row As DownloadsInEvents = Assert.Single(ctl.FetchByID(id))
        Assert.Equal({3, 4}, {row.Eventid, row.Downloadid})
        ctl.Update(id, 5, 6)
        Assert.Equal(5, Assert.Single(ctl.FetchByID(id)).Eventid)
        ClubStarterKit.Data.DownloadsInEvents.Update(id, 7, 8)
        Assert.Equal(8, Assert.Single(ctl.FetchByID(id)).Downloadid)
        Assert.True(ctl.Delete(id))
        Assert.Empty(ctl.FetchAll())
    End Sub

    <Fact>
    Public Sub DownloadsInNews()
        Db.Clear("DownloadsInNews")
        Dim ctl As New DownloadsInNewsController()
        ' Link rows hold a news number and a download number, in that order.
        ctl.Insert(3, 4)
        Dim id As Integer = Assert.Single(ctl.FetchAll()).Id
        Dim row As DownloadsInNews = Assert.Single(ctl.FetchByID(id))
        Assert.Equal({3, 4}, {row.Newsid, row.Downloadid})
        ctl.Update(id, 5, 6)
        Assert.Equal(5, Assert.Single(ctl.FetchByID(id)).Newsid)
        ' The shared Update changes both numbers; the download side is the one checked.
        ClubStarterKit.Data.DownloadsInNews.Update(id, 7, 8)
        Assert.Equal(8, Assert.Single(ctl.FetchByID(id)).Downloadid)
        Assert.True(ctl.Delete(id))
        Assert.Empty(ctl.FetchAll())
    End Sub
End Class
