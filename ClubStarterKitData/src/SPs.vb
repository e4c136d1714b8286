Option Strict On
Option Explicit On

Imports System
Imports SubSonic
Imports SubSonic.Utilities
''' <summary>
''' SPs holds one shared factory per stored procedure. Each call builds a new StoredProcedure bound
''' to the "ClubStarterKitData" provider, attaches its parameters and returns it unexecuted. The
''' caller runs it and reads any output values afterwards. Nothing here opens a connection or reads
''' data. The procedure names and the "@" parameter names are plain strings, so the compiler cannot
''' check them against the database. A rename on either side only shows up when the command runs. No
''' instance is shared between calls, so a caller may change or execute the returned object freely.
''' </summary>
Public Class SPs
	
		''' <summary>
		''' AlbumList binds a single nullable Guid. A Nullable(Of Guid) passed to AddParameter is
		''' boxed: when it holds a value the boxed object is a plain Guid, and when it is empty the
		''' boxed object is Nothing. What the command then sends for Nothing depends on SubSonic,
		''' not on anything in this class.
		''' </summary>
		Public Shared Function AlbumList(ByVal userid as System.Nullable(Of Guid)) As StoredProcedure
			' The provider name "ClubStarterKitData" is repeated in every method. Pointing the
			' class at another provider means changing every occurrence.
			Dim sp As New StoredProcedure("AlbumList",DataService.GetInstance("ClubStarterKitData"))
			' The string "@userid" is the name the procedure sees. The Visual Basic argument name
			' userid plays no part in binding, so renaming the argument is harmless, while
			' changing the string breaks the match with the procedure.
			sp.Command.AddParameter("@userid",userid,DbType.Guid)
			
			Return sp
		End Function

        ''' <summary>
        ''' There are no parameters, so each call returns the procedure's full result.
        ''' </summary>
        Public Shared Function MemberCountByLetter() As StoredProcedure
            ' Because sp.Command gets no AddParameter call, the returned command carries an empty
            ' parameter list. If the procedure later declares a parameter without a default, an
            ' AddParameter line has to be added here before callers can run it.
            Dim sp As New StoredProcedure("MemberCountByLetter", DataService.GetInstance("ClubStarterKitData"))

            Return sp
        End Function
		

		Public Shared Function NextPrevLocation(ByVal id as System.Nullable(Of Integer),ByVal previd as System.Nullable(Of Integer),ByVal nextid as System.Nullable(Of Integer)) As StoredProcedure
			Dim sp As New StoredProcedure("NextPrevLocation",DataService.GetInstance("ClubStarterKitData"))
			' As an example, NextPrevLocation(7, Nothing, Nothing) sets @id to 7 and leaves the
			' other two parameters for the procedure to fill.
			sp.Command.AddParameter("@id",id,DbType.Int32)
			' @previd and @nextid are registered with a name and a DbType and no value. Their
			' contents exist only after execution, and the caller should read them as Int32 to
			' match the type given here.
			sp.Command.AddOutputParameter("@previd",DbType.Int32)
			sp.Command.AddOutputParameter("@nextid",DbType.Int32)
			
			Return sp
		End Function

		''' <summary>
		''' This has the same three inputs as PagedAlbumList1, but it calls a different procedure.
		''' The two return the same result only if their procedures agree.
		''' </summary>
		Public Shared Function PagedAlbumList(ByVal ownerID as System.Nullable(Of Guid),ByVal pageNum as System.Nullable(Of Integer),ByVal pageSize as System.Nullable(Of Integer)) As StoredProcedure
			Dim sp As New StoredProcedure("PagedAlbumList",DataService.GetInstance("ClubStarterKitData"))
			' The owner is the first filter. For PagedAlbumList(owner, 2, 20) the command carries
			' @ownerID = owner, @pageNum = 2 and @pageSize = 20, with no arithmetic in between.
			sp.Command.AddParameter("@ownerID",ownerID,DbType.Guid)
			' pageNum is forwarded unchanged. Whether page numbering starts at 0 or 1, and what
			' happens for a page past the end, is decided inside the procedure, because this
			' method does no range check.
			sp.Command.AddParameter("@pageNum",pageNum,DbType.Int32)
			sp.Command.AddParameter("@pageSize",pageSize,DbType.Int32)
			
			Return sp
		End Function


        Public Shared Function PagedLocationsList(ByVal pageNum As System.Nullable(Of Integer), ByVal pageSize As System.Nullable(Of Integer)) As StoredProcedure
            Dim sp As New StoredProcedure("PagedLocationsList", DataService.GetInstance("ClubStarterKitData"))
            sp.Command.AddParameter("@pageNum", pageNum, DbType.Int32)
            sp.Command.AddParameter("@pageSize", pageSize, DbType.Int32)

            Return sp
        End Function

        ''' <summary>
        ''' approved is bound as DbType.Boolean. A Nullable(Of Boolean) holding False is a real
        ''' value and boxes to False, which is distinct from an empty Nullable that boxes to
        ''' Nothing. The two therefore reach SubSonic as different inputs.
        ''' </summary>
        Public Shared Function GetUsersByApproval(ByVal approved As System.Nullable(Of Boolean)) As StoredProcedure
            Dim sp As New StoredProcedure("GetUsersByApproval", DataService.GetInstance("ClubStarterKitData"))
            sp.Command.AddParameter("@approved", approved, DbType.Boolean)

            Return sp
        End Function

        ''' <summary>
        ''' There are no parameters. A new StoredProcedure is still created on every call.
        ''' </summary>
        Public Shared Function GetUsersAll() As StoredProcedure
            ' This is the unfiltered counterpart of GetUsersByApproval. That method narrows by one
            ' Boolean, while this one binds nothing and leaves any filtering to the procedure.
            Dim sp As New StoredProcedure("GetUsersAll", DataService.GetInstance("ClubStarterKitData"))
            Return sp
        End Function

        ''' <summary>
        ''' This has the same signature as PagedAlbumList but targets "PagedAlbumList1". Callers
        ''' choose between the two by the procedure they need.
        ''' </summary>
        Public Shared Function PagedAlbumList1(ByVal ownerID As System.Nullable(Of Guid), ByVal pageNum As System.Nullable(Of Integer), ByVal pageSize As System.Nullable(Of Integer)) As StoredProcedure
            Dim sp As New StoredProcedure("PagedAlbumList1", DataService.GetInstance("ClubStarterKitData"))
            ' These three bindings repeat those of PagedAlbumList name for name and type for type.
            ' The two methods share no code, so a signature change in one procedure needs editing
            ' only in its own factory.
            sp.Command.AddParameter("@ownerID", ownerID, DbType.Guid)
            sp.Command.AddParameter("@pageNum", pageNum, DbType.Int32)
            sp.Command.AddParameter("@pageSize", pageSize, DbType.Int32)

            Return sp
        End Function



        ''' <summary>
        ''' The name string is attached as a parameter value, not spliced into SQL text. It is
        ''' passed exactly as given, with no trimming or empty-string check in this method.
        ''' </summary>
        Public Shared Function AspnetSetupRestorePermissions(ByVal name As String) As StoredProcedure
            Dim sp As New StoredProcedure("aspnet_Setup_RestorePermissions", DataService.GetInstance("ClubStarterKitData"))
            sp.Command.AddParameter("@name", name, DbType.String)
            Return sp
        End Function


        ''' <summary>
        ''' There are no parameters. The result depends only on the procedure.
        ''' </summary>
        Public Shared Function ListModerators() As StoredProcedure
            Dim sp As New StoredProcedure("ListModerators", DataService.GetInstance("ClubStarterKitData"))

            Return sp
        End Function


        Public Shared Function AspnetSetupRemoveAllRoleMembers(ByVal name As String) As StoredProcedure
            Dim sp As New StoredProcedure("aspnet_Setup_RemoveAllRoleMembers", DataService.GetInstance("ClubStarterKitData"))
            sp.Command.AddParameter("@name", name, DbType.String)
            Return sp
        End Function

        ''' <summary>
        ''' There are no parameters, and topics are returned as the procedure defines them.
        ''' </summary>
        Public Shared Function GetTopics() As StoredProcedure
            Dim sp As New StoredProcedure("GetTopics", DataService.GetInstance("ClubStarterKitData"))
            Return sp
        End Function

        Public Shared Function GetThread(ByVal threadid As System.Nullable(Of Integer)) As StoredProcedure
            Dim sp As New StoredProcedure("GetThread", DataService.GetInstance("ClubStarterKitData"))
            sp.Command.AddParameter("@threadid", threadid, DbType.Int32)

            Return sp
        End Function

        ''' <summary>
        ''' This fetches a single page of a thread. The page number, the page size and the sort
        ''' direction are all passed through without any checks here.
        ''' </summary>
        Public Shared Function GetThreadPage(ByVal threadid As System.Nullable(Of Integer), ByVal pageNum As System.Nullable(Of Integer), ByVal PageSize As System.Nullable(Of Integer), ByVal sortDir As String) As StoredProcedure
            ' The StoredProcedure is constructed first so that sp.Command exists. Each
            ' AddParameter call that follows appends to that command's parameter collection.
            Dim sp As New StoredProcedure("GetThreadPage", DataService.GetInstance("ClubStarterKitData"))
            sp.Command.AddParameter("@threadid", threadid, DbType.Int32)
            ' The page number is forwarded unchanged. GetThreadPage(12, 3, 25, sortDir) yields
            ' @threadid = 12, @pageNum = 3 and @PageSize = 25.
            sp.Command.AddParameter("@pageNum", pageNum, DbType.Int32)
            ' @PageSize is spelled with a capital P, while @pageNum is not. Keep each name exactly
            ' as the procedure declares it.
            sp.Command.AddParameter("@PageSize", PageSize, DbType.Int32)
            ' @sortDir is a free string, and the procedure alone decides which values it accepts.
            sp.Command.AddParameter("@sortDir", sortDir, DbType.String)
            Return sp
        End Function

        Public Shared Function GetThreads(ByVal topicid As System.Nullable(Of Integer), ByVal sticky As System.Nullable(Of Boolean), ByVal admin As System.Nullable(Of Boolean)) As StoredProcedure
            Dim sp As New StoredProcedure("GetThreads", DataService.GetInstance("ClubStarterKitData"))
            sp.Command.AddParameter("@topicid", topicid, DbType.Int32)
            sp.Command.AddParameter("@sticky", sticky, DbType.Boolean)
            sp.Command.AddParameter("@admin", admin, DbType.Boolean)
            Return sp
        End Function

        ''' <summary>
        ''' All six values are inputs and no output is registered. Any id the procedure creates can
        ''' reach the caller only through what execution returns.
        ''' </summary>
        Public Shared Function AddMessage(ByVal parentmsgid As System.Nullable(Of Integer), ByVal memberid As System.Nullable(Of Guid), ByVal body As String, ByVal subject As String, ByVal admin As System.Nullable(Of Boolean), ByVal topicid As System.Nullable(Of Integer)) As StoredProcedure
            Dim sp As New StoredProcedure("AddMessage", DataService.GetInstance("ClubStarterKitData"))
            ' The six AddParameter calls follow the method's argument order. Binding is by the "@"
            ' name, so reordering these lines does not change which value goes to which parameter.
            sp.Command.AddParameter("@parentmsgid", parentmsgid, DbType.Int32)
            sp.Command.AddParameter("@memberid", memberid, DbType.Guid)
            ' body and subject are adjacent String arguments. Swapping them at a call site
            ' compiles and runs, but it sends each text under the other's name, and nothing in
            ' this method can catch that.
            sp.Command.AddParameter("@body", body, DbType.String)
            sp.Command.AddParameter("@subject", subject, DbType.String)
            sp.Command.AddParameter("@admin", admin, DbType.Boolean)
            sp.Command.AddParameter("@topicid", topicid, DbType.Int32)
            Return sp
        End Function


        ''' <summary>
        ''' The message id is the only value sent. No member id goes with it, so any check on who
        ''' may delete a message has to happen before this call or inside the procedure.
        ''' </summary>
        Public Shared Function DeleteMessage(ByVal id As System.Nullable(Of Integer)) As StoredProcedure
            Dim sp As New StoredProcedure("DeleteMessage", DataService.GetInstance("ClubStarterKitData"))
            sp.Command.AddParameter("@id", id, DbType.Int32)
            Return sp
        End Function

        Public Shared Function GetMessage(ByVal id As System.Nullable(Of Integer)) As StoredProcedure
            Dim sp As New StoredProcedure("GetMessage", DataService.GetInstance("ClubStarterKitData"))
            sp.Command.AddParameter("@id", id, DbType.Int32)

            Return sp
        End Function

        Public Shared Function GetWatchedThreads(ByVal memberid As System.Nullable(Of Guid)) As StoredProcedure
            Dim sp As New StoredProcedure("GetWatchedThreads", DataService.GetInstance("ClubStarterKitData"))
            sp.Command.AddParameter("@memberid", memberid, DbType.Guid)

            Return sp
        End Function

        Public Shared Function SaveEditMessage(ByVal id As System.Nullable(Of Integer), ByVal body As String, ByVal subject As String) As StoredProcedure
            Dim sp As New StoredProcedure("SaveEditMessage", DataService.GetInstance("ClubStarterKitData"))
            sp.Command.AddParameter("@id", id, DbType.Int32)
            sp.Command.AddParameter("@body", body, DbType.String)
            sp.Command.AddParameter("@subject", subject, DbType.String)

            Return sp
        End Function

        ''' <summary>
        ''' Two keys identify the row the procedure updates: an Int32 thread id and a Guid member
        ''' id. Passing them in the wrong order does not compile, because their types differ.
        ''' </summary>
        Public Shared Function MarkThreadRead(ByVal threadid As System.Nullable(Of Integer), ByVal memberid As System.Nullable(Of Guid)) As StoredProcedure
            Dim sp As New StoredProcedure("MarkThreadRead", DataService.GetInstance("ClubStarterKitData"))
            sp.Command.AddParameter("@threadid", threadid, DbType.Int32)
            sp.Command.AddParameter("@memberid", memberid, DbType.Guid)

            Return sp
        End Function

        Public Shared Function MarkAllRead(ByVal memberid As System.Nullable(Of Guid)) As StoredProcedure
            Dim sp As New StoredProcedure("MarkAllRead", DataService.GetInstance("ClubStarterKitData"))
            sp.Command.AddParameter("@memberid", memberid, DbType.Guid)

            Return sp
        End Function

        Public Shared Function AspnetUsersCreateUser(ByVal ApplicationId As System.Nullable(Of Guid), ByVal UserName As String, ByVal IsUserAnonymous As System.Nullable(Of Boolean), ByVal LastActivityDate As System.Nullable(Of DateTime), ByVal UserId As System.Nullable(Of Guid)) As StoredProcedure
            Dim sp As New StoredProcedure("aspnet_Users_CreateUser", DataService.GetInstance("ClubStarterKitData"))
            sp.Command.AddParameter("@ApplicationId", ApplicationId, DbType.Guid)
            sp.Command.AddParameter("@UserName", UserName, DbType.String)
            sp.Command.AddParameter("@IsUserAnonymous", IsUserAnonymous, DbType.Boolean)
            ' LastActivityDate is sent as DbType.DateTime without conversion. The same caution
            ' about time zones made for CurrentTimeUtc applies to it.
            sp.Command.AddParameter("@LastActivityDate", LastActivityDate, DbType.DateTime)
            ' @UserId is registered as an output with a name and a type only. Its value is the one
            ' the procedure writes during execution.
            sp.Command.AddOutputParameter("@UserId", DbType.Guid)
            Return sp
        End Function

        Public Shared Function AspnetUsersDeleteUser(ByVal ApplicationName As String, ByVal UserName As String, ByVal TablesToDeleteFrom As System.Nullable(Of Integer), ByVal NumTablesDeletedFrom As System.Nullable(Of Integer)) As StoredProcedure
            Dim sp As New StoredProcedure("aspnet_Users_DeleteUser", DataService.GetInstance("ClubStarterKitData"))
            sp.Command.AddParameter("@ApplicationName", ApplicationName, DbType.String)
            sp.Command.AddParameter("@UserName", UserName, DbType.String)
            ' TablesToDeleteFrom is an Int32 passed through as given. This method does not
            ' interpret or validate it, so its meaning lives in the procedure.
            sp.Command.AddParameter("@TablesToDeleteFrom", TablesToDeleteFrom, DbType.Int32)
            sp.Command.AddOutputParameter("@NumTablesDeletedFrom", DbType.Int32)
            Return sp
        End Function

        ''' <summary>
        ''' TablesToCheck is passed through as an Int32 with no interpretation. No output parameter
        ''' is registered, so any answer reaches the caller only through what execution returns.
        ''' </summary>
        Public Shared Function AspnetAnyDataInTables(ByVal TablesToCheck As System.Nullable(Of Integer)) As StoredProcedure
            Dim sp As New StoredProcedure("aspnet_AnyDataInTables", DataService.GetInstance("ClubStarterKitData"))
            sp.Command.AddParameter("@TablesToCheck", TablesToCheck, DbType.Int32)
            Return sp
        End Function

        Public Shared Function AddAttendance(ByVal UserId As System.Nullable(Of Guid), ByVal NumberofGuests As System.Nullable(Of Integer), ByVal EventId As System.Nullable(Of Integer)) As StoredProcedure
            ' The procedure name "addAttendance" starts in lower case, unlike the method name. The
            ' string is what reaches the database, so editing it changes which procedure is
            ' called, while renaming the method does not.
            Dim sp As New StoredProcedure("addAttendance", DataService.GetInstance("ClubStarterKitData"))
            ' The inputs are a Guid followed by two Int32 values. NumberofGuests has no range
            ' check here: AddAttendance(user, 0, 12) sends @NumberofGuests = 0 and @EventId = 12
            ' exactly as given.
            sp.Command.AddParameter("@UserId", UserId, DbType.Guid)
            sp.Command.AddParameter("@NumberofGuests", NumberofGuests, DbType.Int32)
            sp.Command.AddParameter("@EventId", EventId, DbType.Int32)
            Return sp
        End Function

        Public Shared Function AspnetMembershipGetUserByName(ByVal ApplicationName As String, ByVal UserName As String, ByVal CurrentTimeUtc As System.Nullable(Of DateTime), ByVal UpdateLastActivity As System.Nullable(Of Boolean)) As StoredProcedure
            Dim sp As New StoredProcedure("aspnet_Membership_GetUserByName", DataService.GetInstance("ClubStarterKitData"))
            ' ApplicationName and UserName are both String and sit next to each other. A call that
            ' passes them swapped compiles and runs, and it looks up a different name.
            sp.Command.AddParameter("@ApplicationName", ApplicationName, DbType.String)
            sp.Command.AddParameter("@UserName", UserName, DbType.String)
            ' DbType.DateTime carries no time zone offset. A value named CurrentTimeUtc therefore
            ' has to be in UTC before it is passed in, because nothing here converts it.
            sp.Command.AddParameter("@CurrentTimeUtc", CurrentTimeUtc, DbType.DateTime)
            ' UpdateLastActivity is a nullable Boolean passed through. Whether the lookup also
            ' writes an activity time is decided by the procedure, using this flag together with
            ' @CurrentTimeUtc.
            sp.Command.AddParameter("@UpdateLastActivity", UpdateLastActivity, DbType.Boolean)
            Return sp
        End Function

        Public Shared Function AspnetMembershipGetUserByUserId(ByVal UserId As System.Nullable(Of Guid), ByVal CurrentTimeUtc As System.Nullable(Of DateTime), ByVal UpdateLastActivity As System.Nullable(Of Boolean)) As StoredProcedure
            Dim sp As New StoredProcedure("aspnet_Membership_GetUserByUserId", DataService.GetInstance("ClubStarterKitData"))
            sp.Command.AddParameter("@UserId", UserId, DbType.Guid)
            sp.Command.AddParameter("@CurrentTimeUtc", CurrentTimeUtc, DbType.DateTime)
            sp.Command.AddParameter("@UpdateLastActivity", UpdateLastActivity, DbType.Boolean)
            Return sp
        End Function

        Public Shared Function GetUserAttendance(ByVal id As System.Nullable(Of Integer), ByVal member As System.Nullable(Of Guid), ByVal UserAttendance As System.Nullable(Of Integer)) As StoredProcedure
            Dim sp As New StoredProcedure("GetUserAttendance", DataService.GetInstance("ClubStarterKitData"))
            sp.Command.AddParameter("@id", id, DbType.Int32)
            sp.Command.AddParameter("@member", member, DbType.Guid)
            ' Only a name and a DbType are given, so the output's value is whatever the procedure
            ' assigns when the command runs.
            sp.Command.AddOutputParameter("@UserAttendance", DbType.Int32)
            Return sp
        End Function

        ''' <summary>
        ''' This binds two strings and no time or activity arguments, unlike the by-name and by-id
        ''' lookups.
        ''' </summary>
        Public Shared Function AspnetMembershipGetUserByEmail(ByVal ApplicationName As String, ByVal Email As String) As StoredProcedure
            Dim sp As New StoredProcedure("aspnet_Membership_GetUserByEmail", DataService.GetInstance("ClubStarterKitData"))
            sp.Command.AddParameter("@ApplicationName", ApplicationName, DbType.String)
            sp.Command.AddParameter("@Email", Email, DbType.String)
            Return sp
        End Function

        Public Shared Function GetAttendance(ByVal id As System.Nullable(Of Integer), ByVal RSVP As System.Nullable(Of Boolean), ByVal TotalAttendance As System.Nullable(Of Integer), ByVal CurrentAttendance As System.Nullable(Of Integer)) As StoredProcedure
            Dim sp As New StoredProcedure("GetAttendance", DataService.GetInstance("ClubStarterKitData"))
            sp.Command.AddParameter("@id", id, DbType.Int32)
            ' @RSVP is registered as a Boolean output, while the two attendance counts are Int32
            ' outputs. Readers should convert each one with the type registered here.
            sp.Command.AddOutputParameter("@RSVP", DbType.Boolean)
            sp.Command.AddOutputParameter("@TotalAttendance", DbType.Int32)
            sp.Command.AddOutputParameter("@CurrentAttendance", DbType.Int32)
            Return sp
        End Function

        ''' <summary>
        ''' The lookup takes the two names, then an activity flag, then the time. The flag comes
        ''' before CurrentTimeUtc here but after it in AspnetMembershipGetUserByName, so positional
        ''' calls must follow each signature separately.
        ''' </summary>
        Public Shared Function AspnetMembershipGetPasswordWithFormat(ByVal ApplicationName As String, ByVal UserName As String, ByVal UpdateLastLoginActivityDate As System.Nullable(Of Boolean), ByVal CurrentTimeUtc As System.Nullable(Of DateTime)) As StoredProcedure
            Dim sp As New StoredProcedure("aspnet_Membership_GetPasswordWithFormat", DataService.GetInstance("ClubStarterKitData"))
            sp.Command.AddParameter("@ApplicationName", ApplicationName, DbType.String)
            sp.Command.AddParameter("@UserName", UserName, DbType.String)
            sp.Command.AddParameter("@UpdateLastLoginActivityDate", UpdateLastLoginActivityDate, DbType.Boolean)
            sp.Command.AddParameter("@CurrentTimeUtc", CurrentTimeUtc, DbType.DateTime)
            Return sp
        End Function

        ''' <summary>
        ''' The nine inputs include three separate DateTime values. All three are Nullable(Of
        ''' DateTime) and are bound by name, so a call that mixes up their order compiles but sends
        ''' each time to the wrong parameter.
        ''' </summary>
        Public Shared Function AspnetMembershipUpdateUserInfo(ByVal ApplicationName As String, ByVal UserName As String, ByVal IsPasswordCorrect As System.Nullable(Of Boolean), ByVal UpdateLastLoginActivityDate As System.Nullable(Of Boolean), ByVal MaxInvalidPasswordAttempts As System.Nullable(Of Integer), ByVal PasswordAttemptWindow As System.Nullable(Of Integer), ByVal CurrentTimeUtc As System.Nullable(Of DateTime), ByVal LastLoginDate As System.Nullable(Of DateTime), ByVal LastActivityDate As System.Nullable(Of DateTime)) As StoredProcedure
            Dim sp As New StoredProcedure("aspnet_Membership_UpdateUserInfo", DataService.GetInstance("ClubStarterKitData"))
            sp.Command.AddParameter("@ApplicationName", ApplicationName, DbType.String)
            sp.Command.AddParameter("@UserName", UserName, DbType.String)
            sp.Command.AddParameter("@IsPasswordCorrect", IsPasswordCorrect, DbType.Boolean)
            sp.Command.AddParameter("@UpdateLastLoginActivityDate", UpdateLastLoginActivityDate, DbType.Boolean)
            ' The attempt limits are Int32 values passed unchanged. For example 5 and 10 arrive as
            ' @MaxInvalidPasswordAttempts = 5 and @PasswordAttemptWindow = 10, and their meaning
            ' is set by the procedure.
            sp.Command.AddParameter("@MaxInvalidPasswordAttempts", MaxInvalidPasswordAttempts, DbType.Int32)
            sp.Command.AddParameter("@PasswordAttemptWindow", PasswordAttemptWindow, DbType.Int32)
            sp.Command.AddParameter("@CurrentTimeUtc", CurrentTimeUtc, DbType.DateTime)
            sp.Command.AddParameter("@LastLoginDate", LastLoginDate, DbType.DateTime)
            sp.Command.AddParameter("@LastActivityDate", LastActivityDate, DbType.DateTime)
            Return sp
        End Function

        ''' <summary>
        ''' PasswordAnswer is the last input and is sent as a String exactly as given. Any
        ''' transformation it needs happens before this call.
        ''' </summary>
        Public Shared Function AspnetMembershipGetPassword(ByVal ApplicationName As String, ByVal UserName As String, ByVal MaxInvalidPasswordAttempts As System.Nullable(Of Integer), ByVal PasswordAttemptWindow As System.Nullable(Of Integer), ByVal CurrentTimeUtc As System.Nullable(Of DateTime), ByVal PasswordAnswer As String) As StoredProcedure
            Dim sp As New StoredProcedure("aspnet_Membership_GetPassword", DataService.GetInstance("ClubStarterKitData"))
            sp.Command.AddParameter("@ApplicationName", ApplicationName, DbType.String)
            sp.Command.AddParameter("@UserName", UserName, DbType.String)
            sp.Command.AddParameter("@MaxInvalidPasswordAttempts", MaxInvalidPasswordAttempts, DbType.Int32)
            sp.Command.AddParameter("@PasswordAttemptWindow", PasswordAttemptWindow, DbType.Int32)
            sp.Command.AddParameter("@CurrentTimeUtc", CurrentTimeUtc, DbType.DateTime)
            sp.Command.AddParameter("@PasswordAnswer", PasswordAnswer, DbType.String)
            Return sp
        End Function


        Public Shared Function AddEventsAttendance(ByVal EventId As System.Nullable(Of Integer), ByVal CurrentAttendance As System.Nullable(Of Integer)) As StoredProcedure
            Dim sp As New StoredProcedure("AddEventsAttendance", DataService.GetInstance("ClubStarterKitData"))
            sp.Command.AddParameter("@EventId", EventId, DbType.Int32)
            sp.Command.AddParameter("@CurrentAttendance", CurrentAttendance, DbType.Int32)

            Return sp
        End Function

        ''' <summary>
        ''' NewPassword, PasswordSalt and PasswordFormat pass through together with no
        ''' transformation. The caller has to prepare the three consistently, because this method
        ''' neither hashes nor checks them.
        ''' </summary>
        Public Shared Function AspnetMembershipSetPassword(ByVal ApplicationName As String, ByVal UserName As String, ByVal NewPassword As String, ByVal PasswordSalt As String, ByVal CurrentTimeUtc As System.Nullable(Of DateTime), ByVal PasswordFormat As System.Nullable(Of Integer)) As StoredProcedure
            Dim sp As New StoredProcedure("aspnet_Membership_SetPassword", DataService.GetInstance("ClubStarterKitData"))
            sp.Command.AddParameter("@ApplicationName", ApplicationName, DbType.String)
            sp.Command.AddParameter("@UserName", UserName, DbType.String)
            sp.Command.AddParameter("@NewPassword", NewPassword, DbType.String)
            sp.Command.AddParameter("@PasswordSalt", PasswordSalt, DbType.String)
            sp.Command.AddParameter("@CurrentTimeUtc", CurrentTimeUtc, DbType.DateTime)
            ' PasswordFormat travels as an Int32, not as an enum or a string, so the caller
            ' supplies the number the procedure expects.
            sp.Command.AddParameter("@PasswordFormat", PasswordFormat, DbType.Int32)
            Return sp
        End Function

        Public Shared Function GetMembershipInfoFirstLastName(ByVal userid As System.Nullable(Of Guid), ByVal fname As String, ByVal lname As String) As StoredProcedure
            Dim sp As New StoredProcedure("GetMembershipInfoFirstLastName", DataService.GetInstance("ClubStarterKitData"))
            sp.Command.AddParameter("@userid", userid, DbType.Guid)
            ' @fname and @lname are registered with a name and DbType.String only, so their text
            ' comes from the procedure when the command runs.
            sp.Command.AddOutputParameter("@fname", DbType.String)
            sp.Command.AddOutputParameter("@lname", DbType.String)

            Return sp
        End Function

        ''' <summary>
        ''' This takes nine inputs mixing the attempt limits of the password lookup with the salt
        ''' and format of the password update. Every value must be in the same form the password was
        ''' stored with.
        ''' </summary>
        Public Shared Function AspnetMembershipResetPassword(ByVal ApplicationName As String, ByVal UserName As String, ByVal NewPassword As String, ByVal MaxInvalidPasswordAttempts As System.Nullable(Of Integer), ByVal PasswordAttemptWindow As System.Nullable(Of Integer), ByVal PasswordSalt As String, ByVal CurrentTimeUtc As System.Nullable(Of DateTime), ByVal PasswordFormat As System.Nullable(Of Integer), ByVal PasswordAnswer As String) As StoredProcedure
            Dim sp As New StoredProcedure("aspnet_Membership_ResetPassword", DataService.GetInstance("ClubStarterKitData"))
            sp.Command.AddParameter("@ApplicationName", ApplicationName, DbType.String)
            sp.Command.AddParameter("@UserName", UserName, DbType.String)
            sp.Command.AddParameter("@NewPassword", NewPassword, DbType.String)
            ' The attempt limits sit between NewPassword and PasswordSalt in this signature,
            ' unlike AspnetMembershipSetPassword. A caller filling arguments by position must
            ' follow this method's order.
            sp.Command.AddParameter("@MaxInvalidPasswordAttempts", MaxInvalidPasswordAttempts, DbType.Int32)
            sp.Command.AddParameter("@PasswordAttemptWindow", PasswordAttemptWindow, DbType.Int32)
            sp.Command.AddParameter("@PasswordSalt", PasswordSalt, DbType.String)
            sp.Command.AddParameter("@CurrentTimeUtc", CurrentTimeUtc, DbType.DateTime)
            sp.Command.AddParameter("@PasswordFormat", PasswordFormat, DbType.Int32)
            sp.Command.AddParameter("@PasswordAnswer", PasswordAnswer, DbType.String)
            Return sp
        End Function

        ''' <summary>
        ''' The player key is a Guid and the season an Int32, the same pair PlayersSeasonGameData
        ''' takes.
        ''' </summary>
        Public Shared Function PlayersTeamID(ByVal playermemkey As System.Nullable(Of Guid), ByVal seasonid As System.Nullable(Of Integer)) As StoredProcedure
            Dim sp As New StoredProcedure("PlayersTeamID", DataService.GetInstance("ClubStarterKitData"))
            ' The same Guid and Int32 pair is sent to PlayerSynopsizedStatistics under the
            ' different names @player and @season. Editing one factory's names does not affect the
            ' other.
            sp.Command.AddParameter("@playermemkey", playermemkey, DbType.Guid)
            sp.Command.AddParameter("@seasonid", seasonid, DbType.Int32)

            Return sp
        End Function

        ''' <summary>
        ''' Two strings identify the member to unlock, and nothing else is sent.
        ''' </summary>
        Public Shared Function AspnetMembershipUnlockUser(ByVal ApplicationName As String, ByVal UserName As String) As StoredProcedure
            Dim sp As New StoredProcedure("aspnet_Membership_UnlockUser", DataService.GetInstance("ClubStarterKitData"))
            sp.Command.AddParameter("@ApplicationName", ApplicationName, DbType.String)
            sp.Command.AddParameter("@UserName", UserName, DbType.String)
            Return sp
        End Function

        ''' <summary>
        ''' This binds three strings and registers no output. Whether the user is in the role
        ''' reaches the caller only through what execution returns.
        ''' </summary>
        Public Shared Function AspnetUsersInRolesIsUserInRole(ByVal ApplicationName As String, ByVal UserName As String, ByVal RoleName As String) As StoredProcedure
            Dim sp As New StoredProcedure("aspnet_UsersInRoles_IsUserInRole", DataService.GetInstance("ClubStarterKitData"))
            sp.Command.AddParameter("@ApplicationName", ApplicationName, DbType.String)
            sp.Command.AddParameter("@UserName", UserName, DbType.String)
            sp.Command.AddParameter("@RoleName", RoleName, DbType.String)
            Return sp
        End Function

        ''' <summary>
        ''' ProfileAuthOptions is an Int32 passed through without interpretation, and
        ''' InactiveSinceDate is the cutoff time sent unchanged.
        ''' </summary>
        Public Shared Function AspnetProfileGetNumberOfInactiveProfiles(ByVal ApplicationName As String, ByVal ProfileAuthOptions As System.Nullable(Of Integer), ByVal InactiveSinceDate As System.Nullable(Of DateTime)) As StoredProcedure
            Dim sp As New StoredProcedure("aspnet_Profile_GetNumberOfInactiveProfiles", DataService.GetInstance("ClubStarterKitData"))
            sp.Command.AddParameter("@ApplicationName", ApplicationName, DbType.String)
            sp.Command.AddParameter("@ProfileAuthOptions", ProfileAuthOptions, DbType.Int32)
            sp.Command.AddParameter("@InactiveSinceDate", InactiveSinceDate, DbType.DateTime)
            Return sp
        End Function

        ''' <summary>
        ''' UniqueEmail is sent as an Int32, while IsApproved is a Boolean. The caller supplies a
        ''' number for the first and a flag for the second.
        ''' </summary>
        Public Shared Function AspnetMembershipUpdateUser(ByVal ApplicationName As String, ByVal UserName As String, ByVal Email As String, ByVal Comment As String, ByVal IsApproved As System.Nullable(Of Boolean), ByVal LastLoginDate As System.Nullable(Of DateTime), ByVal LastActivityDate As System.Nullable(Of DateTime), ByVal UniqueEmail As System.Nullable(Of Integer), ByVal CurrentTimeUtc As System.Nullable(Of DateTime)) As StoredProcedure
            Dim sp As New StoredProcedure("aspnet_Membership_UpdateUser", DataService.GetInstance("ClubStarterKitData"))
            sp.Command.AddParameter("@ApplicationName", ApplicationName, DbType.String)
            sp.Command.AddParameter("@UserName", UserName, DbType.String)
            ' Email and Comment are adjacent String arguments, so a swapped call compiles and
            ' stores each text under the other's name.
            sp.Command.AddParameter("@Email", Email, DbType.String)
            sp.Command.AddParameter("@Comment", Comment, DbType.String)
            sp.Command.AddParameter("@IsApproved", IsApproved, DbType.Boolean)
            sp.Command.AddParameter("@LastLoginDate", LastLoginDate, DbType.DateTime)
            sp.Command.AddParameter("@LastActivityDate", LastActivityDate, DbType.DateTime)
            sp.Command.AddParameter("@UniqueEmail", UniqueEmail, DbType.Int32)
            sp.Command.AddParameter("@CurrentTimeUtc", CurrentTimeUtc, DbType.DateTime)
            Return sp
        End Function

        Public Shared Function PlayersSeasonGameData(ByVal playermemkey As System.Nullable(Of Guid), ByVal seasonid As System.Nullable(Of Integer)) As StoredProcedure
            Dim sp As New StoredProcedure("PlayersSeasonGameData", DataService.GetInstance("ClubStarterKitData"))
            sp.Command.AddParameter("@playermemkey", playermemkey, DbType.Guid)
            sp.Command.AddParameter("@seasonid", seasonid, DbType.Int32)

            Return sp
        End Function

        Public Shared Function PlayerSynopsizedStatistics(ByVal player As System.Nullable(Of Guid), ByVal season As System.Nullable(Of Integer)) As StoredProcedure
            Dim sp As New StoredProcedure("PlayerSynopsizedStatistics", DataService.GetInstance("ClubStarterKitData"))
            sp.Command.AddParameter("@player", player, DbType.Guid)
            sp.Command.AddParameter("@season", season, DbType.Int32)

            Return sp
        End Function

        ''' <summary>
        ''' This takes the same three inputs as the inactive profile count. Passing the same values
        ''' to both calls targets the same profiles.
        ''' </summary>
        Public Shared Function AspnetProfileDeleteInactiveProfiles(ByVal ApplicationName As String, ByVal ProfileAuthOptions As System.Nullable(Of Integer), ByVal InactiveSinceDate As System.Nullable(Of DateTime)) As StoredProcedure
            Dim sp As New StoredProcedure("aspnet_Profile_DeleteInactiveProfiles", DataService.GetInstance("ClubStarterKitData"))
            sp.Command.AddParameter("@ApplicationName", ApplicationName, DbType.String)
            sp.Command.AddParameter("@ProfileAuthOptions", ProfileAuthOptions, DbType.Int32)
            ' Nothing links this command to a preceding count. Counting and deleting are two
            ' separate commands run by the caller, one after the other.
            sp.Command.AddParameter("@InactiveSinceDate", InactiveSinceDate, DbType.DateTime)
            Return sp
        End Function

        ''' <summary>
        ''' This reads one user's profile by application name and user name, with the time sent
        ''' alongside, unchanged.
        ''' </summary>
        Public Shared Function AspnetProfileGetProperties(ByVal ApplicationName As String, ByVal UserName As String, ByVal CurrentTimeUtc As System.Nullable(Of DateTime)) As StoredProcedure
            Dim sp As New StoredProcedure("aspnet_Profile_GetProperties", DataService.GetInstance("ClubStarterKitData"))
            sp.Command.AddParameter("@ApplicationName", ApplicationName, DbType.String)
            sp.Command.AddParameter("@UserName", UserName, DbType.String)
            sp.Command.AddParameter("@CurrentTimeUtc", CurrentTimeUtc, DbType.DateTime)
            Return sp
        End Function

        ''' <summary>
        ''' The new question and answer are sent as plain strings. Any hashing has to happen before
        ''' this call.
        ''' </summary>
        Public Shared Function AspnetMembershipChangePasswordQuestionAndAnswer(ByVal ApplicationName As String, ByVal UserName As String, ByVal NewPasswordQuestion As String, ByVal NewPasswordAnswer As String) As StoredProcedure
            Dim sp As New StoredProcedure("aspnet_Membership_ChangePasswordQuestionAndAnswer", DataService.GetInstance("ClubStarterKitData"))
            sp.Command.AddParameter("@ApplicationName", ApplicationName, DbType.String)
            sp.Command.AddParameter("@UserName", UserName, DbType.String)
            sp.Command.AddParameter("@NewPasswordQuestion", NewPasswordQuestion, DbType.String)
            sp.Command.AddParameter("@NewPasswordAnswer", NewPasswordAnswer, DbType.String)
            Return sp
        End Function

        Public Shared Function AspnetMembershipGetNumberOfUsersOnline(ByVal ApplicationName As String, ByVal MinutesSinceLastInActive As System.Nullable(Of Integer), ByVal CurrentTimeUtc As System.Nullable(Of DateTime)) As StoredProcedure
            Dim sp As New StoredProcedure("aspnet_Membership_GetNumberOfUsersOnline", DataService.GetInstance("ClubStarterKitData"))
            sp.Command.AddParameter("@ApplicationName", ApplicationName, DbType.String)
            sp.Command.AddParameter("@MinutesSinceLastInActive", MinutesSinceLastInActive, DbType.Int32)
            sp.Command.AddParameter("@CurrentTimeUtc", CurrentTimeUtc, DbType.DateTime)
            Return sp
        End Function

        ''' <summary>
        ''' This binds two strings and nothing for paging, so the procedure returns the users for
        ''' one role in a single result.
        ''' </summary>
        Public Shared Function AspnetUsersInRolesGetUsersInRoles(ByVal ApplicationName As String, ByVal RoleName As String) As StoredProcedure
            Dim sp As New StoredProcedure("aspnet_UsersInRoles_GetUsersInRoles", DataService.GetInstance("ClubStarterKitData"))
            sp.Command.AddParameter("@ApplicationName", ApplicationName, DbType.String)
            sp.Command.AddParameter("@RoleName", RoleName, DbType.String)
            Return sp
        End Function

        ''' <summary>
        ''' UserNameToMatch is sent as given. Any wildcard or matching rule is applied inside the
        ''' procedure, not here.
        ''' </summary>
        Public Shared Function AspnetUsersInRolesFindUsersInRole(ByVal ApplicationName As String, ByVal RoleName As String, ByVal UserNameToMatch As String) As StoredProcedure
            Dim sp As New StoredProcedure("aspnet_UsersInRoles_FindUsersInRole", DataService.GetInstance("ClubStarterKitData"))
            sp.Command.AddParameter("@ApplicationName", ApplicationName, DbType.String)
            sp.Command.AddParameter("@RoleName", RoleName, DbType.String)
            sp.Command.AddParameter("@UserNameToMatch", UserNameToMatch, DbType.String)
            Return sp
        End Function

        ''' <summary>
        ''' This is the reverse of AspnetUsersInRolesGetUsersInRoles: it binds a user name instead
        ''' of a role name.
        ''' </summary>
        Public Shared Function AspnetUsersInRolesGetRolesForUser(ByVal ApplicationName As String, ByVal UserName As String) As StoredProcedure
            Dim sp As New StoredProcedure("aspnet_UsersInRoles_GetRolesForUser", DataService.GetInstance("ClubStarterKitData"))
            sp.Command.AddParameter("@ApplicationName", ApplicationName, DbType.String)
            sp.Command.AddParameter("@UserName", UserName, DbType.String)
            Return sp
        End Function

        ''' <summary>
        ''' UserNames and RoleNames each travel as one DbType.String. This method joins or splits
        ''' nothing, so the caller builds both strings in the format the procedure parses.
        ''' </summary>
        Public Shared Function AspnetUsersInRolesAddUsersToRoles(ByVal ApplicationName As String, ByVal UserNames As String, ByVal RoleNames As String, ByVal CurrentTimeUtc As System.Nullable(Of DateTime)) As StoredProcedure
            Dim sp As New StoredProcedure("aspnet_UsersInRoles_AddUsersToRoles", DataService.GetInstance("ClubStarterKitData"))
            sp.Command.AddParameter("@ApplicationName", ApplicationName, DbType.String)
            sp.Command.AddParameter("@UserNames", UserNames, DbType.String)
            sp.Command.AddParameter("@RoleNames", RoleNames, DbType.String)
            sp.Command.AddParameter("@CurrentTimeUtc", CurrentTimeUtc, DbType.DateTime)
            Return sp
        End Function

        ''' <summary>
        ''' The names travel packed into single strings here as well, so the format must match the
        ''' procedure's parsing.
        ''' </summary>
        Public Shared Function AspnetUsersInRolesRemoveUsersFromRoles(ByVal ApplicationName As String, ByVal UserNames As String, ByVal RoleNames As String) As StoredProcedure
            Dim sp As New StoredProcedure("aspnet_UsersInRoles_RemoveUsersFromRoles", DataService.GetInstance("ClubStarterKitData"))
            sp.Command.AddParameter("@ApplicationName", ApplicationName, DbType.String)
            sp.Command.AddParameter("@UserNames", UserNames, DbType.String)
            sp.Command.AddParameter("@RoleNames", RoleNames, DbType.String)
            Return sp
        End Function

        ''' <summary>
        ''' Feature and version are both sent as strings, with no parsing here.
        ''' </summary>
        Public Shared Function AspnetUnRegisterSchemaVersion(ByVal Feature As String, ByVal CompatibleSchemaVersion As String) As StoredProcedure
            Dim sp As New StoredProcedure("aspnet_UnRegisterSchemaVersion", DataService.GetInstance("ClubStarterKitData"))
            sp.Command.AddParameter("@Feature", Feature, DbType.String)
            sp.Command.AddParameter("@CompatibleSchemaVersion", CompatibleSchemaVersion, DbType.String)
            Return sp
        End Function

        ''' <summary>
        ''' Two strings identify the schema entry, and two Boolean flags are passed through for the
        ''' procedure to act on.
        ''' </summary>
        Public Shared Function AspnetRegisterSchemaVersion(ByVal Feature As String, ByVal CompatibleSchemaVersion As String, ByVal IsCurrentVersion As System.Nullable(Of Boolean), ByVal RemoveIncompatibleSchema As System.Nullable(Of Boolean)) As StoredProcedure
            Dim sp As New StoredProcedure("aspnet_RegisterSchemaVersion", DataService.GetInstance("ClubStarterKitData"))
            sp.Command.AddParameter("@Feature", Feature, DbType.String)
            sp.Command.AddParameter("@CompatibleSchemaVersion", CompatibleSchemaVersion, DbType.String)
            sp.Command.AddParameter("@IsCurrentVersion", IsCurrentVersion, DbType.Boolean)
            sp.Command.AddParameter("@RemoveIncompatibleSchema", RemoveIncompatibleSchema, DbType.Boolean)
            Return sp
        End Function

        Public Shared Function DownloadsByEvent(ByVal eventid As System.Nullable(Of Integer)) As StoredProcedure
            Dim sp As New StoredProcedure("DownloadsByEvent", DataService.GetInstance("ClubStarterKitData"))
            sp.Command.AddParameter("@eventid", eventid, DbType.Int32)
            Return sp
        End Function

        ''' <summary>
        ''' This takes the same two string inputs as the schema registration call.
        ''' </summary>
        Public Shared Function AspnetCheckSchemaVersion(ByVal Feature As String, ByVal CompatibleSchemaVersion As String) As StoredProcedure
            Dim sp As New StoredProcedure("aspnet_CheckSchemaVersion", DataService.GetInstance("ClubStarterKitData"))
            sp.Command.AddParameter("@Feature", Feature, DbType.String)
            sp.Command.AddParameter("@CompatibleSchemaVersion", CompatibleSchemaVersion, DbType.String)
            Return sp
        End Function

        Public Shared Function DownloadsByNews(ByVal articleid As System.Nullable(Of Integer)) As StoredProcedure
            Dim sp As New StoredProcedure("DownloadsByNews", DataService.GetInstance("ClubStarterKitData"))
            sp.Command.AddParameter("@articleid", articleid, DbType.Int32)
            Return sp
        End Function

        ''' <summary>
        ''' DeleteOnlyIfRoleIsEmpty is passed through as a nullable Boolean. The procedure decides
        ''' what happens when the role still has members.
        ''' </summary>
        Public Shared Function AspnetRolesDeleteRole(ByVal ApplicationName As String, ByVal RoleName As String, ByVal DeleteOnlyIfRoleIsEmpty As System.Nullable(Of Boolean)) As StoredProcedure
            Dim sp As New StoredProcedure("aspnet_Roles_DeleteRole", DataService.GetInstance("ClubStarterKitData"))
            sp.Command.AddParameter("@ApplicationName", ApplicationName, DbType.String)
            sp.Command.AddParameter("@RoleName", RoleName, DbType.String)
            sp.Command.AddParameter("@DeleteOnlyIfRoleIsEmpty", DeleteOnlyIfRoleIsEmpty, DbType.Boolean)
            Return sp
        End Function

        Public Shared Function GetBlogTitle(ByVal postid As String, ByVal Title As String) As StoredProcedure
            Dim sp As New StoredProcedure("GetBlogTitle", DataService.GetInstance("ClubStarterKitData"))
            sp.Command.AddParameter("@postid", postid, DbType.String)
            sp.Command.AddOutputParameter("@Title", DbType.String)
            Return sp
        End Function

        ''' <summary>
        ''' This binds two strings and registers no output, so existence is reported through what
        ''' execution returns.
        ''' </summary>
        Public Shared Function AspnetRolesRoleExists(ByVal ApplicationName As String, ByVal RoleName As String) As StoredProcedure
            Dim sp As New StoredProcedure("aspnet_Roles_RoleExists", DataService.GetInstance("ClubStarterKitData"))
            sp.Command.AddParameter("@ApplicationName", ApplicationName, DbType.String)
            sp.Command.AddParameter("@RoleName", RoleName, DbType.String)
            Return sp
        End Function

        ''' <summary>
        ''' ApplicationName is the only filter, so the procedure receives no role or user name.
        ''' </summary>
        Public Shared Function AspnetRolesGetAllRoles(ByVal ApplicationName As String) As StoredProcedure
            Dim sp As New StoredProcedure("aspnet_Roles_GetAllRoles", DataService.GetInstance("ClubStarterKitData"))
            sp.Command.AddParameter("@ApplicationName", ApplicationName, DbType.String)
            Return sp
        End Function

        ''' <summary>
        ''' This takes a team name as a String alongside a team id as an Int32, and both are sent to
        ''' the procedure unchanged.
        ''' </summary>
        Public Shared Function TeamSeasonsList(ByVal TeamName As String, ByVal SelectedTeamID As System.Nullable(Of Integer)) As StoredProcedure
            Dim sp As New StoredProcedure("TeamSeasonsList", DataService.GetInstance("ClubStarterKitData"))
            sp.Command.AddParameter("@TeamName", TeamName, DbType.String)
            sp.Command.AddParameter("@SelectedTeamID", SelectedTeamID, DbType.Int32)

            Return sp
        End Function

        Public Shared Function AspnetPathsCreatePath(ByVal ApplicationId As System.Nullable(Of Guid), ByVal Path As String, ByVal PathId As System.Nullable(Of Guid)) As StoredProcedure
            Dim sp As New StoredProcedure("aspnet_Paths_CreatePath", DataService.GetInstance("ClubStarterKitData"))
            sp.Command.AddParameter("@ApplicationId", ApplicationId, DbType.Guid)
            sp.Command.AddParameter("@Path", Path, DbType.String)
            sp.Command.AddOutputParameter("@PathId", DbType.Guid)
            Return sp
        End Function

        ''' <summary>
        ''' This binds a single Int32 team id, the same name and type used by GameStatistics.
        ''' </summary>
        Public Shared Function TeamStats(ByVal teamid As System.Nullable(Of Integer)) As StoredProcedure
            Dim sp As New StoredProcedure("TeamStats", DataService.GetInstance("ClubStarterKitData"))
            sp.Command.AddParameter("@teamid", teamid, DbType.Int32)

            Return sp
        End Function

        Public Shared Function AspnetWebEventLogEvent(ByVal EventId As String, ByVal EventTimeUtc As System.Nullable(Of DateTime), ByVal EventTime As System.Nullable(Of DateTime), ByVal EventType As String, ByVal EventSequence As System.Nullable(Of Decimal), ByVal EventOccurrence As System.Nullable(Of Decimal), ByVal EventCode As System.Nullable(Of Integer), ByVal EventDetailCode As System.Nullable(Of Integer), ByVal Message As String, ByVal ApplicationPath As String, ByVal ApplicationVirtualPath As String, ByVal MachineName As String, ByVal RequestUrl As String, ByVal ExceptionType As String, ByVal Details As String) As StoredProcedure
            Dim sp As New StoredProcedure("aspnet_WebEvent_LogEvent", DataService.GetInstance("ClubStarterKitData"))
            ' @EventId is the only parameter in this class sent as DbType.AnsiStringFixedLength, a
            ' fixed-length non-Unicode string. Every other text parameter here goes as
            ' DbType.String, which is Unicode.
            sp.Command.AddParameter("@EventId", EventId, DbType.AnsiStringFixedLength)
            ' EventTimeUtc and EventTime are both sent unchanged. The method does not derive one
            ' from the other, so the caller supplies both.
            sp.Command.AddParameter("@EventTimeUtc", EventTimeUtc, DbType.DateTime)
            sp.Command.AddParameter("@EventTime", EventTime, DbType.DateTime)
            sp.Command.AddParameter("@EventType", EventType, DbType.String)
            ' EventSequence and EventOccurrence go as DbType.Decimal from Nullable(Of Decimal),
            ' the only decimal parameters in this class.
            sp.Command.AddParameter("@EventSequence", EventSequence, DbType.Decimal)
            sp.Command.AddParameter("@EventOccurrence", EventOccurrence, DbType.Decimal)
            ' EventCode and EventDetailCode are Int32 values passed without interpretation.
            sp.Command.AddParameter("@EventCode", EventCode, DbType.Int32)
            sp.Command.AddParameter("@EventDetailCode", EventDetailCode, DbType.Int32)
            sp.Command.AddParameter("@Message", Message, DbType.String)
            sp.Command.AddParameter("@ApplicationPath", ApplicationPath, DbType.String)
            sp.Command.AddParameter("@ApplicationVirtualPath", ApplicationVirtualPath, DbType.String)
            sp.Command.AddParameter("@MachineName", MachineName, DbType.String)
            sp.Command.AddParameter("@RequestUrl", RequestUrl, DbType.String)
            sp.Command.AddParameter("@ExceptionType", ExceptionType, DbType.String)
            sp.Command.AddParameter("@Details", Details, DbType.String)
            Return sp
        End Function

        Public Shared Function AspnetPersonalizationGetApplicationId(ByVal ApplicationName As String, ByVal ApplicationId As System.Nullable(Of Guid)) As StoredProcedure
            Dim sp As New StoredProcedure("aspnet_Personalization_GetApplicationId", DataService.GetInstance("ClubStarterKitData"))
            sp.Command.AddParameter("@ApplicationName", ApplicationName, DbType.String)
            sp.Command.AddOutputParameter("@ApplicationId", DbType.Guid)
            Return sp
        End Function

        Public Shared Function AspnetProfileGetProfiles(ByVal ApplicationName As String, ByVal ProfileAuthOptions As System.Nullable(Of Integer), ByVal PageIndex As System.Nullable(Of Integer), ByVal PageSize As System.Nullable(Of Integer), ByVal UserNameToMatch As String, ByVal InactiveSinceDate As System.Nullable(Of DateTime)) As StoredProcedure
            Dim sp As New StoredProcedure("aspnet_Profile_GetProfiles", DataService.GetInstance("ClubStarterKitData"))
            sp.Command.AddParameter("@ApplicationName", ApplicationName, DbType.String)
            sp.Command.AddParameter("@ProfileAuthOptions", ProfileAuthOptions, DbType.Int32)
            sp.Command.AddParameter("@PageIndex", PageIndex, DbType.Int32)
            sp.Command.AddParameter("@PageSize", PageSize, DbType.Int32)
            sp.Command.AddParameter("@UserNameToMatch", UserNameToMatch, DbType.String)
            sp.Command.AddParameter("@InactiveSinceDate", InactiveSinceDate, DbType.DateTime)
            Return sp
        End Function

        ''' <summary>
        ''' PageIndex and PageSize are passed through. The method does not compute any offset; the
        ''' procedure turns the pair into a row range.
        ''' </summary>
        Public Shared Function AspnetMembershipGetAllUsers(ByVal ApplicationName As String, ByVal PageIndex As System.Nullable(Of Integer), ByVal PageSize As System.Nullable(Of Integer)) As StoredProcedure
            Dim sp As New StoredProcedure("aspnet_Membership_GetAllUsers", DataService.GetInstance("ClubStarterKitData"))
            sp.Command.AddParameter("@ApplicationName", ApplicationName, DbType.String)
            sp.Command.AddParameter("@PageIndex", PageIndex, DbType.Int32)
            sp.Command.AddParameter("@PageSize", PageSize, DbType.Int32)
            Return sp
        End Function

        Public Shared Function AspnetMembershipFindUsersByName(ByVal ApplicationName As String, ByVal UserNameToMatch As String, ByVal PageIndex As System.Nullable(Of Integer), ByVal PageSize As System.Nullable(Of Integer)) As StoredProcedure
            Dim sp As New StoredProcedure("aspnet_Membership_FindUsersByName", DataService.GetInstance("ClubStarterKitData"))
            sp.Command.AddParameter("@ApplicationName", ApplicationName, DbType.String)
            sp.Command.AddParameter("@UserNameToMatch", UserNameToMatch, DbType.String)
            sp.Command.AddParameter("@PageIndex", PageIndex, DbType.Int32)
            sp.Command.AddParameter("@PageSize", PageSize, DbType.Int32)
            Return sp
        End Function

        Public Shared Function SeasonsTeamList(ByVal seasonid As System.Nullable(Of Integer)) As StoredProcedure
            Dim sp As New StoredProcedure("SeasonsTeamList", DataService.GetInstance("ClubStarterKitData"))
            sp.Command.AddParameter("@seasonid", seasonid, DbType.Int32)

            Return sp
        End Function

        Public Shared Function AspnetMembershipFindUsersByEmail(ByVal ApplicationName As String, ByVal EmailToMatch As String, ByVal PageIndex As System.Nullable(Of Integer), ByVal PageSize As System.Nullable(Of Integer)) As StoredProcedure
            Dim sp As New StoredProcedure("aspnet_Membership_FindUsersByEmail", DataService.GetInstance("ClubStarterKitData"))
            sp.Command.AddParameter("@ApplicationName", ApplicationName, DbType.String)
            sp.Command.AddParameter("@EmailToMatch", EmailToMatch, DbType.String)
            sp.Command.AddParameter("@PageIndex", PageIndex, DbType.Int32)
            sp.Command.AddParameter("@PageSize", PageSize, DbType.Int32)
            Return sp
        End Function

        Public Shared Function SeasonGames(ByVal seasonid As System.Nullable(Of Integer), ByVal completed As System.Nullable(Of Boolean)) As StoredProcedure
            Dim sp As New StoredProcedure("SeasonGames", DataService.GetInstance("ClubStarterKitData"))
            sp.Command.AddParameter("@seasonid", seasonid, DbType.Int32)
            sp.Command.AddParameter("@completed", completed, DbType.Boolean)

            Return sp
        End Function

        Public Shared Function AspnetApplicationsCreateApplication(ByVal ApplicationName As String, ByVal ApplicationId As System.Nullable(Of Guid)) As StoredProcedure
            Dim sp As New StoredProcedure("aspnet_Applications_CreateApplication", DataService.GetInstance("ClubStarterKitData"))
            sp.Command.AddParameter("@ApplicationName", ApplicationName, DbType.String)
            sp.Command.AddOutputParameter("@ApplicationId", DbType.Guid)
            Return sp
        End Function

        Public Shared Function AspnetMembershipCreateUser(ByVal ApplicationName As String, ByVal UserName As String, ByVal Password As String, ByVal PasswordSalt As String, ByVal Email As String, ByVal PasswordQuestion As String, ByVal PasswordAnswer As String, ByVal IsApproved As System.Nullable(Of Boolean), ByVal CurrentTimeUtc As System.Nullable(Of DateTime), ByVal CreateDate As System.Nullable(Of DateTime), ByVal UniqueEmail As System.Nullable(Of Integer), ByVal PasswordFormat As System.Nullable(Of Integer), ByVal UserId As System.Nullable(Of Guid)) As StoredProcedure
            Dim sp As New StoredProcedure("aspnet_Membership_CreateUser", DataService.GetInstance("ClubStarterKitData"))
            sp.Command.AddParameter("@ApplicationName", ApplicationName, DbType.String)
            sp.Command.AddParameter("@UserName", UserName, DbType.String)
            ' Password and PasswordSalt are sent as given. Their agreement with PasswordFormat is
            ' the caller's responsibility, because this method does no hashing or checking.
            sp.Command.AddParameter("@Password", Password, DbType.String)
            sp.Command.AddParameter("@PasswordSalt", PasswordSalt, DbType.String)
            sp.Command.AddParameter("@Email", Email, DbType.String)
            sp.Command.AddParameter("@PasswordQuestion", PasswordQuestion, DbType.String)
            sp.Command.AddParameter("@PasswordAnswer", PasswordAnswer, DbType.String)
            sp.Command.AddParameter("@IsApproved", IsApproved, DbType.Boolean)
            sp.Command.AddParameter("@CurrentTimeUtc", CurrentTimeUtc, DbType.DateTime)
            sp.Command.AddParameter("@CreateDate", CreateDate, DbType.DateTime)
            ' UniqueEmail is an Int32 here as in AspnetMembershipUpdateUser, so both calls take
            ' the same kind of value for it.
            sp.Command.AddParameter("@UniqueEmail", UniqueEmail, DbType.Int32)
            sp.Command.AddParameter("@PasswordFormat", PasswordFormat, DbType.Int32)
            sp.Command.AddOutputParameter("@UserId", DbType.Guid)
            Return sp
        End Function

        Public Shared Function GameStatistics(ByVal gameid As System.Nullable(Of Integer), ByVal teamid As System.Nullable(Of Integer)) As StoredProcedure
            Dim sp As New StoredProcedure("GameStatistics", DataService.GetInstance("ClubStarterKitData"))
            sp.Command.AddParameter("@gameid", gameid, DbType.Int32)
            sp.Command.AddParameter("@teamid", teamid, DbType.Int32)

            Return sp
        End Function

        ''' <summary>
        ''' Property names and string values travel as Strings, and binary values as a Byte array
        ''' under DbType.Binary. The caller serializes all three, and this method only binds them.
        ''' </summary>
        Public Shared Function AspnetProfileSetProperties(ByVal ApplicationName As String, ByVal PropertyNames As String, ByVal PropertyValuesString As String, ByVal PropertyValuesBinary As Byte(), ByVal UserName As String, ByVal IsUserAnonymous As System.Nullable(Of Boolean), ByVal CurrentTimeUtc As System.Nullable(Of DateTime)) As StoredProcedure
            Dim sp As New StoredProcedure("aspnet_Profile_SetProperties", DataService.GetInstance("ClubStarterKitData"))
            sp.Command.AddParameter("@ApplicationName", ApplicationName, DbType.String)
            sp.Command.AddParameter("@PropertyNames", PropertyNames, DbType.String)
            sp.Command.AddParameter("@PropertyValuesString", PropertyValuesString, DbType.String)
            sp.Command.AddParameter("@PropertyValuesBinary", PropertyValuesBinary, DbType.Binary)
            sp.Command.AddParameter("@UserName", UserName, DbType.String)
            sp.Command.AddParameter("@IsUserAnonymous", IsUserAnonymous, DbType.Boolean)
            sp.Command.AddParameter("@CurrentTimeUtc", CurrentTimeUtc, DbType.DateTime)
            Return sp
        End Function

        ''' <summary>
        ''' The first three inputs match those of the reset and set page-settings factories for a
        ''' single user, so one application, user and path triple can address the same settings in
        ''' all three calls.
        ''' </summary>
        Public Shared Function AspnetPersonalizationPerUserGetPageSettings(ByVal ApplicationName As String, ByVal UserName As String, ByVal Path As String, ByVal CurrentTimeUtc As System.Nullable(Of DateTime)) As StoredProcedure
            Dim sp As New StoredProcedure("aspnet_PersonalizationPerUser_GetPageSettings", DataService.GetInstance("ClubStarterKitData"))
            sp.Command.AddParameter("@ApplicationName", ApplicationName, DbType.String)
            sp.Command.AddParameter("@UserName", UserName, DbType.String)
            sp.Command.AddParameter("@Path", Path, DbType.String)
            sp.Command.AddParameter("@CurrentTimeUtc", CurrentTimeUtc, DbType.DateTime)
            Return sp
        End Function

        Public Shared Function AspnetPersonalizationPerUserResetPageSettings(ByVal ApplicationName As String, ByVal UserName As String, ByVal Path As String, ByVal CurrentTimeUtc As System.Nullable(Of DateTime)) As StoredProcedure
            Dim sp As New StoredProcedure("aspnet_PersonalizationPerUser_ResetPageSettings", DataService.GetInstance("ClubStarterKitData"))
            sp.Command.AddParameter("@ApplicationName", ApplicationName, DbType.String)
            sp.Command.AddParameter("@UserName", UserName, DbType.String)
            sp.Command.AddParameter("@Path", Path, DbType.String)
            sp.Command.AddParameter("@CurrentTimeUtc", CurrentTimeUtc, DbType.DateTime)
            Return sp
        End Function

        ''' <summary>
        ''' PageSettings is a Byte array sent as DbType.Binary without any inspection here.
        ''' </summary>
        Public Shared Function AspnetPersonalizationPerUserSetPageSettings(ByVal ApplicationName As String, ByVal UserName As String, ByVal Path As String, ByVal PageSettings As Byte(), ByVal CurrentTimeUtc As System.Nullable(Of DateTime)) As StoredProcedure
            Dim sp As New StoredProcedure("aspnet_PersonalizationPerUser_SetPageSettings", DataService.GetInstance("ClubStarterKitData"))
            sp.Command.AddParameter("@ApplicationName", ApplicationName, DbType.String)
            sp.Command.AddParameter("@UserName", UserName, DbType.String)
            sp.Command.AddParameter("@Path", Path, DbType.String)
            sp.Command.AddParameter("@PageSettings", PageSettings, DbType.Binary)
            sp.Command.AddParameter("@CurrentTimeUtc", CurrentTimeUtc, DbType.DateTime)
            Return sp
        End Function

        Public Shared Function AspnetPersonalizationAdministrationResetUserState(ByVal Count As System.Nullable(Of Integer), ByVal ApplicationName As String, ByVal InactiveSinceDate As System.Nullable(Of DateTime), ByVal UserName As String, ByVal Path As String) As StoredProcedure
            Dim sp As New StoredProcedure("aspnet_PersonalizationAdministration_ResetUserState", DataService.GetInstance("ClubStarterKitData"))
            sp.Command.AddOutputParameter("@Count", DbType.Int32)
            sp.Command.AddParameter("@ApplicationName", ApplicationName, DbType.String)
            sp.Command.AddParameter("@InactiveSinceDate", InactiveSinceDate, DbType.DateTime)
            sp.Command.AddParameter("@UserName", UserName, DbType.String)
            sp.Command.AddParameter("@Path", Path, DbType.String)
            Return sp
        End Function

        Public Shared Function AspnetPersonalizationAdministrationGetCountOfState(ByVal Count As System.Nullable(Of Integer), ByVal AllUsersScope As System.Nullable(Of Boolean), ByVal ApplicationName As String, ByVal Path As String, ByVal UserName As String, ByVal InactiveSinceDate As System.Nullable(Of DateTime)) As StoredProcedure
            Dim sp As New StoredProcedure("aspnet_PersonalizationAdministration_GetCountOfState", DataService.GetInstance("ClubStarterKitData"))
            sp.Command.AddOutputParameter("@Count", DbType.Int32)
            sp.Command.AddParameter("@AllUsersScope", AllUsersScope, DbType.Boolean)
            sp.Command.AddParameter("@ApplicationName", ApplicationName, DbType.String)
            sp.Command.AddParameter("@Path", Path, DbType.String)
            sp.Command.AddParameter("@UserName", UserName, DbType.String)
            sp.Command.AddParameter("@InactiveSinceDate", InactiveSinceDate, DbType.DateTime)
            Return sp
        End Function

        ''' <summary>
        ''' This is the shared counterpart of the per-user set call: it has no UserName, and
        ''' PageSettings again goes as DbType.Binary.
        ''' </summary>
        Public Shared Function AspnetPersonalizationAllUsersSetPageSettings(ByVal ApplicationName As String, ByVal Path As String, ByVal PageSettings As Byte(), ByVal CurrentTimeUtc As System.Nullable(Of DateTime)) As StoredProcedure
            Dim sp As New StoredProcedure("aspnet_PersonalizationAllUsers_SetPageSettings", DataService.GetInstance("ClubStarterKitData"))
            sp.Command.AddParameter("@ApplicationName", ApplicationName, DbType.String)
            sp.Command.AddParameter("@Path", Path, DbType.String)
            sp.Command.AddParameter("@PageSettings", PageSettings, DbType.Binary)
            sp.Command.AddParameter("@CurrentTimeUtc", CurrentTimeUtc, DbType.DateTime)
            Return sp
        End Function

        ''' <summary>
        ''' This binds two strings, the same pair as AspnetRolesRoleExists.
        ''' </summary>
        Public Shared Function AspnetRolesCreateRole(ByVal ApplicationName As String, ByVal RoleName As String) As StoredProcedure
            Dim sp As New StoredProcedure("aspnet_Roles_CreateRole", DataService.GetInstance("ClubStarterKitData"))
            sp.Command.AddParameter("@ApplicationName", ApplicationName, DbType.String)
            sp.Command.AddParameter("@RoleName", RoleName, DbType.String)
            Return sp
        End Function

        ''' <summary>
        ''' UserNames is a single String, so several names must be packed by the caller in the
        ''' format the procedure splits.
        ''' </summary>
        Public Shared Function AspnetProfileDeleteProfiles(ByVal ApplicationName As String, ByVal UserNames As String) As StoredProcedure
            Dim sp As New StoredProcedure("aspnet_Profile_DeleteProfiles", DataService.GetInstance("ClubStarterKitData"))
            sp.Command.AddParameter("@ApplicationName", ApplicationName, DbType.String)
            sp.Command.AddParameter("@UserNames", UserNames, DbType.String)
            Return sp
        End Function

        Public Shared Function AspnetPersonalizationAdministrationDeleteAllState(ByVal AllUsersScope As System.Nullable(Of Boolean), ByVal ApplicationName As String, ByVal Count As System.Nullable(Of Integer)) As StoredProcedure
            Dim sp As New StoredProcedure("aspnet_PersonalizationAdministration_DeleteAllState", DataService.GetInstance("ClubStarterKitData"))
            sp.Command.AddParameter("@AllUsersScope", AllUsersScope, DbType.Boolean)
            sp.Command.AddParameter("@ApplicationName", ApplicationName, DbType.String)
            sp.Command.AddOutputParameter("@Count", DbType.Int32)
            Return sp
        End Function

        ''' <summary>
        ''' This takes the same application and path pair as
        ''' AspnetPersonalizationAllUsersGetPageSettings.
        ''' </summary>
        Public Shared Function AspnetPersonalizationAllUsersResetPageSettings(ByVal ApplicationName As String, ByVal Path As String) As StoredProcedure
            Dim sp As New StoredProcedure("aspnet_PersonalizationAllUsers_ResetPageSettings", DataService.GetInstance("ClubStarterKitData"))
            sp.Command.AddParameter("@ApplicationName", ApplicationName, DbType.String)
            sp.Command.AddParameter("@Path", Path, DbType.String)
            Return sp
        End Function

        Public Shared Function AspnetPersonalizationAllUsersGetPageSettings(ByVal ApplicationName As String, ByVal Path As String) As StoredProcedure
            Dim sp As New StoredProcedure("aspnet_PersonalizationAllUsers_GetPageSettings", DataService.GetInstance("ClubStarterKitData"))
            sp.Command.AddParameter("@ApplicationName", ApplicationName, DbType.String)
            sp.Command.AddParameter("@Path", Path, DbType.String)
            Return sp
        End Function

        Public Shared Function AspnetPersonalizationAdministrationResetSharedState(ByVal Count As System.Nullable(Of Integer), ByVal ApplicationName As String, ByVal Path As String) As StoredProcedure
            Dim sp As New StoredProcedure("aspnet_PersonalizationAdministration_ResetSharedState", DataService.GetInstance("ClubStarterKitData"))
            sp.Command.AddOutputParameter("@Count", DbType.Int32)
            sp.Command.AddParameter("@ApplicationName", ApplicationName, DbType.String)
            sp.Command.AddParameter("@Path", Path, DbType.String)
            Return sp
        End Function

        Public Shared Function AspnetPersonalizationAdministrationFindState(ByVal AllUsersScope As System.Nullable(Of Boolean), ByVal ApplicationName As String, ByVal PageIndex As System.Nullable(Of Integer), ByVal PageSize As System.Nullable(Of Integer), ByVal Path As String, ByVal UserName As String, ByVal InactiveSinceDate As System.Nullable(Of DateTime)) As StoredProcedure
            Dim sp As New StoredProcedure("aspnet_PersonalizationAdministration_FindState", DataService.GetInstance("ClubStarterKitData"))
            sp.Command.AddParameter("@AllUsersScope", AllUsersScope, DbType.Boolean)
            sp.Command.AddParameter("@ApplicationName", ApplicationName, DbType.String)
            sp.Command.AddParameter("@PageIndex", PageIndex, DbType.Int32)
            sp.Command.AddParameter("@PageSize", PageSize, DbType.Int32)
            sp.Command.AddParameter("@Path", Path, DbType.String)
            sp.Command.AddParameter("@UserName", UserName, DbType.String)
            sp.Command.AddParameter("@InactiveSinceDate", InactiveSinceDate, DbType.DateTime)
            Return sp
        End Function

End Class
