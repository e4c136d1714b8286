Imports System.Data.Common

''' <summary>
''' The stand-in for ASP.NET's membership store (stubs/AspNetMembership.sql): applications, users,
''' membership and roles, each procedure run through SPs as a caller runs it.
''' </summary>
Public Class AspNetMembershipTests
    ''' <summary>
    ''' Every procedure call is scoped to this application name.
    ''' </summary>
    Private Const App As String = "ClubSite"
    Private Shared ReadOnly Day1 As New DateTime(2024, 5, 1, 18, 30, 0)
    ''' <summary>
    ''' Day2 and Day3 differ from Day1, so each date a procedure writes can be told apart from the
    ''' creation date.
    ''' </summary>
    Private Shared ReadOnly Day2 As DateTime = Day1.AddDays(1)
    Private Shared ReadOnly Day3 As DateTime = Day1.AddDays(2)

    <Fact>
    Public Sub ApplicationsAndMembershipUsers_AreCreatedFoundUpdatedAndDeleted()
        ' Starts from an empty store, so paging, counts and table lists see only this test's rows.
        ClearStore()
        Dim created As StoredProcedure = SPs.AspnetApplicationsCreateApplication(App, Nothing)
        created.Execute()
        ' The new application id comes back as the procedure's single output value.
        Dim appId As Guid = AsGuid(created.OutputValues.Single())
        ' The same name in upper case returns the same id, so application names match regardless
        ' of case and no second application is made.
        Dim again As StoredProcedure = SPs.AspnetApplicationsCreateApplication(App.ToUpper(), Nothing)
        again.Execute()
        Assert.Equal(appId, AsGuid(again.OutputValues.Single()))
        ' This user has no membership row. It is not returned by the membership reads below, but
        ' it does count for the deletes.
        Dim visitor As StoredProcedure = SPs.AspnetUsersCreateUser(appId, "visitor", True, Day1, Nothing)
        visitor.Execute()
        Assert.NotEqual(Guid.Empty, AsGuid(visitor.OutputValues.Single()))

        Dim annId As Guid = CreateMember("ann", "ann@club")
        CreateMember("bob", "bob@club")
        ' E-mail uniqueness ignores case: ANN@club clashes with ann@club and the procedure raises
        ' an error.
        Assert.ThrowsAny(Of DbException)(Sub() CreateMember("cat", "ANN@club"))
        ' The name lookup ignores case. With True and Day2 it records Day2 as the last activity,
        ' which the lookup by id reads back. That lookup passes False, so Day3 is not written.
        Assert.Equal({"ann@club"}, Read(SPs.AspnetMembershipGetUserByName(App, "ANN", Day2, True), "Email"))
        Assert.Equal(New Object() {Day2}, Read(SPs.AspnetMembershipGetUserByUserId(annId, Day3, False), "LastActivityDate"))
        Assert.Equal({"ann"}, Read(SPs.AspnetMembershipGetUserByEmail(App, "ann@club"), "UserName"))
        ' GetAllUsers takes a page index and page size. Page 0 of size 1 holds ann and page 1
        ' holds bob, so users come in name order.
        Assert.Equal({"ann"}, Read(SPs.AspnetMembershipGetAllUsers(App, 0, 1), "UserName"))
        Assert.Equal({"bob"}, Read(SPs.AspnetMembershipGetAllUsers(App, 1, 1), "UserName"))
        ' The Find procedures take LIKE patterns, with % as the wildcard.
        Assert.Equal({"bob"}, Read(SPs.AspnetMembershipFindUsersByName(App, "b%", 0, 10), "UserName"))
        Assert.Equal({"ann"}, Read(SPs.AspnetMembershipFindUsersByEmail(App, "ann@%", 0, 10), "UserName"))
        ' The window is the 15 minutes before Day2 plus 10 minutes. Only ann's activity at Day2
        ' falls inside it, and bob's Day1 activity does not, so the count is 1 and comes back as a
        ' Long.
        Assert.Equal(New Object() {1L}, Read(SPs.AspnetMembershipGetNumberOfUsersOnline(App, 15, Day2.AddMinutes(10)), "UsersOnline"))

        ' UpdateUser overwrites e-mail, comment and approval. The next two reads show the comment
        ' and IsApproved now False.
        SPs.AspnetMembershipUpdateUser(App, "bob", "robert@club", "treasurer", False, Day2, Day3, 1, Day3).Execute()
        Assert.Equal({"treasurer"}, Read(SPs.AspnetMembershipGetUserByName(App, "bob", Day3, False), "Comment"))
        Assert.Equal(New Object() {False}, Read(SPs.AspnetMembershipGetUserByName(App, "bob", Day3, False), "IsApproved"))
        ' Taking an e-mail another member holds fails here as it did on creation.
        Assert.ThrowsAny(Of DbException)(Sub() SPs.AspnetMembershipUpdateUser(App, "bob", "ann@club", Nothing, True, Day2, Day3, 1, Day3).Execute())

        ' With argument 3, the store names aspnet_Membership while members exist and no roles do.
        Assert.Equal({"aspnet_Membership"}, Read(SPs.AspnetAnyDataInTables(3), "TableName"))
        Dim deleted As StoredProcedure = SPs.AspnetUsersDeleteUser(App, "bob", 1, Nothing)
        deleted.Execute()
        ' The delete reports its result through the single output value, 2 for argument 1 here.
        Assert.Equal(2, deleted.OutputValues.Single())
        ' A missing user yields no row rather than an error.
        Assert.Empty(Read(SPs.AspnetMembershipGetUserByName(App, "bob", Day3, False), "UserName"))
        Assert.ThrowsAny(Of DbException)(Sub() SPs.AspnetMembershipUpdateUser(App, "nobody", Nothing, Nothing, True, Day2, Day3, 0, Day3).Execute())
    End Sub

    <Fact>
    Public Sub Passwords_AreReadChangedResetAndLockedOut()
        ClearStore()
        CreateMember("ann", "ann@club")
        ' Passing True with Day2 also records Day2 as the last login, which the next read shows.
        Assert.Equal({"pw1"}, Read(SPs.AspnetMembershipGetPasswordWithFormat(App, "ann", True, Day2), "Password"))
        Assert.Equal(New Object() {Day2}, Read(SPs.AspnetMembershipGetUserByName(App, "ann", Day2, False), "LastLoginDate"))
        ' SetPassword replaces both password and salt, as the two reads after it show.
        SPs.AspnetMembershipSetPassword(App, "ann", "pw2", "salt2", Day2, 2).Execute()
        ' The answer cat matches the one CreateMember stored.
        Assert.Equal({"pw2"}, Read(SPs.AspnetMembershipGetPassword(App, "ann", 3, 10, Day2, "cat"), "Password"))
        Assert.Equal({"salt2"}, Read(SPs.AspnetMembershipGetPasswordWithFormat(App, "ann", False, Day2), "PasswordSalt"))
        SPs.AspnetMembershipChangePasswordQuestionAndAnswer(App, "ann", "Town?", "Oslo").Execute()
        ' Once the answer is changed to Oslo, a reset with Oslo succeeds and the later reset with
        ' cat fails.
        SPs.AspnetMembershipResetPassword(App, "ann", "pw3", 3, 10, "salt3", Day3, 1, "Oslo").Execute()
        Assert.Equal({"pw3"}, Read(SPs.AspnetMembershipGetPassword(App, "ann", 3, 10, Day3, "Oslo"), "Password"))
        Assert.ThrowsAny(Of DbException)(Sub() SPs.AspnetMembershipResetPassword(App, "ann", "pw4", 3, 10, "s", Day3, 1, "cat").Execute())

        ' Three failed attempts, with 3 as the limit, lock the account.
        For attempt As Integer = 1 To 3
            SPs.AspnetMembershipUpdateUserInfo(App, "ann", False, False, 3, 10, Day3, Day3, Day3).Execute()
        Next
        Assert.Equal(New Object() {True}, Read(SPs.AspnetMembershipGetUserByName(App, "ann", Day3, False), "IsLockedOut"))
        ' A locked-out user gets no row back from GetPassword.
        Assert.Empty(Read(SPs.AspnetMembershipGetPassword(App, "ann", 3, 10, Day3, Nothing), "Password"))
        SPs.AspnetMembershipUnlockUser(App, "ann").Execute()
        ' After unlocking, a successful update clears the lockout and records Day3 as the last
        ' login.
        SPs.AspnetMembershipUpdateUserInfo(App, "ann", True, True, 3, 10, Day3, Day3, Day3).Execute()
        Assert.Equal(New Object() {False}, Read(SPs.AspnetMembershipGetUserByName(App, "ann", Day3, False), "IsLockedOut"))
        Assert.Equal(New Object() {Day3}, Read(SPs.AspnetMembershipGetUserByName(App, "ann", Day3, False), "LastLoginDate"))
        ' Setting a password for an unknown user fails instead of doing nothing.
        Assert.ThrowsAny(Of DbException)(Sub() SPs.AspnetMembershipSetPassword(App, "nobody", "pw", "s", Day3, 1).Execute())
    End Sub

    <Fact>
    Public Sub Roles_AreCreatedFilledQueriedAndDeleted()
        ClearStore()
        CreateMember("ann", "ann@club")
        CreateMember("bob", "bob@club")
        SPs.AspnetRolesCreateRole(App, "Admins").Execute()
        SPs.AspnetRolesCreateRole(App, "Members").Execute()
        ' Role names are unique regardless of case, so admins clashes with Admins.
        Assert.ThrowsAny(Of DbException)(Sub() SPs.AspnetRolesCreateRole(App, "admins").Execute())
        ' RoleExists ignores case and reports 1 or 0 in its column.
        Assert.Equal(New Object() {1}, Read(SPs.AspnetRolesRoleExists(App, "ADMINS"), "RoleExists"))
        Assert.Equal({"Admins", "Members"}, Read(SPs.AspnetRolesGetAllRoles(App), "RoleName"))

        ' Lists are comma-separated. In the next call the space after the comma is tolerated,
        ' ann's existing Members link causes no error, and carl, who has no user yet, is created
        ' and given both roles.
        SPs.AspnetUsersInRolesAddUsersToRoles(App, "ann,bob", "Members", Day1).Execute()
        SPs.AspnetUsersInRolesAddUsersToRoles(App, "ann, carl", "Admins,Members", Day1).Execute()
        Assert.Equal(New Object() {1}, Read(SPs.AspnetUsersInRolesIsUserInRole(App, "ann", "Admins"), "IsUserInRole"))
        Assert.Equal(New Object() {0}, Read(SPs.AspnetUsersInRolesIsUserInRole(App, "bob", "Admins"), "IsUserInRole"))
        Assert.Equal({"Admins", "Members"}, Read(SPs.AspnetUsersInRolesGetRolesForUser(App, "carl"), "RoleName"))
        ' Users come back in name order.
        Assert.Equal({"ann", "carl"}, Read(SPs.AspnetUsersInRolesGetUsersInRoles(App, "Admins"), "UserName"))
        Assert.Equal({"bob"}, Read(SPs.AspnetUsersInRolesFindUsersInRole(App, "Members", "b%"), "UserName"))
        SPs.AspnetUsersInRolesRemoveUsersFromRoles(App, "ann", "Admins,Members").Execute()
        Assert.Empty(Read(SPs.AspnetUsersInRolesGetRolesForUser(App, "ann"), "RoleName"))

        ' With True, deleting a role that still has a member (carl) fails. With False the role is
        ' deleted anyway.
        Assert.ThrowsAny(Of DbException)(Sub() SPs.AspnetRolesDeleteRole(App, "Admins", True).Execute())
        SPs.AspnetRolesDeleteRole(App, "Admins", False).Execute()
        Assert.Equal(New Object() {0}, Read(SPs.AspnetRolesRoleExists(App, "Admins"), "RoleExists"))
        ' With roles present, aspnet_Roles is listed as well.
        Assert.Equal({"aspnet_Membership", "aspnet_Roles"}, Read(SPs.AspnetAnyDataInTables(3), "TableName"))
        Dim deleted As StoredProcedure = SPs.AspnetUsersDeleteUser(App, "bob", 3, Nothing)
        deleted.Execute()
        ' Argument 3 gives an output of 3 for this delete.
        Assert.Equal(3, deleted.OutputValues.Single())

        ' An unknown role, an unknown user and deleting an unknown role each raise an error.
        Assert.ThrowsAny(Of DbException)(Sub() SPs.AspnetUsersInRolesAddUsersToRoles(App, "ann", "Nobody", Day1).Execute())
        Assert.ThrowsAny(Of DbException)(Sub() SPs.AspnetUsersInRolesRemoveUsersFromRoles(App, "nobody", "Members").Execute())
        Assert.ThrowsAny(Of DbException)(Sub() SPs.AspnetRolesDeleteRole(App, "Nobody", False).Execute())
    End Sub

    Private Shared Sub ClearStore()
        ' Tables that point at users or applications are cleared before the users and applications
        ' themselves.
        Db.Clear("aspnet_UsersInRoles", "aspnet_Roles", "aspnet_Membership", "aspnet_Profile", "aspnet_PersonalizationPerUser", "aspnet_Users", "aspnet_Applications")
    End Sub

    ''' <summary>Creates a membership user with password pw1, answer "cat" and unique e-mail addresses.</summary>
    Private Shared Function CreateMember(ByVal name As String, ByVal email As String) As Guid
        ' The new user's id is the procedure's single output value.
        Dim sp As StoredProcedure = SPs.AspnetMembershipCreateUser(App, name, "pw1", "salt1", email, "Pet?", "cat", True, Day1, Day1, 1, 1, Nothing)
        sp.Execute()
        Return AsGuid(sp.OutputValues.Single())
    End Function
End Class
