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

-- A membership user as the membership procedures return it.
CREATE VIEW aspnet_MembershipUsers AS
    SELECT a.ApplicationName, u.UserId, u.UserName, m.Email, m.PasswordQuestion, m.Comment, m.IsApproved,
        m.IsLockedOut, m.CreateDate, m.LastLoginDate, u.LastActivityDate, m.LastPasswordChangedDate, m.LastLockoutDate
    FROM aspnet_Users u
    JOIN aspnet_Applications a ON a.ApplicationId = u.ApplicationId
    JOIN aspnet_Membership m ON m.UserId = u.UserId;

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

-- Removes the user's rows from the tables that TablesToDeleteFrom names (1 membership, 2 roles), and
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
    IF NOT EXISTS (SELECT 1 FROM aspnet_Membership m WHERE m.UserId = id)
        AND NOT EXISTS (SELECT 1 FROM aspnet_UsersInRoles r WHERE r.UserId = id) THEN
        DELETE FROM aspnet_Users WHERE aspnet_Users.UserId = id;
        SET NumTablesDeletedFrom = NumTablesDeletedFrom + (ROW_COUNT() > 0);
    END IF;
END//

-- The names of the tables that TablesToCheck names (1 membership, 2 roles) and that hold rows.
CREATE PROCEDURE aspnet_AnyDataInTables(TablesToCheck INT)
BEGIN
    SELECT 'aspnet_Membership' AS TableName FROM DUAL WHERE (TablesToCheck & 1) <> 0 AND EXISTS (SELECT 1 FROM aspnet_Membership)
    UNION ALL
    SELECT 'aspnet_Roles' FROM DUAL WHERE (TablesToCheck & 2) <> 0 AND EXISTS (SELECT 1 FROM aspnet_Roles);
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

DELIMITER ;
