Imports System.Data.Common

''' <summary>The rules that every record job rests on, through the records and controllers.</summary>
Public Class ActiveRecordRuleTests
    ''' <summary>
    ''' Two fixed, distinct member keys, so rows with a two-column key can be told apart by their
    ''' member.
    ''' </summary>
    Private Shared ReadOnly Member1 As New Guid("11111111-1111-1111-1111-111111111111")
    Private Shared ReadOnly Member2 As New Guid("22222222-2222-2222-2222-222222222222")
    ''' <summary>
    ''' A fixed date with no fractional seconds, so a stored value can be compared exactly after it
    ''' is read back.
    ''' </summary>
    Private Shared ReadOnly Day1 As New DateTime(2024, 5, 1, 18, 30, 0)

    <Fact>
    Public Sub Save_InsertsANewRecord_AndUpdatesOneThatIsLoadedMarkedOldOrNotNew()
        ' Each test first empties the tables it reads, so that Assert.Single and Assert.Empty
        ' count only rows the test made.
        Db.Clear("Links")
        Dim link As New Links()
        link.Name = "A"
        link.Url = "http://a/"
        ' An insert of a new record sets Linkid from the database, which the next check requires
        ' to be positive.
        link.Save("ann")
        Dim id As Integer = link.Linkid
        Assert.True(id > 0)
        ' A record loaded by id saves as an update: FetchAll still holds one row, now named B.
        Dim loaded As New Links(id)
        loaded.Name = "B"
        loaded.Save()
        Assert.Equal("B", Assert.Single(New LinksController().FetchAll()).Name)
        Dim marked As New Links()
        marked.Linkid = id
        marked.Name = "C"
        marked.Url = "http://c/"
        ' A fresh record carrying an existing id is still new, and saving it would insert. MarkOld
        ' makes Save update row id, so there is still one row, now named C.
        marked.MarkOld()
        marked.Save()
        Assert.Equal("C", Assert.Single(New LinksController().FetchAll()).Name)
        Dim cleared As New Links()
        cleared.Linkid = id
        cleared.Name = "D"
        cleared.Url = "http://d/"
        ' Clearing IsNew has the same effect as MarkOld.
        cleared.IsNew = False
        cleared.Save()
        Assert.Equal("D", Assert.Single(New LinksController().FetchAll()).Name)
    End Sub

    <Fact>
    Public Sub SetDefaults_GivesEachDefaultSetting_AndNewWithFalseGivesNone()
        ' The parameterless constructor applies the default settings pinned below.
        Dim profile As New MemberProfile()
        Assert.Equal(New DateTime(2000, 1, 1), profile.Newmsgthreshold)
        Assert.Equal({"", ""}, {profile.Signature, profile.Bio})
        Assert.Equal({False, True, True, True, False}, {profile.Sortdesc, profile.Showavatars, profile.Showsignatures, profile.Sendwatchemails, profile.Showemail})
        Assert.Equal(10, profile.Msgsperpage)
        Dim message As New Messages()
        Assert.Equal("No Subject", message.Subject)
        Assert.Equal(0, message.Parentmsgid)
        ' Postdate is taken from the clock at construction, so it must fall in the minute before
        ' the check.
        Assert.InRange(message.Postdate, DateTime.Now.AddMinutes(-1), DateTime.Now)
        ' Passing False skips the defaults, so fields keep their type defaults: Nothing, zero and
        ' False.
        Dim bare As New MemberProfile(False)
        Assert.Null(bare.Signature)
        Assert.Equal(0, bare.Msgsperpage)
        Assert.False(bare.Showavatars)
    End Sub

    <Fact>
    Public Sub Insert_LeavesUnassignedColumnsToTheDatabaseDefaults()
        Db.Clear("Messages")
        ' Built without defaults, Subject, Parentmsgid and Postdate are never assigned. The reload
        ' shows the same values the constructor would give, and the date window is a day either
        ' side, so it does not depend on the database clock.
        Dim message As New Messages(False)
        message.Memberid = Member1
        message.Threadid = 1
        message.Answer = False
        message.Save()
        Dim row As New Messages(message.Id)
        Assert.Equal("No Subject", row.Subject)
        Assert.Equal(0, row.Parentmsgid)
        Assert.InRange(row.Postdate, DateTime.Now.AddDays(-1), DateTime.Now.AddDays(1))
    End Sub

    <Fact>
    Public Sub DeleteAndDestroy_CountTheRows_AndTheControllersWantExactlyOne()
        Db.Clear("Players", "Attendance")
        Dim ctl As New PlayersController()
        ctl.Insert(Member1)
        Dim id As Integer = Assert.Single(ctl.FetchAll()).Id
        ' Delete returns the number of rows removed, 0 for an id that no row has. The controller's
        ' Destroy returns False unless that count is exactly one.
        Assert.Equal(0, Players.Delete(id + 1000))
        Assert.False(ctl.Destroy(id + 1000))
        Assert.Equal(1, Players.Destroy(id))
        Dim attendance As New AttendanceController()
        ' Two rows share the value 5, so Delete(5) removes two rows and returns False. FetchAll is
        ' empty afterwards, so both rows are gone despite the False result.
        attendance.Insert(5, Member1, 0)
        attendance.Insert(5, Member2, 0)
        Assert.False(attendance.Delete(5))
        Assert.Empty(attendance.FetchAll())
    End Sub

    <Fact>
    Public Sub WhereLoad_WithNoMatch_IsEmpty_AndFetchByIDIsNothing()
        Db.Clear("Seasons", "Teams")
        ' The controller's FetchByID gives an empty collection when no row matches, while
        ' ActiveRecord.FetchByID gives Nothing.
        Dim found As SeasonsCollection = New SeasonsController().FetchByID(42)
        Assert.NotNull(found)
        Assert.Empty(found)
        Assert.Null(ActiveRecord(Of Teams).FetchByID(42))
    End Sub

    <Fact>
    Public Sub ForeignKeyProperties_FetchTheRelatedRows()
        ' Every table the test writes is emptied, so each related-row lookup below finds only
        ' these rows.
        Db.Clear("Seasons", "Teams", "Games", "Players", "PlayersInStats", "PlayersInTeams", "Threads", "Messages", "MemberInfo", "MembersThreads")
        Dim season As New Seasons()
        season.StartDate = Day1
        season.EndDate = Day1
        season.SimpleName = "S"
        season.Save()
        Dim home As Teams = NewTeam(season.Id)
        Dim away As Teams = NewTeam(season.Id)
        ' The ids are sorted before comparing, so the order in which TeamsRecords returns them
        ' does not matter.
        Assert.Equal({home.Id, away.Id}, season.TeamsRecords().Select(Function(t) t.Id).OrderBy(Function(i) i))
        Dim game As New Games()
        game.Team1id = home.Id
        game.Team2id = away.Id
        game.Dte = Day1
        game.Team1score = "1"
        game.Team2score = "0"
        game.IsComplete = True
        game.Save()
        ' Teams follows Team1id and TeamsToTeam2id follows Team2id.
        Assert.Equal(home.Id, game.Teams.Id)
        Assert.Equal(away.Id, game.TeamsToTeam2id.Id)

        Dim player As New Players()
        player.MemKey = Member1
        player.Save()
        Dim stats As New PlayersInStats()
        ' These link rows are filled through SetColumnValue with the Columns names.
        stats.SetColumnValue(PlayersInStats.Columns.Gameid, game.Id)
        stats.SetColumnValue(PlayersInStats.Columns.PlayerID, player.Id)
        stats.Save()
        Dim onTeam As New PlayersInTeams()
        onTeam.SetColumnValue(PlayersInTeams.Columns.PlayerID, player.Id)
        onTeam.SetColumnValue(PlayersInTeams.Columns.TeamID, home.Id)
        onTeam.Save()
        Assert.Single(game.PlayersInStatsRecords())
        Assert.Single(player.PlayersInStatsRecords())
        Assert.Single(player.PlayersInTeamsRecords())

        Dim thread As New Threads()
        thread.Save()
        Dim message As New Messages()
        message.Memberid = Member1
        message.Threadid = thread.Threadid
        message.Answer = False
        message.Save()
        Assert.Equal(thread.Threadid, message.Threads.Threadid)
        ' A MemberInfo row for Member1 lets subscription.MemberInfo resolve below.
        MemberInfo.Insert(Nothing, Nothing, "Ann", "Lee", Nothing, Member1, Nothing)
        ClubStarterKit.Data.MembersThreads.Insert(Member1, thread.Threadid, Day1, False)
        Dim subscription As MembersThreads = Assert.Single(New MembersThreadsController().FetchByID(Member1))
        Assert.Equal("Ann", subscription.MemberInfo.Firstname)
        Assert.Equal(thread.Threadid, subscription.Threads.Threadid)
        ' The related row is fetched on each read. After Team1id points at an id no team has,
        ' Teams is Nothing rather than the earlier team.
        game.Team1id = away.Id + 1000
        Assert.Null(game.Teams)
    End Sub

    ''' <summary>
    ''' Saves a team named Lions in the given season. Save sets the Id that callers use.
    ''' </summary>
    Private Shared Function NewTeam(ByVal seasonId As Integer) As Teams
        Dim team As New Teams()
        team.SetColumnValue(Teams.Columns.SeasonID, seasonId)
        team.SetColumnValue(Teams.Columns.TeamName, "Lions")
        team.Save()
        Return team
    End Function

    <Fact>
    Public Sub TwoColumnDeletes_RemoveOnlyTheRowBothKeysMatch()
        Db.Clear("Attendance", "MembersThreads")
        Dim attendance As New AttendanceController()
        attendance.Insert(5, Member1, 1)
        attendance.Insert(5, Member2, 2)
        ' Only the row that matches both 5 and Member1 is removed, leaving Member2's row.
        Assert.True(attendance.Delete(5, Member1))
        Assert.Equal(Member2, Assert.Single(attendance.FetchAll()).Member)
        Dim subscriptions As New MembersThreadsController()
        subscriptions.Insert(Member1, 3, Day1, False)
        subscriptions.Insert(Member1, 4, Day1, False)
        Assert.True(subscriptions.Delete(Member1, 3))
        ' The result is True even though no row has thread 99.
        Assert.True(subscriptions.Delete(Member1, 99))
        Assert.Equal(4, Assert.Single(subscriptions.FetchAll()).Threadid)
    End Sub

    <Fact>
    Public Sub SavingADuplicateKey_ReachesTheCaller()
        Db.Clear("MemberProfile")
        MemberProfile.Insert(Member1, Day1, "", "", False, 10, True, True, True, False)
        ' The second insert of the same member key fails in the database, and the DbException
        ' reaches the caller without being caught.
        Assert.ThrowsAny(Of DbException)(Sub() MemberProfile.Insert(Member1, Day1, "", "", False, 10, True, True, True, False))
    End Sub
End Class
