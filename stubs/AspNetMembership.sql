-- A plain stand-in for ASP.NET's membership, roles, profile, personalization and health-monitoring
-- store, a sign-in service that is not rebuilt here. It holds the tables that the aspnet_*
-- procedures of SPs.vb need and those procedures, each taking exactly the parameters that SPs.vb
-- sends and doing the plainest real work on these tables. Values are stored as given (the caller
-- hashes passwords and answers); names match case-insensitively within their application.
-- Procedures that change a named user or role raise an error when it does not exist; procedures
-- that only read return an empty result instead. Loaded by start-db.sh into database dbo.

CREATE TABLE aspnet_Applications (
    ApplicationId CHAR(36) NOT NULL PRIMARY KEY,
    ApplicationName VARCHAR(256) NOT NULL UNIQUE
);

CREATE TABLE aspnet_Users (
    UserId CHAR(36) NOT NULL PRIMARY KEY,
    ApplicationId CHAR(36) NOT NULL,
    UserName VARCHAR(256) NOT NULL,
    IsAnonymous BOOLEAN NOT NULL DEFAULT 0,
    LastActivityDate DATETIME NOT NULL,
    UNIQUE (ApplicationId, UserName)
);

CREATE TABLE aspnet_Membership (
    UserId CHAR(36) NOT NULL PRIMARY KEY,
    `Password` VARCHAR(128) NOT NULL,
    PasswordFormat INT NOT NULL,
    PasswordSalt VARCHAR(128) NOT NULL,
    Email VARCHAR(256),
    PasswordQuestion VARCHAR(256),
    PasswordAnswer VARCHAR(128),
    IsApproved BOOLEAN NOT NULL,
    IsLockedOut BOOLEAN NOT NULL DEFAULT 0,
    CreateDate DATETIME NOT NULL,
    LastLoginDate DATETIME NOT NULL,
    LastPasswordChangedDate DATETIME NOT NULL,
    LastLockoutDate DATETIME,
    FailedPasswordAttemptCount INT NOT NULL DEFAULT 0,
    FailedPasswordAnswerAttemptCount INT NOT NULL DEFAULT 0,
    Comment TEXT
);

CREATE TABLE aspnet_Roles (
    RoleId CHAR(36) NOT NULL PRIMARY KEY,
    ApplicationId CHAR(36) NOT NULL,
    RoleName VARCHAR(256) NOT NULL,
    UNIQUE (ApplicationId, RoleName)
);

CREATE TABLE aspnet_UsersInRoles (
    UserId CHAR(36) NOT NULL,
    RoleId CHAR(36) NOT NULL,
    PRIMARY KEY (UserId, RoleId)
);

CREATE TABLE aspnet_Profile (
    UserId CHAR(36) NOT NULL PRIMARY KEY,
    PropertyNames LONGTEXT NOT NULL,
    PropertyValuesString LONGTEXT NOT NULL,
    PropertyValuesBinary LONGBLOB,
    LastUpdatedDate DATETIME NOT NULL
);

CREATE TABLE aspnet_Paths (
    PathId CHAR(36) NOT NULL PRIMARY KEY,
    ApplicationId CHAR(36) NOT NULL,
    Path VARCHAR(256) NOT NULL,
    UNIQUE (ApplicationId, Path)
);

CREATE TABLE aspnet_PersonalizationAllUsers (
    PathId CHAR(36) NOT NULL PRIMARY KEY,
    PageSettings LONGBLOB NOT NULL,
    LastUpdatedDate DATETIME NOT NULL
);

CREATE TABLE aspnet_PersonalizationPerUser (
    PathId CHAR(36) NOT NULL,
    UserId CHAR(36) NOT NULL,
    PageSettings LONGBLOB NOT NULL,
    LastUpdatedDate DATETIME NOT NULL,
    PRIMARY KEY (PathId, UserId)
);

CREATE TABLE aspnet_WebEvent_Events (
    EventId CHAR(32) NOT NULL PRIMARY KEY,
    EventTimeUtc DATETIME NOT NULL,
    EventTime DATETIME NOT NULL,
    EventType VARCHAR(256) NOT NULL,
    EventSequence DECIMAL(19, 0) NOT NULL,
    EventOccurrence DECIMAL(19, 0) NOT NULL,
    EventCode INT NOT NULL,
    EventDetailCode INT NOT NULL,
    Message VARCHAR(1024),
    ApplicationPath VARCHAR(256),
    ApplicationVirtualPath VARCHAR(256),
    MachineName VARCHAR(256) NOT NULL,
    RequestUrl VARCHAR(1024),
    ExceptionType VARCHAR(256),
    Details LONGTEXT
);

CREATE TABLE aspnet_SchemaVersions (
    Feature VARCHAR(128) NOT NULL,
    CompatibleSchemaVersion VARCHAR(128) NOT NULL,
    IsCurrentVersion BOOLEAN NOT NULL,
    PRIMARY KEY (Feature, CompatibleSchemaVersion)
);

-- A membership user as the membership procedures return it.
CREATE VIEW aspnet_MembershipUsers AS
    SELECT a.ApplicationName, u.UserId, u.UserName, m.Email, m.PasswordQuestion, m.Comment, m.IsApproved,
        m.IsLockedOut, m.CreateDate, m.LastLoginDate, u.LastActivityDate, m.LastPasswordChangedDate, m.LastLockoutDate
    FROM aspnet_Users u
    JOIN aspnet_Applications a ON a.ApplicationId = u.ApplicationId
    JOIN aspnet_Membership m ON m.UserId = u.UserId;

-- A user's profile as the profile procedures return and filter it.
CREATE VIEW aspnet_Profiles AS
    SELECT a.ApplicationName, u.UserId, u.UserName, u.IsAnonymous, u.LastActivityDate, p.LastUpdatedDate
    FROM aspnet_Profile p
    JOIN aspnet_Users u ON u.UserId = p.UserId
    JOIN aspnet_Applications a ON a.ApplicationId = u.ApplicationId;

-- Per-user and shared page settings with their application, path and user.
CREATE VIEW aspnet_UserState AS
    SELECT a.ApplicationName, p.Path, s.PathId, s.UserId, u.UserName, u.LastActivityDate, s.LastUpdatedDate, s.PageSettings
    FROM aspnet_PersonalizationPerUser s
    JOIN aspnet_Paths p ON p.PathId = s.PathId
    JOIN aspnet_Users u ON u.UserId = s.UserId
    JOIN aspnet_Applications a ON a.ApplicationId = p.ApplicationId;

CREATE VIEW aspnet_SharedState AS
    SELECT a.ApplicationName, p.Path, s.PathId, s.LastUpdatedDate, s.PageSettings
    FROM aspnet_PersonalizationAllUsers s
    JOIN aspnet_Paths p ON p.PathId = s.PathId
    JOIN aspnet_Applications a ON a.ApplicationId = p.ApplicationId;

DELIMITER //

-- Helpers of the stand-in, called by the procedures below.
CREATE FUNCTION aspnet_UserIdOf(AppName VARCHAR(256), Name VARCHAR(256)) RETURNS CHAR(36) READS SQL DATA
    RETURN (SELECT u.UserId FROM aspnet_Users u JOIN aspnet_Applications a ON a.ApplicationId = u.ApplicationId
            WHERE a.ApplicationName = AppName AND u.UserName = Name)//

CREATE FUNCTION aspnet_RoleIdOf(AppName VARCHAR(256), Name VARCHAR(256)) RETURNS CHAR(36) READS SQL DATA
    RETURN (SELECT r.RoleId FROM aspnet_Roles r JOIN aspnet_Applications a ON a.ApplicationId = r.ApplicationId
            WHERE a.ApplicationName = AppName AND r.RoleName = Name)//

-- The membership user's id, or an error when the application has no such membership user.
CREATE FUNCTION aspnet_MemberIdOf(AppName VARCHAR(256), Name VARCHAR(256)) RETURNS CHAR(36) READS SQL DATA
BEGIN
    DECLARE id CHAR(36) DEFAULT (SELECT v.UserId FROM aspnet_MembershipUsers v WHERE v.ApplicationName = AppName AND v.UserName = Name);
    IF id IS NULL THEN
        SIGNAL SQLSTATE '45000' SET MESSAGE_TEXT = 'The user was not found.';
    END IF;
    RETURN id;
END//

-- Fills the temporary table aspnet_NameList with the names of a comma-separated list, under ListNo.
CREATE PROCEDURE aspnet_SplitNames(ListNo INT, Names TEXT)
BEGIN
    DECLARE rest TEXT DEFAULT Names;
    CREATE TEMPORARY TABLE IF NOT EXISTS aspnet_NameList (ListNo INT NOT NULL, Name VARCHAR(256) NOT NULL);
    DELETE FROM aspnet_NameList WHERE aspnet_NameList.ListNo = ListNo;
    WHILE rest IS NOT NULL DO
        INSERT INTO aspnet_NameList VALUES (ListNo, TRIM(SUBSTRING_INDEX(rest, ',', 1)));
        SET rest = IF(LOCATE(',', rest) > 0, SUBSTRING(rest, LOCATE(',', rest) + 1), NULL);
    END WHILE;
END//

-- Applications and users.

-- Returns the application's id, creating the application on first use.
CREATE PROCEDURE aspnet_Applications_CreateApplication(ApplicationName VARCHAR(256), OUT ApplicationId CHAR(36))
BEGIN
    SET ApplicationId = (SELECT a.ApplicationId FROM aspnet_Applications a WHERE a.ApplicationName = ApplicationName);
    IF ApplicationId IS NULL THEN
        SET ApplicationId = UUID();
        INSERT INTO aspnet_Applications (ApplicationId, ApplicationName) VALUES (ApplicationId, ApplicationName);
    END IF;
END//

CREATE PROCEDURE aspnet_Users_CreateUser(ApplicationId CHAR(36), UserName VARCHAR(256), IsUserAnonymous BOOLEAN,
    LastActivityDate DATETIME, OUT UserId CHAR(36))
BEGIN
    SET UserId = UUID();
    INSERT INTO aspnet_Users (UserId, ApplicationId, UserName, IsAnonymous, LastActivityDate)
        VALUES (UserId, ApplicationId, UserName, IsUserAnonymous, LastActivityDate);
END//

-- Removes the user's rows from the tables that TablesToDeleteFrom names (1 membership, 2 roles,
-- 4 profile, 8 per-user page settings), and
-- the user itself once no such row is left; NumTablesDeletedFrom counts the tables a row left.
CREATE PROCEDURE aspnet_Users_DeleteUser(ApplicationName VARCHAR(256), UserName VARCHAR(256), TablesToDeleteFrom INT,
    OUT NumTablesDeletedFrom INT)
BEGIN
    DECLARE id CHAR(36) DEFAULT aspnet_UserIdOf(ApplicationName, UserName);
    SET NumTablesDeletedFrom = 0;
    IF (TablesToDeleteFrom & 1) <> 0 THEN
        DELETE FROM aspnet_Membership WHERE aspnet_Membership.UserId = id;
        SET NumTablesDeletedFrom = NumTablesDeletedFrom + (ROW_COUNT() > 0);
    END IF;
    IF (TablesToDeleteFrom & 2) <> 0 THEN
        DELETE FROM aspnet_UsersInRoles WHERE aspnet_UsersInRoles.UserId = id;
        SET NumTablesDeletedFrom = NumTablesDeletedFrom + (ROW_COUNT() > 0);
    END IF;
    IF (TablesToDeleteFrom & 4) <> 0 THEN
        DELETE FROM aspnet_Profile WHERE aspnet_Profile.UserId = id;
        SET NumTablesDeletedFrom = NumTablesDeletedFrom + (ROW_COUNT() > 0);
    END IF;
    IF (TablesToDeleteFrom & 8) <> 0 THEN
        DELETE FROM aspnet_PersonalizationPerUser WHERE aspnet_PersonalizationPerUser.UserId = id;
        SET NumTablesDeletedFrom = NumTablesDeletedFrom + (ROW_COUNT() > 0);
    END IF;
    IF NOT EXISTS (SELECT 1 FROM aspnet_Membership m WHERE m.UserId = id)
        AND NOT EXISTS (SELECT 1 FROM aspnet_UsersInRoles r WHERE r.UserId = id)
        AND NOT EXISTS (SELECT 1 FROM aspnet_Profile p WHERE p.UserId = id)
        AND NOT EXISTS (SELECT 1 FROM aspnet_PersonalizationPerUser s WHERE s.UserId = id) THEN
        DELETE FROM aspnet_Users WHERE aspnet_Users.UserId = id;
        SET NumTablesDeletedFrom = NumTablesDeletedFrom + (ROW_COUNT() > 0);
    END IF;
END//

-- The names of the tables that TablesToCheck names (1 membership, 2 roles, 4 profile, 8 page
-- settings, 16 web events) and that hold rows.
CREATE PROCEDURE aspnet_AnyDataInTables(TablesToCheck INT)
BEGIN
    SELECT 'aspnet_Membership' AS TableName FROM DUAL WHERE (TablesToCheck & 1) <> 0 AND EXISTS (SELECT 1 FROM aspnet_Membership)
    UNION ALL
    SELECT 'aspnet_Roles' FROM DUAL WHERE (TablesToCheck & 2) <> 0 AND EXISTS (SELECT 1 FROM aspnet_Roles)
    UNION ALL
    SELECT 'aspnet_Profile' FROM DUAL WHERE (TablesToCheck & 4) <> 0 AND EXISTS (SELECT 1 FROM aspnet_Profile)
    UNION ALL
    SELECT 'aspnet_PersonalizationAllUsers' FROM DUAL WHERE (TablesToCheck & 8) <> 0 AND EXISTS (SELECT 1 FROM aspnet_PersonalizationAllUsers)
    UNION ALL
    SELECT 'aspnet_PersonalizationPerUser' FROM DUAL WHERE (TablesToCheck & 8) <> 0 AND EXISTS (SELECT 1 FROM aspnet_PersonalizationPerUser)
    UNION ALL
    SELECT 'aspnet_WebEvent_Events' FROM DUAL WHERE (TablesToCheck & 16) <> 0 AND EXISTS (SELECT 1 FROM aspnet_WebEvent_Events);
END//

-- Membership.

-- Adds a membership user (and the application and user where they are new); UniqueEmail 1 refuses
-- an e-mail address that another user of the application has.
CREATE PROCEDURE aspnet_Membership_CreateUser(ApplicationName VARCHAR(256), UserName VARCHAR(256), `Password` VARCHAR(128),
    PasswordSalt VARCHAR(128), Email VARCHAR(256), PasswordQuestion VARCHAR(256), PasswordAnswer VARCHAR(128),
    IsApproved BOOLEAN, CurrentTimeUtc DATETIME, CreateDate DATETIME, UniqueEmail INT, PasswordFormat INT, OUT UserId CHAR(36))
BEGIN
    DECLARE app CHAR(36);
    CALL aspnet_Applications_CreateApplication(ApplicationName, app);
    IF UniqueEmail = 1 AND EXISTS (SELECT 1 FROM aspnet_MembershipUsers v WHERE v.ApplicationName = ApplicationName AND v.Email = Email) THEN
        SIGNAL SQLSTATE '45000' SET MESSAGE_TEXT = 'The e-mail address is already in use.';
    END IF;
    IF EXISTS (SELECT 1 FROM aspnet_MembershipUsers v WHERE v.ApplicationName = ApplicationName AND v.UserName = UserName) THEN
        SIGNAL SQLSTATE '45000' SET MESSAGE_TEXT = 'The user name is already in use.';
    END IF;
    SET UserId = aspnet_UserIdOf(ApplicationName, UserName);
    IF UserId IS NULL THEN
        CALL aspnet_Users_CreateUser(app, UserName, FALSE, CreateDate, UserId);
    END IF;
    INSERT INTO aspnet_Membership (UserId, `Password`, PasswordFormat, PasswordSalt, Email, PasswordQuestion, PasswordAnswer,
        IsApproved, CreateDate, LastLoginDate, LastPasswordChangedDate)
        VALUES (UserId, `Password`, PasswordFormat, PasswordSalt, Email, PasswordQuestion, PasswordAnswer,
        IsApproved, CreateDate, CreateDate, CreateDate);
END//

CREATE PROCEDURE aspnet_Membership_GetUserByName(ApplicationName VARCHAR(256), UserName VARCHAR(256), CurrentTimeUtc DATETIME,
    UpdateLastActivity BOOLEAN)
BEGIN
    IF UpdateLastActivity THEN
        UPDATE aspnet_Users u SET u.LastActivityDate = CurrentTimeUtc WHERE u.UserId = aspnet_UserIdOf(ApplicationName, UserName);
    END IF;
    SELECT * FROM aspnet_MembershipUsers v WHERE v.ApplicationName = ApplicationName AND v.UserName = UserName;
END//

CREATE PROCEDURE aspnet_Membership_GetUserByUserId(UserId CHAR(36), CurrentTimeUtc DATETIME, UpdateLastActivity BOOLEAN)
BEGIN
    IF UpdateLastActivity THEN
        UPDATE aspnet_Users u SET u.LastActivityDate = CurrentTimeUtc WHERE u.UserId = UserId;
    END IF;
    SELECT * FROM aspnet_MembershipUsers v WHERE v.UserId = UserId;
END//

CREATE PROCEDURE aspnet_Membership_GetUserByEmail(ApplicationName VARCHAR(256), Email VARCHAR(256))
BEGIN
    SELECT v.UserName FROM aspnet_MembershipUsers v WHERE v.ApplicationName = ApplicationName AND v.Email <=> Email ORDER BY v.UserName;
END//

-- The stored password and its format, when the answer matches (or none is given) and the user is not
-- locked out. A wrong answer counts as a failed attempt, and MaxInvalidPasswordAttempts of them lock
-- the user out.
CREATE PROCEDURE aspnet_Membership_GetPassword(ApplicationName VARCHAR(256), UserName VARCHAR(256), MaxInvalidPasswordAttempts INT,
    PasswordAttemptWindow INT, CurrentTimeUtc DATETIME, PasswordAnswer VARCHAR(128))
BEGIN
    DECLARE id CHAR(36) DEFAULT aspnet_MemberIdOf(ApplicationName, UserName);
    IF PasswordAnswer IS NOT NULL AND NOT EXISTS (SELECT 1 FROM aspnet_Membership m WHERE m.UserId = id AND m.PasswordAnswer <=> PasswordAnswer) THEN
        UPDATE aspnet_Membership m SET m.FailedPasswordAnswerAttemptCount = m.FailedPasswordAnswerAttemptCount + 1 WHERE m.UserId = id;
        UPDATE aspnet_Membership m SET m.IsLockedOut = TRUE, m.LastLockoutDate = CurrentTimeUtc
            WHERE m.UserId = id AND m.FailedPasswordAnswerAttemptCount >= MaxInvalidPasswordAttempts;
        SIGNAL SQLSTATE '45000' SET MESSAGE_TEXT = 'The password answer is wrong.';
    END IF;
    UPDATE aspnet_Membership m SET m.FailedPasswordAnswerAttemptCount = 0 WHERE m.UserId = id;
    SELECT m.`Password`, m.PasswordFormat FROM aspnet_Membership m WHERE m.UserId = id AND NOT m.IsLockedOut;
END//

-- What a password check needs; the login and activity dates move to CurrentTimeUtc when asked.
CREATE PROCEDURE aspnet_Membership_GetPasswordWithFormat(ApplicationName VARCHAR(256), UserName VARCHAR(256),
    UpdateLastLoginActivityDate BOOLEAN, CurrentTimeUtc DATETIME)
BEGIN
    DECLARE id CHAR(36) DEFAULT aspnet_UserIdOf(ApplicationName, UserName);
    IF UpdateLastLoginActivityDate THEN
        UPDATE aspnet_Membership m JOIN aspnet_Users u ON u.UserId = m.UserId
            SET m.LastLoginDate = CurrentTimeUtc, u.LastActivityDate = CurrentTimeUtc WHERE m.UserId = id AND NOT m.IsLockedOut;
    END IF;
    SELECT m.`Password`, m.PasswordFormat, m.PasswordSalt, m.FailedPasswordAttemptCount, m.FailedPasswordAnswerAttemptCount,
        m.IsApproved, m.IsLockedOut, m.LastLoginDate, u.LastActivityDate
    FROM aspnet_Membership m JOIN aspnet_Users u ON u.UserId = m.UserId WHERE m.UserId = id;
END//

CREATE PROCEDURE aspnet_Membership_SetPassword(ApplicationName VARCHAR(256), UserName VARCHAR(256), NewPassword VARCHAR(128),
    PasswordSalt VARCHAR(128), CurrentTimeUtc DATETIME, PasswordFormat INT)
BEGIN
    UPDATE aspnet_Membership m SET m.`Password` = NewPassword, m.PasswordSalt = PasswordSalt, m.PasswordFormat = PasswordFormat,
        m.LastPasswordChangedDate = CurrentTimeUtc WHERE m.UserId = aspnet_MemberIdOf(ApplicationName, UserName);
END//

-- Sets the new password when the answer matches (or none is given) and the user is not locked out;
-- a wrong answer counts as GetPassword counts it.
CREATE PROCEDURE aspnet_Membership_ResetPassword(ApplicationName VARCHAR(256), UserName VARCHAR(256), NewPassword VARCHAR(128),
    MaxInvalidPasswordAttempts INT, PasswordAttemptWindow INT, PasswordSalt VARCHAR(128), CurrentTimeUtc DATETIME,
    PasswordFormat INT, PasswordAnswer VARCHAR(128))
BEGIN
    DECLARE id CHAR(36) DEFAULT aspnet_MemberIdOf(ApplicationName, UserName);
    IF EXISTS (SELECT 1 FROM aspnet_Membership m WHERE m.UserId = id AND m.IsLockedOut) THEN
        SIGNAL SQLSTATE '45000' SET MESSAGE_TEXT = 'The user is locked out.';
    END IF;
    IF PasswordAnswer IS NOT NULL AND NOT EXISTS (SELECT 1 FROM aspnet_Membership m WHERE m.UserId = id AND m.PasswordAnswer <=> PasswordAnswer) THEN
        UPDATE aspnet_Membership m SET m.FailedPasswordAnswerAttemptCount = m.FailedPasswordAnswerAttemptCount + 1 WHERE m.UserId = id;
        UPDATE aspnet_Membership m SET m.IsLockedOut = TRUE, m.LastLockoutDate = CurrentTimeUtc
            WHERE m.UserId = id AND m.FailedPasswordAnswerAttemptCount >= MaxInvalidPasswordAttempts;
        SIGNAL SQLSTATE '45000' SET MESSAGE_TEXT = 'The password answer is wrong.';
    END IF;
    UPDATE aspnet_Membership m SET m.`Password` = NewPassword, m.PasswordSalt = PasswordSalt, m.PasswordFormat = PasswordFormat,
        m.LastPasswordChangedDate = CurrentTimeUtc, m.FailedPasswordAnswerAttemptCount = 0 WHERE m.UserId = id;
END//

CREATE PROCEDURE aspnet_Membership_UpdateUser(ApplicationName VARCHAR(256), UserName VARCHAR(256), Email VARCHAR(256),
    Comment TEXT, IsApproved BOOLEAN, LastLoginDate DATETIME, LastActivityDate DATETIME, UniqueEmail INT, CurrentTimeUtc DATETIME)
BEGIN
    DECLARE id CHAR(36) DEFAULT aspnet_MemberIdOf(ApplicationName, UserName);
    IF UniqueEmail = 1 AND EXISTS (SELECT 1 FROM aspnet_MembershipUsers v
        WHERE v.ApplicationName = ApplicationName AND v.Email = Email AND v.UserId <> id) THEN
        SIGNAL SQLSTATE '45000' SET MESSAGE_TEXT = 'The e-mail address is already in use.';
    END IF;
    UPDATE aspnet_Membership m JOIN aspnet_Users u ON u.UserId = m.UserId
        SET m.Email = Email, m.Comment = Comment, m.IsApproved = IsApproved, m.LastLoginDate = LastLoginDate,
        u.LastActivityDate = LastActivityDate WHERE m.UserId = id;
END//

-- Records a password check: a correct one clears the failed count and, when asked, moves the login
-- and activity dates; a wrong one counts, and MaxInvalidPasswordAttempts of them lock the user out.
CREATE PROCEDURE aspnet_Membership_UpdateUserInfo(ApplicationName VARCHAR(256), UserName VARCHAR(256), IsPasswordCorrect BOOLEAN,
    UpdateLastLoginActivityDate BOOLEAN, MaxInvalidPasswordAttempts INT, PasswordAttemptWindow INT, CurrentTimeUtc DATETIME,
    LastLoginDate DATETIME, LastActivityDate DATETIME)
BEGIN
    DECLARE id CHAR(36) DEFAULT aspnet_MemberIdOf(ApplicationName, UserName);
    IF IsPasswordCorrect THEN
        UPDATE aspnet_Membership m SET m.FailedPasswordAttemptCount = 0 WHERE m.UserId = id;
        IF UpdateLastLoginActivityDate THEN
            UPDATE aspnet_Membership m JOIN aspnet_Users u ON u.UserId = m.UserId
                SET m.LastLoginDate = LastLoginDate, u.LastActivityDate = LastActivityDate WHERE m.UserId = id;
        END IF;
    ELSE
        UPDATE aspnet_Membership m SET m.FailedPasswordAttemptCount = m.FailedPasswordAttemptCount + 1 WHERE m.UserId = id;
        UPDATE aspnet_Membership m SET m.IsLockedOut = TRUE, m.LastLockoutDate = CurrentTimeUtc
            WHERE m.UserId = id AND m.FailedPasswordAttemptCount >= MaxInvalidPasswordAttempts;
    END IF;
END//

CREATE PROCEDURE aspnet_Membership_UnlockUser(ApplicationName VARCHAR(256), UserName VARCHAR(256))
BEGIN
    UPDATE aspnet_Membership m SET m.IsLockedOut = FALSE, m.FailedPasswordAttemptCount = 0, m.FailedPasswordAnswerAttemptCount = 0
        WHERE m.UserId = aspnet_MemberIdOf(ApplicationName, UserName);
END//

CREATE PROCEDURE aspnet_Membership_ChangePasswordQuestionAndAnswer(ApplicationName VARCHAR(256), UserName VARCHAR(256),
    NewPasswordQuestion VARCHAR(256), NewPasswordAnswer VARCHAR(128))
BEGIN
    UPDATE aspnet_Membership m SET m.PasswordQuestion = NewPasswordQuestion, m.PasswordAnswer = NewPasswordAnswer
        WHERE m.UserId = aspnet_MemberIdOf(ApplicationName, UserName);
END//

-- The number of the application's users active in the last MinutesSinceLastInActive minutes.
CREATE PROCEDURE aspnet_Membership_GetNumberOfUsersOnline(ApplicationName VARCHAR(256), MinutesSinceLastInActive INT,
    CurrentTimeUtc DATETIME)
BEGIN
    SELECT COUNT(*) AS UsersOnline FROM aspnet_MembershipUsers v
    WHERE v.ApplicationName = ApplicationName AND v.LastActivityDate > CurrentTimeUtc - INTERVAL MinutesSinceLastInActive MINUTE;
END//

-- One page (PageIndex counts from 0) of the application's membership users, by name.
CREATE PROCEDURE aspnet_Membership_GetAllUsers(ApplicationName VARCHAR(256), PageIndex INT, PageSize INT)
BEGIN
    DECLARE skip INT DEFAULT PageIndex * PageSize;
    SELECT * FROM aspnet_MembershipUsers v WHERE v.ApplicationName = ApplicationName ORDER BY v.UserName LIMIT skip, PageSize;
END//

CREATE PROCEDURE aspnet_Membership_FindUsersByName(ApplicationName VARCHAR(256), UserNameToMatch VARCHAR(256), PageIndex INT, PageSize INT)
BEGIN
    DECLARE skip INT DEFAULT PageIndex * PageSize;
    SELECT * FROM aspnet_MembershipUsers v WHERE v.ApplicationName = ApplicationName AND v.UserName LIKE UserNameToMatch
    ORDER BY v.UserName LIMIT skip, PageSize;
END//

CREATE PROCEDURE aspnet_Membership_FindUsersByEmail(ApplicationName VARCHAR(256), EmailToMatch VARCHAR(256), PageIndex INT, PageSize INT)
BEGIN
    DECLARE skip INT DEFAULT PageIndex * PageSize;
    SELECT * FROM aspnet_MembershipUsers v WHERE v.ApplicationName = ApplicationName
        AND (v.Email LIKE EmailToMatch OR EmailToMatch IS NULL AND v.Email IS NULL)
    ORDER BY v.UserName LIMIT skip, PageSize;
END//

-- Roles.

CREATE PROCEDURE aspnet_Roles_CreateRole(ApplicationName VARCHAR(256), RoleName VARCHAR(256))
BEGIN
    DECLARE app CHAR(36);
    CALL aspnet_Applications_CreateApplication(ApplicationName, app);
    IF aspnet_RoleIdOf(ApplicationName, RoleName) IS NOT NULL THEN
        SIGNAL SQLSTATE '45000' SET MESSAGE_TEXT = 'The role already exists.';
    END IF;
    INSERT INTO aspnet_Roles (RoleId, ApplicationId, RoleName) VALUES (UUID(), app, RoleName);
END//

-- Deletes the role and its members' places in it; with DeleteOnlyIfRoleIsEmpty, only a role with no members.
CREATE PROCEDURE aspnet_Roles_DeleteRole(ApplicationName VARCHAR(256), RoleName VARCHAR(256), DeleteOnlyIfRoleIsEmpty BOOLEAN)
BEGIN
    DECLARE id CHAR(36) DEFAULT aspnet_RoleIdOf(ApplicationName, RoleName);
    IF id IS NULL THEN
        SIGNAL SQLSTATE '45000' SET MESSAGE_TEXT = 'The role was not found.';
    END IF;
    IF DeleteOnlyIfRoleIsEmpty AND EXISTS (SELECT 1 FROM aspnet_UsersInRoles ur WHERE ur.RoleId = id) THEN
        SIGNAL SQLSTATE '45000' SET MESSAGE_TEXT = 'The role has members.';
    END IF;
    DELETE FROM aspnet_UsersInRoles WHERE aspnet_UsersInRoles.RoleId = id;
    DELETE FROM aspnet_Roles WHERE aspnet_Roles.RoleId = id;
END//

CREATE PROCEDURE aspnet_Roles_RoleExists(ApplicationName VARCHAR(256), RoleName VARCHAR(256))
BEGIN
    SELECT aspnet_RoleIdOf(ApplicationName, RoleName) IS NOT NULL AS RoleExists;
END//

CREATE PROCEDURE aspnet_Roles_GetAllRoles(ApplicationName VARCHAR(256))
BEGIN
    SELECT r.RoleName FROM aspnet_Roles r JOIN aspnet_Applications a ON a.ApplicationId = r.ApplicationId
    WHERE a.ApplicationName = ApplicationName ORDER BY r.RoleName;
END//

-- Users in roles. UserNames and RoleNames are comma-separated lists.

-- Puts every listed user in every listed role. Every role must exist; a user that does not exist yet
-- is created, active at CurrentTimeUtc.
CREATE PROCEDURE aspnet_UsersInRoles_AddUsersToRoles(ApplicationName VARCHAR(256), UserNames TEXT, RoleNames TEXT, CurrentTimeUtc DATETIME)
BEGIN
    DECLARE app CHAR(36);
    CALL aspnet_Applications_CreateApplication(ApplicationName, app);
    CALL aspnet_SplitNames(1, UserNames);
    CALL aspnet_SplitNames(2, RoleNames);
    IF EXISTS (SELECT 1 FROM aspnet_NameList n WHERE n.ListNo = 2 AND aspnet_RoleIdOf(ApplicationName, n.Name) IS NULL) THEN
        SIGNAL SQLSTATE '45000' SET MESSAGE_TEXT = 'The role was not found.';
    END IF;
    INSERT INTO aspnet_Users (UserId, ApplicationId, UserName, IsAnonymous, LastActivityDate)
        SELECT UUID(), app, n.Name, FALSE, CurrentTimeUtc FROM aspnet_NameList n
        WHERE n.ListNo = 1 AND aspnet_UserIdOf(ApplicationName, n.Name) IS NULL;
    INSERT INTO aspnet_UsersInRoles (UserId, RoleId)
        SELECT DISTINCT aspnet_UserIdOf(ApplicationName, un.Name), aspnet_RoleIdOf(ApplicationName, rn.Name)
        FROM aspnet_NameList un JOIN aspnet_NameList rn ON un.ListNo = 1 AND rn.ListNo = 2
        WHERE NOT EXISTS (SELECT 1 FROM aspnet_UsersInRoles ur
            WHERE ur.UserId = aspnet_UserIdOf(ApplicationName, un.Name) AND ur.RoleId = aspnet_RoleIdOf(ApplicationName, rn.Name));
END//

-- Takes every listed user out of every listed role; every user and role must exist.
CREATE PROCEDURE aspnet_UsersInRoles_RemoveUsersFromRoles(ApplicationName VARCHAR(256), UserNames TEXT, RoleNames TEXT)
BEGIN
    CALL aspnet_SplitNames(1, UserNames);
    CALL aspnet_SplitNames(2, RoleNames);
    IF EXISTS (SELECT 1 FROM aspnet_NameList n WHERE n.ListNo = 1 AND aspnet_UserIdOf(ApplicationName, n.Name) IS NULL) THEN
        SIGNAL SQLSTATE '45000' SET MESSAGE_TEXT = 'The user was not found.';
    END IF;
    IF EXISTS (SELECT 1 FROM aspnet_NameList n WHERE n.ListNo = 2 AND aspnet_RoleIdOf(ApplicationName, n.Name) IS NULL) THEN
        SIGNAL SQLSTATE '45000' SET MESSAGE_TEXT = 'The role was not found.';
    END IF;
    DELETE ur FROM aspnet_UsersInRoles ur
        JOIN aspnet_NameList un ON un.ListNo = 1 AND ur.UserId = aspnet_UserIdOf(ApplicationName, un.Name)
        JOIN aspnet_NameList rn ON rn.ListNo = 2 AND ur.RoleId = aspnet_RoleIdOf(ApplicationName, rn.Name);
END//

CREATE PROCEDURE aspnet_UsersInRoles_IsUserInRole(ApplicationName VARCHAR(256), UserName VARCHAR(256), RoleName VARCHAR(256))
BEGIN
    SELECT EXISTS (SELECT 1 FROM aspnet_UsersInRoles ur WHERE ur.UserId = aspnet_UserIdOf(ApplicationName, UserName)
        AND ur.RoleId = aspnet_RoleIdOf(ApplicationName, RoleName)) AS IsUserInRole;
END//

CREATE PROCEDURE aspnet_UsersInRoles_GetRolesForUser(ApplicationName VARCHAR(256), UserName VARCHAR(256))
BEGIN
    SELECT r.RoleName FROM aspnet_UsersInRoles ur JOIN aspnet_Roles r ON r.RoleId = ur.RoleId
    WHERE ur.UserId = aspnet_UserIdOf(ApplicationName, UserName) ORDER BY r.RoleName;
END//

CREATE PROCEDURE aspnet_UsersInRoles_GetUsersInRoles(ApplicationName VARCHAR(256), RoleName VARCHAR(256))
BEGIN
    SELECT u.UserName FROM aspnet_UsersInRoles ur JOIN aspnet_Users u ON u.UserId = ur.UserId
    WHERE ur.RoleId = aspnet_RoleIdOf(ApplicationName, RoleName) ORDER BY u.UserName;
END//

CREATE PROCEDURE aspnet_UsersInRoles_FindUsersInRole(ApplicationName VARCHAR(256), RoleName VARCHAR(256), UserNameToMatch VARCHAR(256))
BEGIN
    SELECT u.UserName FROM aspnet_UsersInRoles ur JOIN aspnet_Users u ON u.UserId = ur.UserId
    WHERE ur.RoleId = aspnet_RoleIdOf(ApplicationName, RoleName) AND u.UserName LIKE UserNameToMatch ORDER BY u.UserName;
END//

-- The user's id, creating the user (and the application) on first use; the user is active at ActiveAt.
CREATE PROCEDURE aspnet_TouchUser(AppName VARCHAR(256), Name VARCHAR(256), IsAnonymous BOOLEAN, ActiveAt DATETIME, OUT UserId CHAR(36))
BEGIN
    DECLARE app CHAR(36);
    CALL aspnet_Applications_CreateApplication(AppName, app);
    SET UserId = aspnet_UserIdOf(AppName, Name);
    IF UserId IS NULL THEN
        CALL aspnet_Users_CreateUser(app, Name, IsAnonymous, ActiveAt, UserId);
    END IF;
    UPDATE aspnet_Users u SET u.LastActivityDate = ActiveAt WHERE u.UserId = UserId;
END//

-- Profile. ProfileAuthOptions: 0 all profiles, 1 anonymous users' only, 2 authenticated users' only.

CREATE FUNCTION aspnet_ProfileMatches(ProfileAuthOptions INT, IsAnonymous BOOLEAN) RETURNS BOOLEAN DETERMINISTIC
    RETURN ProfileAuthOptions = 0 OR ProfileAuthOptions = 1 AND IsAnonymous OR ProfileAuthOptions = 2 AND NOT IsAnonymous//

-- Stores the user's property names and values (creating the user on first use), updated at CurrentTimeUtc.
CREATE PROCEDURE aspnet_Profile_SetProperties(ApplicationName VARCHAR(256), PropertyNames LONGTEXT, PropertyValuesString LONGTEXT,
    PropertyValuesBinary LONGBLOB, UserName VARCHAR(256), IsUserAnonymous BOOLEAN, CurrentTimeUtc DATETIME)
BEGIN
    DECLARE id CHAR(36);
    CALL aspnet_TouchUser(ApplicationName, UserName, IsUserAnonymous, CurrentTimeUtc, id);
    REPLACE INTO aspnet_Profile (UserId, PropertyNames, PropertyValuesString, PropertyValuesBinary, LastUpdatedDate)
        VALUES (id, PropertyNames, PropertyValuesString, PropertyValuesBinary, CurrentTimeUtc);
END//

-- The user's stored properties (no row when there is no profile); the user is active at CurrentTimeUtc.
CREATE PROCEDURE aspnet_Profile_GetProperties(ApplicationName VARCHAR(256), UserName VARCHAR(256), CurrentTimeUtc DATETIME)
BEGIN
    DECLARE id CHAR(36) DEFAULT aspnet_UserIdOf(ApplicationName, UserName);
    UPDATE aspnet_Users u SET u.LastActivityDate = CurrentTimeUtc WHERE u.UserId = id;
    SELECT p.PropertyNames, p.PropertyValuesString, p.PropertyValuesBinary FROM aspnet_Profile p WHERE p.UserId = id;
END//

-- One page (PageIndex counts from 0) of the profiles whose users match the name (all when NULL) and
-- were last active at or before InactiveSinceDate (any time when NULL), by user name.
CREATE PROCEDURE aspnet_Profile_GetProfiles(ApplicationName VARCHAR(256), ProfileAuthOptions INT, PageIndex INT, PageSize INT,
    UserNameToMatch VARCHAR(256), InactiveSinceDate DATETIME)
BEGIN
    DECLARE skip INT DEFAULT PageIndex * PageSize;
    SELECT p.UserName, p.IsAnonymous, p.LastActivityDate, p.LastUpdatedDate FROM aspnet_Profiles p
    WHERE p.ApplicationName = ApplicationName AND aspnet_ProfileMatches(ProfileAuthOptions, p.IsAnonymous)
        AND (UserNameToMatch IS NULL OR p.UserName LIKE UserNameToMatch)
        AND (InactiveSinceDate IS NULL OR p.LastActivityDate <= InactiveSinceDate)
    ORDER BY p.UserName LIMIT skip, PageSize;
END//

-- The number of matching profiles whose users were last active at or before InactiveSinceDate.
CREATE PROCEDURE aspnet_Profile_GetNumberOfInactiveProfiles(ApplicationName VARCHAR(256), ProfileAuthOptions INT, InactiveSinceDate DATETIME)
BEGIN
    SELECT COUNT(*) AS InactiveProfiles FROM aspnet_Profiles p
    WHERE p.ApplicationName = ApplicationName AND aspnet_ProfileMatches(ProfileAuthOptions, p.IsAnonymous)
        AND p.LastActivityDate <= InactiveSinceDate;
END//

-- Deletes the profiles that GetNumberOfInactiveProfiles counts and returns how many it deleted.
CREATE PROCEDURE aspnet_Profile_DeleteInactiveProfiles(ApplicationName VARCHAR(256), ProfileAuthOptions INT, InactiveSinceDate DATETIME)
BEGIN
    DELETE FROM aspnet_Profile WHERE aspnet_Profile.UserId IN (SELECT p.UserId FROM aspnet_Profiles p
        WHERE p.ApplicationName = ApplicationName AND aspnet_ProfileMatches(ProfileAuthOptions, p.IsAnonymous)
        AND p.LastActivityDate <= InactiveSinceDate);
    SELECT ROW_COUNT() AS ProfilesDeleted;
END//

-- Deletes the profiles of the users in the comma-separated list and returns how many it deleted.
CREATE PROCEDURE aspnet_Profile_DeleteProfiles(ApplicationName VARCHAR(256), UserNames TEXT)
BEGIN
    CALL aspnet_SplitNames(1, UserNames);
    DELETE FROM aspnet_Profile WHERE aspnet_Profile.UserId IN (SELECT aspnet_UserIdOf(ApplicationName, n.Name)
        FROM aspnet_NameList n WHERE n.ListNo = 1);
    SELECT ROW_COUNT() AS ProfilesDeleted;
END//

-- Personalization: page settings of one user, or shared by all users, at a path of an application.

-- The application's id, or NULL when there is no such application.
CREATE PROCEDURE aspnet_Personalization_GetApplicationId(ApplicationName VARCHAR(256), OUT ApplicationId CHAR(36))
BEGIN
    SET ApplicationId = (SELECT a.ApplicationId FROM aspnet_Applications a WHERE a.ApplicationName = ApplicationName);
END//

-- Returns the path's id, creating the path on first use.
CREATE PROCEDURE aspnet_Paths_CreatePath(ApplicationId CHAR(36), Path VARCHAR(256), OUT PathId CHAR(36))
BEGIN
    SET PathId = (SELECT p.PathId FROM aspnet_Paths p WHERE p.ApplicationId = ApplicationId AND p.Path = Path);
    IF PathId IS NULL THEN
        SET PathId = UUID();
        INSERT INTO aspnet_Paths (PathId, ApplicationId, Path) VALUES (PathId, ApplicationId, Path);
    END IF;
END//

CREATE FUNCTION aspnet_PathIdOf(AppName VARCHAR(256), PathName VARCHAR(256)) RETURNS CHAR(36) READS SQL DATA
    RETURN (SELECT p.PathId FROM aspnet_Paths p JOIN aspnet_Applications a ON a.ApplicationId = p.ApplicationId
            WHERE a.ApplicationName = AppName AND p.Path = PathName)//

-- The user's settings at the path (no row when there are none); the user is active at CurrentTimeUtc.
CREATE PROCEDURE aspnet_PersonalizationPerUser_GetPageSettings(ApplicationName VARCHAR(256), UserName VARCHAR(256), Path VARCHAR(256),
    CurrentTimeUtc DATETIME)
BEGIN
    DECLARE id CHAR(36) DEFAULT aspnet_UserIdOf(ApplicationName, UserName);
    UPDATE aspnet_Users u SET u.LastActivityDate = CurrentTimeUtc WHERE u.UserId = id;
    SELECT s.PageSettings FROM aspnet_PersonalizationPerUser s WHERE s.UserId = id AND s.PathId = aspnet_PathIdOf(ApplicationName, Path);
END//

CREATE PROCEDURE aspnet_PersonalizationPerUser_ResetPageSettings(ApplicationName VARCHAR(256), UserName VARCHAR(256), Path VARCHAR(256),
    CurrentTimeUtc DATETIME)
BEGIN
    DECLARE id CHAR(36) DEFAULT aspnet_UserIdOf(ApplicationName, UserName);
    UPDATE aspnet_Users u SET u.LastActivityDate = CurrentTimeUtc WHERE u.UserId = id;
    DELETE FROM aspnet_PersonalizationPerUser WHERE aspnet_PersonalizationPerUser.UserId = id
        AND aspnet_PersonalizationPerUser.PathId = aspnet_PathIdOf(ApplicationName, Path);
END//

-- Stores the user's settings at the path, creating the application, path and user on first use.
CREATE PROCEDURE aspnet_PersonalizationPerUser_SetPageSettings(ApplicationName VARCHAR(256), UserName VARCHAR(256), Path VARCHAR(256),
    PageSettings LONGBLOB, CurrentTimeUtc DATETIME)
BEGIN
    DECLARE id CHAR(36);
    DECLARE app CHAR(36);
    DECLARE pathId CHAR(36);
    CALL aspnet_TouchUser(ApplicationName, UserName, FALSE, CurrentTimeUtc, id);
    CALL aspnet_Applications_CreateApplication(ApplicationName, app);
    CALL aspnet_Paths_CreatePath(app, Path, pathId);
    REPLACE INTO aspnet_PersonalizationPerUser (PathId, UserId, PageSettings, LastUpdatedDate) VALUES (pathId, id, PageSettings, CurrentTimeUtc);
END//

CREATE PROCEDURE aspnet_PersonalizationAllUsers_GetPageSettings(ApplicationName VARCHAR(256), Path VARCHAR(256))
BEGIN
    SELECT s.PageSettings FROM aspnet_PersonalizationAllUsers s WHERE s.PathId = aspnet_PathIdOf(ApplicationName, Path);
END//

CREATE PROCEDURE aspnet_PersonalizationAllUsers_ResetPageSettings(ApplicationName VARCHAR(256), Path VARCHAR(256))
BEGIN
    DELETE FROM aspnet_PersonalizationAllUsers WHERE aspnet_PersonalizationAllUsers.PathId = aspnet_PathIdOf(ApplicationName, Path);
END//

-- Stores the settings shared at the path, creating the application and path on first use.
CREATE PROCEDURE aspnet_PersonalizationAllUsers_SetPageSettings(ApplicationName VARCHAR(256), Path VARCHAR(256), PageSettings LONGBLOB,
    CurrentTimeUtc DATETIME)
BEGIN
    DECLARE app CHAR(36);
    DECLARE pathId CHAR(36);
    CALL aspnet_Applications_CreateApplication(ApplicationName, app);
    CALL aspnet_Paths_CreatePath(app, Path, pathId);
    REPLACE INTO aspnet_PersonalizationAllUsers (PathId, PageSettings, LastUpdatedDate) VALUES (pathId, PageSettings, CurrentTimeUtc);
END//

-- Administration. AllUsersScope picks the shared settings (TRUE) or the per-user ones (FALSE). Path and
-- UserName are patterns, and InactiveSinceDate a latest activity date; NULL matches any.

-- One page (PageIndex counts from 0) of the settings found, by path and user name.
CREATE PROCEDURE aspnet_PersonalizationAdministration_FindState(AllUsersScope BOOLEAN, ApplicationName VARCHAR(256), PageIndex INT,
    PageSize INT, Path VARCHAR(256), UserName VARCHAR(256), InactiveSinceDate DATETIME)
BEGIN
    DECLARE skip INT DEFAULT PageIndex * PageSize;
    IF AllUsersScope THEN
        SELECT s.Path, s.LastUpdatedDate, LENGTH(s.PageSettings) AS Size FROM aspnet_SharedState s
        WHERE s.ApplicationName = ApplicationName AND (Path IS NULL OR s.Path LIKE Path)
        ORDER BY s.Path LIMIT skip, PageSize;
    ELSE
        SELECT s.Path, s.UserName, s.LastActivityDate, s.LastUpdatedDate, LENGTH(s.PageSettings) AS Size FROM aspnet_UserState s
        WHERE s.ApplicationName = ApplicationName AND (Path IS NULL OR s.Path LIKE Path)
            AND (UserName IS NULL OR s.UserName LIKE UserName) AND (InactiveSinceDate IS NULL OR s.LastActivityDate <= InactiveSinceDate)
        ORDER BY s.Path, s.UserName LIMIT skip, PageSize;
    END IF;
END//

-- Count is the number of settings that FindState finds.
CREATE PROCEDURE aspnet_PersonalizationAdministration_GetCountOfState(OUT `Count` INT, AllUsersScope BOOLEAN, ApplicationName VARCHAR(256),
    Path VARCHAR(256), UserName VARCHAR(256), InactiveSinceDate DATETIME)
BEGIN
    IF AllUsersScope THEN
        SET `Count` = (SELECT COUNT(*) FROM aspnet_SharedState s WHERE s.ApplicationName = ApplicationName AND (Path IS NULL OR s.Path LIKE Path));
    ELSE
        SET `Count` = (SELECT COUNT(*) FROM aspnet_UserState s WHERE s.ApplicationName = ApplicationName AND (Path IS NULL OR s.Path LIKE Path)
            AND (UserName IS NULL OR s.UserName LIKE UserName) AND (InactiveSinceDate IS NULL OR s.LastActivityDate <= InactiveSinceDate));
    END IF;
END//

-- Deletes every shared or every per-user setting of the application; Count is how many.
CREATE PROCEDURE aspnet_PersonalizationAdministration_DeleteAllState(AllUsersScope BOOLEAN, ApplicationName VARCHAR(256), OUT `Count` INT)
BEGIN
    IF AllUsersScope THEN
        DELETE FROM aspnet_PersonalizationAllUsers WHERE aspnet_PersonalizationAllUsers.PathId IN
            (SELECT s.PathId FROM aspnet_SharedState s WHERE s.ApplicationName = ApplicationName);
    ELSE
        DELETE FROM aspnet_PersonalizationPerUser WHERE aspnet_PersonalizationPerUser.PathId IN
            (SELECT s.PathId FROM aspnet_UserState s WHERE s.ApplicationName = ApplicationName);
    END IF;
    SET `Count` = ROW_COUNT();
END//

-- Deletes the settings shared at the path; Count is how many (0 or 1).
CREATE PROCEDURE aspnet_PersonalizationAdministration_ResetSharedState(OUT `Count` INT, ApplicationName VARCHAR(256), Path VARCHAR(256))
BEGIN
    DELETE FROM aspnet_PersonalizationAllUsers WHERE aspnet_PersonalizationAllUsers.PathId = aspnet_PathIdOf(ApplicationName, Path);
    SET `Count` = ROW_COUNT();
END//

-- Deletes the per-user settings of that user at that path, last active at or before InactiveSinceDate
-- (NULL matches any); Count is how many.
CREATE PROCEDURE aspnet_PersonalizationAdministration_ResetUserState(OUT `Count` INT, ApplicationName VARCHAR(256), InactiveSinceDate DATETIME,
    UserName VARCHAR(256), Path VARCHAR(256))
BEGIN
    DELETE s FROM aspnet_PersonalizationPerUser s JOIN aspnet_UserState v ON v.PathId = s.PathId AND v.UserId = s.UserId
    WHERE v.ApplicationName = ApplicationName AND (UserName IS NULL OR v.UserName = UserName) AND (Path IS NULL OR v.Path = Path)
        AND (InactiveSinceDate IS NULL OR v.LastActivityDate <= InactiveSinceDate);
    SET `Count` = ROW_COUNT();
END//

-- Web events: health monitoring stores each event as it is given.
CREATE PROCEDURE aspnet_WebEvent_LogEvent(EventId CHAR(32), EventTimeUtc DATETIME, EventTime DATETIME, EventType VARCHAR(256),
    EventSequence DECIMAL(19, 0), EventOccurrence DECIMAL(19, 0), EventCode INT, EventDetailCode INT, Message VARCHAR(1024),
    ApplicationPath VARCHAR(256), ApplicationVirtualPath VARCHAR(256), MachineName VARCHAR(256), RequestUrl VARCHAR(1024),
    ExceptionType VARCHAR(256), Details LONGTEXT)
BEGIN
    INSERT INTO aspnet_WebEvent_Events (EventId, EventTimeUtc, EventTime, EventType, EventSequence, EventOccurrence, EventCode,
        EventDetailCode, Message, ApplicationPath, ApplicationVirtualPath, MachineName, RequestUrl, ExceptionType, Details)
        VALUES (EventId, EventTimeUtc, EventTime, EventType, EventSequence, EventOccurrence, EventCode,
        EventDetailCode, Message, ApplicationPath, ApplicationVirtualPath, MachineName, RequestUrl, ExceptionType, Details);
END//

-- Schema versions: which versions of each feature's schema are registered, and which is current.

-- Registers the version; IsCurrentVersion makes it the feature's only current one, and
-- RemoveIncompatibleSchema first removes the feature's other versions.
CREATE PROCEDURE aspnet_RegisterSchemaVersion(Feature VARCHAR(128), CompatibleSchemaVersion VARCHAR(128), IsCurrentVersion BOOLEAN,
    RemoveIncompatibleSchema BOOLEAN)
BEGIN
    IF RemoveIncompatibleSchema THEN
        DELETE FROM aspnet_SchemaVersions WHERE aspnet_SchemaVersions.Feature = Feature;
    END IF;
    IF IsCurrentVersion THEN
        UPDATE aspnet_SchemaVersions v SET v.IsCurrentVersion = FALSE WHERE v.Feature = Feature;
    END IF;
    REPLACE INTO aspnet_SchemaVersions (Feature, CompatibleSchemaVersion, IsCurrentVersion)
        VALUES (Feature, CompatibleSchemaVersion, IsCurrentVersion);
END//

CREATE PROCEDURE aspnet_UnRegisterSchemaVersion(Feature VARCHAR(128), CompatibleSchemaVersion VARCHAR(128))
BEGIN
    DELETE FROM aspnet_SchemaVersions WHERE aspnet_SchemaVersions.Feature = Feature
        AND aspnet_SchemaVersions.CompatibleSchemaVersion = CompatibleSchemaVersion;
END//

-- One row: whether that version of the feature is registered.
CREATE PROCEDURE aspnet_CheckSchemaVersion(Feature VARCHAR(128), CompatibleSchemaVersion VARCHAR(128))
BEGIN
    SELECT EXISTS (SELECT 1 FROM aspnet_SchemaVersions v WHERE v.Feature = Feature
        AND v.CompatibleSchemaVersion = CompatibleSchemaVersion) AS IsRegistered;
END//

-- Setup. These act on SQL Server's database roles, which the stand-in does not have: each takes its
-- parameter and does nothing.
CREATE PROCEDURE aspnet_Setup_RestorePermissions(name VARCHAR(256))
BEGIN
END//

CREATE PROCEDURE aspnet_Setup_RemoveAllRoleMembers(name VARCHAR(256))
BEGIN
END//

DELIMITER ;
