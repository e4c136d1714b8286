''' <summary>
''' The sports procedures in the library's schema, run through SPs on a league each test puts in:
''' seasons 2023 and 2024; Lions in both, Tigers in 2024; 2024 games Lions-Tigers 3-1 and Tigers-Lions
''' 2-2 (complete) and one more not yet played; Ann plays for the Lions, Bob for the Tigers.
''' </summary>
Public Class SportsProcedureTests
    ''' <summary>
    ''' Ann and Bob are the member keys that NewPlayer stores, and the procedures look players up by
    ''' these keys. Ann is linked only to the 2024 Lions and Bob only to the Tigers.
    ''' </summary>
    Private Shared ReadOnly Ann As New Guid("11111111-1111-1111-1111-111111111111")
    Private Shared ReadOnly Bob As New Guid("22222222-2222-2222-2222-222222222222")
    ''' <summary>
    ''' All league dates come from Day1: the 2023 season starts a year earlier, and the three 2024
    ''' games are 0, 7 and 14 days after it.
    ''' </summary>
    Private Shared ReadOnly Day1 As New DateTime(2024, 5, 1, 18, 30, 0)
    ''' <summary>
    ''' NewLeague fills these ids. Each test must call it before any assertion that uses them.
    ''' </summary>
    Private season2023, season2024, lions2023, lions, tigers, game1, game2, game3, annId As Integer

    <Fact>
    Public Sub Players_TeamAndStatisticsPerGameAndSeason()
        NewLeague()
        Assert.Equal(New Object() {lions}, Read(SPs.PlayersTeamID(Ann, season2024), "TeamID"))
        ' Ann's rows come back in game order, game1 and then game2, which matches the order of the
        ' PlayersInStats inserts.
        Assert.Equal(New Object() {game1, game2}, Read(SPs.PlayersSeasonGameData(Ann, season2024), "GameID"))
        Assert.Equal({2L, 1L}, Numbers(SPs.PlayersSeasonGameData(Ann, season2024), "Goals"))
        ' The totals add up Ann's two stat lines: 2 games, 2+1=3 goals and 1+0=1 assist.
        Assert.Equal({2L}, Numbers(SPs.PlayerSynopsizedStatistics(Ann, season2024), "Games"))
        Assert.Equal({3L}, Numbers(SPs.PlayerSynopsizedStatistics(Ann, season2024), "Goals"))
        Assert.Equal({1L}, Numbers(SPs.PlayerSynopsizedStatistics(Ann, season2024), "Assists"))
        Assert.Equal(New Object() {annId}, Read(SPs.GameStatistics(game1, lions), "PlayerID"))
        ' Only Bob's line (1 goal, 0 assists) belongs to the Tigers in game1, so this checks that
        ' the team filter excludes Ann's row.
        Assert.Equal({1L}, Numbers(SPs.GameStatistics(game1, tigers), "Goals"))
        ' Bob is linked only to a 2024 team, so there is no 2023 team row for him.
        Assert.Empty(Read(SPs.PlayersTeamID(Bob, season2023), "TeamID"))
        ' Ann has no 2023 stats, yet the summary still returns one row with 0 games rather than no
        ' rows.
        Assert.Equal({0L}, Numbers(SPs.PlayerSynopsizedStatistics(Ann, season2023), "Games"))
    End Sub

    <Fact>
    Public Sub SeasonsAndTeams_TeamsGamesAndResults()
        NewLeague()
        Assert.Equal({"2023", "2024"}, Read(SPs.TeamSeasonsList("Lions", lions), "SimpleName"))
        ' Selected marks the season of the team id passed in. Lions is the 2024 team, so 2023
        ' gives 0 and 2024 gives 1.
        Assert.Equal({0L, 1L}, Numbers(SPs.TeamSeasonsList("Lions", lions), "Selected"))
        Assert.Equal({"Lions", "Tigers"}, Read(SPs.SeasonsTeamList(season2024), "TeamName"))
        ' True returns only completed games (game1 and game2), and False returns only game3, the
        ' one not yet played.
        Assert.Equal(New Object() {game1, game2}, Read(SPs.SeasonGames(season2024, True), "id"))
        Assert.Equal(New Object() {game3}, Read(SPs.SeasonGames(season2024, False), "id"))
        ' The Lions won game1 3-1 at home and tied game2 2-2 away, and the incomplete game3 is not
        ' counted. That gives 1 win, 0 losses and 1 tie. For the Tigers it is 0, 1, 1.
        Assert.Equal({1L, 0L, 1L}, Results(lions))
        Assert.Equal({0L, 1L, 1L}, Results(tigers))
        Assert.Empty(Read(SPs.SeasonGames(season2023, True), "id"))
        ' The 2023 Lions have no games, yet TeamStats still returns a row of zeros.
        Assert.Equal({0L, 0L, 0L}, Results(lions2023))
    End Sub

    Private Sub NewLeague()
        ' Clearing every table the league touches keeps row counts and lookups limited to the data
        ' inserted below.
        Db.Clear("Seasons", "Teams", "Games", "Players", "PlayersInTeams", "PlayersInStats")
        season2023 = NewSeason("2023", Day1.AddYears(-1))
        season2024 = NewSeason("2024", Day1)
        lions2023 = NewTeam(season2023, "Lions")
        lions = NewTeam(season2024, "Lions")
        tigers = NewTeam(season2024, "Tigers")
        game1 = NewGame(lions, tigers, Day1, "3", "1", True)
        ' In game2 the Tigers are the home side, so team results must count a team on either side
        ' of a game.
        game2 = NewGame(tigers, lions, Day1.AddDays(7), "2", "2", True)
        ' game3 has 0-0 scores but is not complete. It must not be counted as a tie.
        game3 = NewGame(lions, tigers, Day1.AddDays(14), "0", "0", False)
        annId = NewPlayer(Ann, lions)
        Dim bobId As Integer = NewPlayer(Bob, tigers)
        ' Each array holds game, player, goals and assists, in that order.
        For Each line As Integer() In {New Integer() {game1, annId, 2, 1}, New Integer() {game2, annId, 1, 0}, New Integer() {game1, bobId, 1, 0}}
            Exec("INSERT INTO PlayersInStats (Gameid, PlayerID, Goals, Assists) VALUES (@game, @player, @goals, @assists)",
                 "@game", line(0), "@player", line(1), "@goals", line(2), "@assists", line(3))
        Next
    End Sub

    Private Shared Function NewSeason(ByVal name As String, ByVal start As DateTime) As Integer
        Dim season As New Seasons()
        season.StartDate = start
        ' Each season runs six months. The 2023 season ends before the 2024 season begins.
        season.EndDate = start.AddMonths(6)
        season.SimpleName = name
        season.Save()
        Return season.Id
    End Function

    Private Shared Function NewTeam(ByVal season As Integer, ByVal name As String) As Integer
        Dim team As New Teams()
        ' Each team row belongs to one season, so the Lions exist as two rows with different ids.
        team.SetColumnValue(Teams.Columns.SeasonID, season)
        team.SetColumnValue(Teams.Columns.TeamName, name)
        team.Save()
        Return team.Id
    End Function

    Private Shared Function NewGame(ByVal home As Integer, ByVal away As Integer, ByVal day As DateTime, ByVal homeScore As String, ByVal awayScore As String, ByVal complete As Boolean) As Integer
        Dim game As New Games()
        game.Team1id = home
        game.Team2id = away
        game.Dte = day
        game.Team1score = homeScore
        game.Team2score = awayScore
        game.IsComplete = complete
        game.Save()
        Return game.Id
    End Function

    Private Shared Function NewPlayer(ByVal memKey As Guid, ByVal team As Integer) As Integer
        Dim player As New Players()
        ' The Players row is saved first so that its Id exists for the PlayersInTeams link. The
        ' method returns the player id, not the link id.
        player.MemKey = memKey
        player.Save()
        Dim onTeam As New PlayersInTeams()
        onTeam.SetColumnValue(PlayersInTeams.Columns.PlayerID, player.Id)
        onTeam.SetColumnValue(PlayersInTeams.Columns.TeamID, team)
        onTeam.Save()
        Return player.Id
    End Function

    Private Shared Function Numbers(ByVal sp As StoredProcedure, ByVal column As String) As Long()
        ' Converting each value to Int64 keeps the assertions independent of which numeric type
        ' the provider returns for a column.
        Return Read(sp, column).Select(Function(v) Convert.ToInt64(v)).ToArray()
    End Function

    ''' <summary>The team's wins, losses and ties from TeamStats.</summary>
    Private Shared Function Results(ByVal team As Integer) As Long()
        ' Only the first row is read, which relies on TeamStats returning one row per team.
        Using reader As IDataReader = SPs.TeamStats(team).GetReader()
            reader.Read()
            Return {Convert.ToInt64(reader("Wins")), Convert.ToInt64(reader("Losses")), Convert.ToInt64(reader("Ties"))}
        End Using
    End Function
End Class
