Imports System.Data.Common

''' <summary>
''' The rest of the stand-in for ASP.NET's store (stubs/AspNetMembership.sql): profiles,
''' personalization with its administration, web events, schema versions and setup.
''' </summary>
Public Class AspNetProfileAndPersonalizationTests
    Private Const App As String = "ClubSite"
    Private Shared ReadOnly Day1 As New DateTime(2024, 5, 1, 18, 30, 0)
    Private Shared ReadOnly Day2 As DateTime = Day1.AddDays(1)
    Private Shared ReadOnly Day3 As DateTime = Day1.AddDays(2)

    <Fact>
    Public Sub Profiles_AreStoredFoundCountedAndDeleted()
        ' Starts from an empty store, including applications, so the listings and counts below see
        ' only the two profiles written next.
        ClearStore()
        ' Property names follow the profile format name:S:start:length, so Theme:S:0:4: points at
        ' the four characters of Blue; ann is stored as an authenticated user active on Day1, and
        ' guest as anonymous active on Day2.
        SPs.AspnetProfileSetProperties(App, "Theme:S:0:4:", "Blue", New Byte() {7}, "ann", False, Day1).Execute()
        SPs.AspnetProfileSetProperties(App, "Theme:S:0:3:", "Red", Nothing, "guest", True, Day2).Execute()
        ' User names match without regard to case, so ANN finds ann's row.
        Assert.Equal({"Blue"}, Read(SPs.AspnetProfileGetProperties(App, "ANN", Day1), "PropertyValuesString"))
        Assert.Equal(New Object() {New Byte() {7}}, Read(SPs.AspnetProfileGetProperties(App, "ann", Day1), "PropertyValuesBinary"))
        ' An unknown user yields no row at all rather than a row of nulls.
        Assert.Empty(Read(SPs.AspnetProfileGetProperties(App, "nobody", Day1), "PropertyNames"))

        ' The second argument selects by kind: 0 returns both profiles, 1 only the anonymous
        ' guest, and 2 only the authenticated ann.
        Assert.Equal({"ann", "guest"}, Read(SPs.AspnetProfileGetProfiles(App, 0, 0, 10, Nothing, Nothing), "UserName"))
        Assert.Equal({"guest"}, Read(SPs.AspnetProfileGetProfiles(App, 1, 0, 10, Nothing, Nothing), "UserName"))
        Assert.Equal({"ann"}, Read(SPs.AspnetProfileGetProfiles(App, 2, 0, 10, Nothing, Nothing), "UserName"))
        ' Page index is zero based, so page 1 of size 1 skips ann and returns guest.
        Assert.Equal({"guest"}, Read(SPs.AspnetProfileGetProfiles(App, 0, 1, 1, Nothing, Nothing), "UserName"))
        ' The name pattern a% and the Day1 inactivity cutoff each leave out guest, who was active
        ' on Day2.
        Assert.Equal({"ann"}, Read(SPs.AspnetProfileGetProfiles(App, 0, 0, 10, "a%", Day1), "UserName"))

        ' The cutoff is inclusive: ann, last active on Day1, counts as inactive at Day1, while
        ' asking for anonymous profiles only gives 0 because guest was active on Day2.
        Assert.Equal(New Object() {1L}, Read(SPs.AspnetProfileGetNumberOfInactiveProfiles(App, 0, Day1), "InactiveProfiles"))
        Assert.Equal(New Object() {0L}, Read(SPs.AspnetProfileGetNumberOfInactiveProfiles(App, 1, Day1), "InactiveProfiles"))
        ' Deletes ann and reports one row, leaving guest for the next call.
        Assert.Equal(New Object() {1L}, Read(SPs.AspnetProfileDeleteInactiveProfiles(App, 0, Day1), "ProfilesDeleted"))
        ' Names are comma separated; nobody has no profile, so only guest is counted.
        Assert.Equal(New Object() {1L}, Read(SPs.AspnetProfileDeleteProfiles(App, "guest,nobody"), "ProfilesDeleted"))
        Assert.Empty(Read(SPs.AspnetProfileGetProfiles(App, 0, 0, 10, Nothing, Nothing), "UserName"))
    End Sub

    ''' <summary>
    ''' Walks per-user and shared page settings through writes, reads, administration queries and
    ''' resets, each count depending on the rows the steps before left.
    ''' </summary>
    <Fact>
    Public Sub PageSettings_PerUserAndShared_AreStoredCountedAndReset()
        ClearStore()
        ' Before any write the application row does not exist yet, so the id output comes back
        ' null.
        Dim lookup As StoredProcedure = SPs.AspnetPersonalizationGetApplicationId(App, Nothing)
        lookup.Execute()
        Assert.Null(lookup.OutputValues.Single())
        SPs.AspnetPersonalizationPerUserSetPageSettings(App, "ann", "~/default.aspx", New Byte() {1}, Day1).Execute()
        SPs.AspnetPersonalizationPerUserSetPageSettings(App, "bob", "~/default.aspx", New Byte() {2}, Day2).Execute()
        SPs.AspnetPersonalizationAllUsersSetPageSettings(App, "~/default.aspx", New Byte() {3, 4}, Day1).Execute()
        SPs.AspnetPersonalizationAllUsersSetPageSettings(App, "~/news.aspx", New Byte() {5}, Day1).Execute()
        ' A new procedure object is needed because the first one still holds its null output.
        lookup = SPs.AspnetPersonalizationGetApplicationId(App, Nothing)
        lookup.Execute()
        Dim appId As Guid = AsGuid(lookup.OutputValues.Single())
        ' Creating the same path twice hands back the same id both times instead of making a
        ' second row.
        Dim path As StoredProcedure = SPs.AspnetPathsCreatePath(appId, "~/default.aspx", Nothing)
        path.Execute()
        Dim again As StoredProcedure = SPs.AspnetPathsCreatePath(appId, "~/default.aspx", Nothing)
        again.Execute()
        Assert.Equal(AsGuid(path.OutputValues.Single()), AsGuid(again.OutputValues.Single()))

        Assert.Equal(New Object() {New Byte() {1}}, Read(SPs.AspnetPersonalizationPerUserGetPageSettings(App, "ann", "~/default.aspx", Day1), "PageSettings"))
        Assert.Equal(New Object() {New Byte() {3, 4}}, Read(SPs.AspnetPersonalizationAllUsersGetPageSettings(App, "~/default.aspx"), "PageSettings"))
        ' Per-user reads do not fall back to shared settings: news.aspx has only a shared row, so
        ' ann gets nothing.
        Assert.Empty(Read(SPs.AspnetPersonalizationPerUserGetPageSettings(App, "ann", "~/news.aspx", Day1), "PageSettings"))
        Assert.Empty(Read(SPs.AspnetPersonalizationAllUsersGetPageSettings(App, "~/none.aspx"), "PageSettings"))

        ' The first argument True reads shared state, listed by path; False reads per-user state,
        ' listed by user name.
        Assert.Equal({"~/default.aspx", "~/news.aspx"}, Read(SPs.AspnetPersonalizationAdministrationFindState(True, App, 0, 10, Nothing, Nothing, Nothing), "Path"))
        ' bob, last active on Day2, falls outside the Day1 cutoff, so only ann is found.
        Assert.Equal({"ann"}, Read(SPs.AspnetPersonalizationAdministrationFindState(False, App, 0, 10, "~/%", Nothing, Day1), "UserName"))
        ' Zero-based page 1 of size 1 returns the second user, bob.
        Assert.Equal({"bob"}, Read(SPs.AspnetPersonalizationAdministrationFindState(False, App, 1, 1, Nothing, Nothing, Nothing), "UserName"))
        ' Counts the two per-user rows, ann's and bob's, on default.aspx.
        Assert.Equal(2, CountOut(SPs.AspnetPersonalizationAdministrationGetCountOfState(Nothing, False, App, Nothing, Nothing, Nothing)))
        Assert.Equal(1, CountOut(SPs.AspnetPersonalizationAdministrationGetCountOfState(Nothing, True, App, "%news%", Nothing, Nothing)))

        SPs.AspnetPersonalizationPerUserResetPageSettings(App, "ann", "~/default.aspx", Day3).Execute()
        Assert.Empty(Read(SPs.AspnetPersonalizationPerUserGetPageSettings(App, "ann", "~/default.aspx", Day3), "PageSettings"))
        SPs.AspnetPersonalizationAllUsersResetPageSettings(App, "~/news.aspx").Execute()
        ' Resetting shared state reports the rows it removed: 1 the first time, 0 once the row is
        ' gone.
        Assert.Equal(1, CountOut(SPs.AspnetPersonalizationAdministrationResetSharedState(Nothing, App, "~/default.aspx")))
        Assert.Equal(0, CountOut(SPs.AspnetPersonalizationAdministrationResetSharedState(Nothing, App, "~/default.aspx")))
        SPs.AspnetPersonalizationPerUserSetPageSettings(App, "ann", "~/news.aspx", New Byte() {6}, Day3).Execute()
        ' At this point ann's only per-user row is news.aspx at Day3 and bob's is default.aspx at
        ' Day2; the Day2 cutoff and the name bob select bob's row alone, so the count is 1.
        Assert.Equal(1, CountOut(SPs.AspnetPersonalizationAdministrationResetUserState(Nothing, App, Day2, "bob", Nothing)))
        ' Only ann's news.aspx row is left per-user, so 1; both shared rows were reset above, so
        ' the shared delete finds 0.
        Assert.Equal(1, CountOut(SPs.AspnetPersonalizationAdministrationDeleteAllState(False, App, Nothing)))
        Assert.Equal(0, CountOut(SPs.AspnetPersonalizationAdministrationDeleteAllState(True, App, Nothing)))
    End Sub

    <Fact>
    Public Sub WebEvents_AreStoredAsGiven()
        Db.Clear("aspnet_WebEvent_Events")
        ' A 32-character id, kept so the row can be read back by it.
        Dim eventId As String = New String("a"c, 32)
        SPs.AspnetWebEventLogEvent(eventId, Day1, Day1, "WebErrorEvent", 5D, 1D, 3005, 0, "Boom", "/srv/club", "/club", "WEB1",
                                   "http://club/x.aspx", "System.Exception", "stack").Execute()
        ' After the insert, flag 16 is expected to report the web-event table as the one holding
        ' data.
        Assert.Equal({"aspnet_WebEvent_Events"}, Read(SPs.AspnetAnyDataInTables(16), "TableName"))
        Dim query As New QueryCommand("SELECT * FROM aspnet_WebEvent_Events WHERE EventId = @id")
        query.AddParameter("@id", eventId)
        Using reader As IDataReader = DataService.GetReader(query)
            Assert.True(reader.Read())
            Assert.Equal({"Boom", "WEB1", "System.Exception"}, {reader("Message"), reader("MachineName"), reader("ExceptionType")})
            Assert.Equal(3005, reader("EventCode"))
            Assert.Equal(5D, reader("EventSequence"))
        End Using
        ' Logging a second event under the same id, with other values changed, is expected to fail
        ' in the database.
        Assert.ThrowsAny(Of DbException)(Sub() SPs.AspnetWebEventLogEvent(eventId, Day1, Day1, "WebErrorEvent", 6D, 1D, 3005, 0,
                                                                          Nothing, Nothing, Nothing, "WEB1", Nothing, Nothing, Nothing).Execute())
    End Sub

    <Fact>
    Public Sub SchemaVersions_AreRegisteredCheckedAndUnregistered_AndSetupDoesNothing()
        Db.Clear("aspnet_SchemaVersions")
        SPs.AspnetRegisterSchemaVersion("membership", "1", True, False).Execute()
        ' Feature names compare without regard to case: registered as membership, found as
        ' Membership.
        Assert.Equal(New Object() {1}, Read(SPs.AspnetCheckSchemaVersion("Membership", "1"), "IsRegistered"))
        Assert.Equal(New Object() {0}, Read(SPs.AspnetCheckSchemaVersion("membership", "2"), "IsRegistered"))
        ' The last argument True drops the earlier version 1 while registering 2, as the next
        ' check shows.
        SPs.AspnetRegisterSchemaVersion("membership", "2", True, True).Execute()
        Assert.Equal(New Object() {0}, Read(SPs.AspnetCheckSchemaVersion("membership", "1"), "IsRegistered"))
        SPs.AspnetUnRegisterSchemaVersion("membership", "2").Execute()
        Assert.Equal(New Object() {0}, Read(SPs.AspnetCheckSchemaVersion("membership", "2"), "IsRegistered"))
        ' Both setup procedures are expected to return 0.
        Assert.Equal(0, SPs.AspnetSetupRestorePermissions("aspnet_Membership").Execute())
        Assert.Equal(0, SPs.AspnetSetupRemoveAllRoleMembers("aspnet_Roles").Execute())
    End Sub

    Private Shared Sub ClearStore()
        ' Empties every table the profile and personalization tests touch; clearing
        ' aspnet_Applications is what makes the first application-id lookup come back null.
        Db.Clear("aspnet_Profile", "aspnet_PersonalizationPerUser", "aspnet_PersonalizationAllUsers", "aspnet_Paths",
                 "aspnet_Membership", "aspnet_Users", "aspnet_Applications")
    End Sub

    ''' <summary>Runs the procedure and returns its Count output.</summary>
    Private Shared Function CountOut(ByVal sp As StoredProcedure) As Integer
        ' Single throws unless the procedure gives exactly one output value.
        sp.Execute()
        Return CInt(sp.OutputValues.Single())
    End Function
End Class
