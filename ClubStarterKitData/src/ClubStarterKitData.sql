-- Schema of the ClubStarterKitData library for the MariaDB stand-in of SQL Server (database dbo):
-- one table for each record class, with the keys, auto-increment columns and defaults that its
-- TableSchema declares; the old Events table that UpdateTables copies into ClubEvents; the Topics and
-- Albums tables and the Threads columns that only the stored procedures use; and the club's stored
-- procedures that SPs.vb calls, each under a one-line comment that says what it does.

CREATE TABLE Attendance (
    eventid INT NOT NULL,
    member CHAR(36) NOT NULL,
    numofguest INT NOT NULL,
    PRIMARY KEY (eventid, member)
);

CREATE TABLE BlogComments (
    commentid INT NOT NULL AUTO_INCREMENT,
    postid INT NOT NULL,
    Name VARCHAR(500) NOT NULL,
    Email VARCHAR(500) NOT NULL,
    Comment VARCHAR(8000) NOT NULL,
    PRIMARY KEY (commentid)
);

CREATE TABLE BlogPosts (
    postid INT NOT NULL AUTO_INCREMENT,
    Title VARCHAR(800) NOT NULL,
    PostText VARCHAR(8000) NOT NULL,
    postdate DATETIME NOT NULL,
    memid CHAR(36) NOT NULL,
    PRIMARY KEY (postid)
);

CREATE TABLE DownloadsInEvents (
    id INT NOT NULL AUTO_INCREMENT,
    eventid INT NOT NULL,
    downloadid INT NOT NULL,
    PRIMARY KEY (id)
);

CREATE TABLE DownloadsInNews (
    id INT NOT NULL AUTO_INCREMENT,
    newsid INT NOT NULL,
    downloadid INT NOT NULL,
    PRIMARY KEY (id)
);

CREATE TABLE Seasons (
    ID INT NOT NULL AUTO_INCREMENT,
    StartDate DATETIME NOT NULL,
    EndDate DATETIME NOT NULL,
    SimpleName VARCHAR(50) NOT NULL,
    PRIMARY KEY (ID)
);

CREATE TABLE Downloads (
    id INT NOT NULL AUTO_INCREMENT,
    url VARCHAR(500) NOT NULL,
    title VARCHAR(500) NOT NULL,
    PRIMARY KEY (id)
);

CREATE TABLE Games (
    id INT NOT NULL AUTO_INCREMENT,
    team1id INT NOT NULL,
    team2id INT NOT NULL,
    Dte DATETIME NOT NULL,
    team1score VARCHAR(50) NOT NULL,
    team2score VARCHAR(50) NOT NULL,
    newsID INT,
    IsComplete BOOLEAN NOT NULL,
    PRIMARY KEY (id)
);

CREATE TABLE HitCounter (
    ID INT NOT NULL AUTO_INCREMENT,
    DteTime DATETIME NOT NULL,
    Page LONGTEXT NOT NULL,
    Username VARCHAR(50),
    PRIMARY KEY (ID)
);

CREATE TABLE image (
    id INT NOT NULL AUTO_INCREMENT,
    title VARCHAR(50) NOT NULL,
    imageFileName VARCHAR(50) NOT NULL,
    album INT NOT NULL,
    notes VARCHAR(500),
    PRIMARY KEY (id)
);

CREATE TABLE images (
    id INT NOT NULL AUTO_INCREMENT,
    title VARCHAR(50),
    largeimage LONGBLOB NOT NULL,
    thumbimage LONGBLOB,
    origimage LONGBLOB,
    album INT NOT NULL,
    notes VARCHAR(50),
    PRIMARY KEY (id)
);

CREATE TABLE Links (
    linkid INT NOT NULL AUTO_INCREMENT,
    Name LONGTEXT NOT NULL,
    URL LONGTEXT NOT NULL,
    PRIMARY KEY (linkid)
);

CREATE TABLE Locations (
    id INT NOT NULL AUTO_INCREMENT,
    title VARCHAR(500) NOT NULL,
    description VARCHAR(800),
    linkURL VARCHAR(500),
    photo INT NOT NULL,
    directions VARCHAR(800),
    address VARCHAR(300),
    PRIMARY KEY (id)
);

CREATE TABLE MemberInfo (
    address VARCHAR(500),
    phone VARCHAR(50),
    firstname VARCHAR(50),
    lastname VARCHAR(50),
    avatar LONGBLOB,
    memberid CHAR(36) NOT NULL,
    newsletter BOOLEAN,
    PRIMARY KEY (memberid)
);

CREATE TABLE MemberProfile (
    memberid CHAR(36) NOT NULL,
    newmsgthreshold DATETIME NOT NULL DEFAULT '20000101',
    signature VARCHAR(1024) NOT NULL DEFAULT '',
    bio VARCHAR(1024) NOT NULL DEFAULT '',
    sortdesc BOOLEAN NOT NULL DEFAULT 0,
    msgsperpage INT NOT NULL DEFAULT 10,
    showavatars BOOLEAN NOT NULL DEFAULT 1,
    showsignatures BOOLEAN NOT NULL DEFAULT 1,
    sendwatchemails BOOLEAN NOT NULL DEFAULT 1,
    showemail BOOLEAN NOT NULL DEFAULT 0,
    PRIMARY KEY (memberid)
);

CREATE TABLE MembersThreads (
    memberid CHAR(36) NOT NULL,
    threadid INT NOT NULL,
    lastread DATETIME NOT NULL,
    watch BOOLEAN NOT NULL DEFAULT 0,
    PRIMARY KEY (memberid, threadid)
);

CREATE TABLE Messages (
    id INT NOT NULL AUTO_INCREMENT,
    memberid CHAR(36) NOT NULL,
    postdate DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
    subject VARCHAR(255) NOT NULL DEFAULT 'No Subject',
    body LONGTEXT,
    threadid INT NOT NULL,
    parentmsgid INT NOT NULL DEFAULT 0,
    answer BOOLEAN NOT NULL,
    PRIMARY KEY (id)
);

CREATE TABLE Players (
    id INT NOT NULL AUTO_INCREMENT,
    MemKey CHAR(36) NOT NULL,
    PRIMARY KEY (id)
);

CREATE TABLE PlayersInStats (
    Gameid INT NOT NULL,
    PlayerID INT NOT NULL,
    Goals INT NOT NULL DEFAULT 0,
    Assists INT NOT NULL DEFAULT 0,
    PRIMARY KEY (Gameid, PlayerID)
);

CREATE TABLE PlayersInTeams (
    PlayerID INT NOT NULL,
    TeamID INT NOT NULL,
    PRIMARY KEY (PlayerID, TeamID)
);

CREATE TABLE PollVotes (
    id INT NOT NULL AUTO_INCREMENT,
    PRIMARY KEY (id)
);

CREATE TABLE SpamFlag (
    ID INT NOT NULL AUTO_INCREMENT,
    MessageID INT NOT NULL,
    ReporterKey CHAR(36) NOT NULL,
    ModeratorKey CHAR(36) NOT NULL,
    Reason LONGTEXT,
    IsResolved BOOLEAN NOT NULL,
    PRIMARY KEY (ID)
);

CREATE TABLE Teams (
    id INT NOT NULL AUTO_INCREMENT,
    SeasonID INT NOT NULL,
    TeamName VARCHAR(50) NOT NULL,
    PRIMARY KEY (id)
);

CREATE TABLE Threads (
    threadid INT NOT NULL AUTO_INCREMENT,
    topicid INT,
    sticky BOOLEAN NOT NULL DEFAULT 0,
    admin BOOLEAN NOT NULL DEFAULT 0,
    PRIMARY KEY (threadid)
);

CREATE TABLE WebSettings (
    ID INT NOT NULL AUTO_INCREMENT,
    Name VARCHAR(50) NOT NULL,
    Slogan VARCHAR(50) NOT NULL,
    Copyright VARCHAR(50) NOT NULL,
    Address VARCHAR(50) NOT NULL,
    SiteURL LONGTEXT NOT NULL,
    MailServer VARCHAR(50) NOT NULL,
    MailUsername VARCHAR(50) NOT NULL,
    MailPassword VARCHAR(50) NOT NULL,
    EmailVerification BOOLEAN NOT NULL,
    AdminVerification BOOLEAN NOT NULL,
    PageSize INT NOT NULL,
    ReportCMS BOOLEAN NOT NULL,
    Webmaster VARCHAR(50) NOT NULL,
    IsHighestWinner BOOLEAN NOT NULL,
    ModerationLevel INT NOT NULL,
    CurrentSeason INT NOT NULL,
    PRIMARY KEY (ID)
);

CREATE TABLE Events (
    id INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    starttime DATETIME,
    endtime DATETIME,
    title VARCHAR(500),
    description LONGTEXT,
    staticURL VARCHAR(500),
    photo INT,
    album INT,
    RSVP BOOLEAN,
    TotalAttendance INT,
    CurrentAttendance INT
);

CREATE TABLE Topics (
    topicid INT NOT NULL AUTO_INCREMENT,
    title VARCHAR(255) NOT NULL,
    PRIMARY KEY (topicid)
);

CREATE TABLE Albums (
    id INT NOT NULL AUTO_INCREMENT,
    ownerid CHAR(36) NOT NULL,
    title VARCHAR(255) NOT NULL,
    PRIMARY KEY (id)
);

-- The club's stored procedures. A parameter takes the place of a column of the same name in a
-- procedure's body, so columns there are always named through their table.
DELIMITER //

-- Forum.

-- All topics.
CREATE PROCEDURE GetTopics()
BEGIN
    SELECT t.* FROM Topics t ORDER BY t.topicid;
END//

-- The topic's threads whose sticky and admin flags are the ones given.
CREATE PROCEDURE GetThreads(topicid INT, sticky BOOLEAN, admin BOOLEAN)
BEGIN
    SELECT t.* FROM Threads t WHERE t.topicid = topicid AND t.sticky = sticky AND t.admin = admin ORDER BY t.threadid;
END//

-- The thread.
CREATE PROCEDURE GetThread(threadid INT)
BEGIN
    SELECT t.* FROM Threads t WHERE t.threadid = threadid;
END//

-- Page pageNum (from 1) of the thread's messages by post date, newest first when sortDir is 'DESC', else oldest first.
CREATE PROCEDURE GetThreadPage(threadid INT, pageNum INT, PageSize INT, sortDir VARCHAR(4))
BEGIN
    DECLARE skip INT DEFAULT (pageNum - 1) * PageSize;
    IF sortDir = 'DESC' THEN
        SELECT m.* FROM Messages m WHERE m.threadid = threadid ORDER BY m.postdate DESC, m.id DESC LIMIT skip, PageSize;
    ELSE
        SELECT m.* FROM Messages m WHERE m.threadid = threadid ORDER BY m.postdate, m.id LIMIT skip, PageSize;
    END IF;
END//

-- A reply in the parent message's thread, or with parentmsgid 0 a new thread in the topic (admin flag as given) with this first message; returns the new message's id.
CREATE PROCEDURE AddMessage(parentmsgid INT, memberid CHAR(36), body LONGTEXT, subject VARCHAR(255), admin BOOLEAN, topicid INT)
BEGIN
    DECLARE thread INT;
    IF parentmsgid = 0 THEN
        INSERT INTO Threads (topicid, admin) VALUES (topicid, admin);
        SET thread = LAST_INSERT_ID();
    ELSE
        SET thread = (SELECT m.threadid FROM Messages m WHERE m.id = parentmsgid);
    END IF;
    INSERT INTO Messages (memberid, postdate, subject, body, threadid, parentmsgid, answer)
        VALUES (memberid, NOW(), subject, body, thread, parentmsgid, FALSE);
    SELECT LAST_INSERT_ID() AS id;
END//

-- Deletes the message.
CREATE PROCEDURE DeleteMessage(id INT)
BEGIN
    DELETE FROM Messages WHERE Messages.id = id;
END//

-- The message.
CREATE PROCEDURE GetMessage(id INT)
BEGIN
    SELECT m.* FROM Messages m WHERE m.id = id;
END//

-- Replaces the message's body and subject.
CREATE PROCEDURE SaveEditMessage(id INT, body LONGTEXT, subject VARCHAR(255))
BEGIN
    UPDATE Messages m SET m.body = body, m.subject = subject WHERE m.id = id;
END//

-- The threads that the member watches.
CREATE PROCEDURE GetWatchedThreads(memberid CHAR(36))
BEGIN
    SELECT t.* FROM Threads t JOIN MembersThreads mt ON mt.threadid = t.threadid
    WHERE mt.memberid = memberid AND mt.watch ORDER BY t.threadid;
END//

-- Sets the member's lastread for the thread to now, adding the MembersThreads row when it is missing.
CREATE PROCEDURE MarkThreadRead(threadid INT, memberid CHAR(36))
BEGIN
    UPDATE MembersThreads mt SET mt.lastread = NOW() WHERE mt.threadid = threadid AND mt.memberid = memberid;
    IF ROW_COUNT() = 0 THEN
        INSERT INTO MembersThreads (memberid, threadid, lastread) VALUES (memberid, threadid, NOW());
    END IF;
END//

-- Moves the member's newmsgthreshold in MemberProfile to now.
CREATE PROCEDURE MarkAllRead(memberid CHAR(36))
BEGIN
    UPDATE MemberProfile p SET p.newmsgthreshold = NOW() WHERE p.memberid = memberid;
END//

-- The members in the Moderators role.
CREATE PROCEDURE ListModerators()
BEGIN
    SELECT u.UserId, u.UserName FROM aspnet_Users u
    JOIN aspnet_UsersInRoles ur ON ur.UserId = u.UserId JOIN aspnet_Roles r ON r.RoleId = ur.RoleId
    WHERE r.RoleName = 'Moderators' ORDER BY u.UserName;
END//

-- Members.

-- The number of members for each first letter of their last name.
CREATE PROCEDURE MemberCountByLetter()
BEGIN
    SELECT UPPER(LEFT(i.lastname, 1)) AS Letter, COUNT(*) AS Members FROM MemberInfo i
    WHERE i.lastname <> '' GROUP BY UPPER(LEFT(i.lastname, 1)) ORDER BY Letter;
END//

-- The membership users that are approved (or not), with their MemberInfo names.
CREATE PROCEDURE GetUsersByApproval(approved BOOLEAN)
BEGIN
    SELECT u.UserId, u.UserName, m.Email, m.IsApproved, i.firstname, i.lastname
    FROM aspnet_Users u JOIN aspnet_Membership m ON m.UserId = u.UserId LEFT JOIN MemberInfo i ON i.memberid = u.UserId
    WHERE m.IsApproved = approved ORDER BY u.UserName;
END//

-- All membership users, with their MemberInfo names.
CREATE PROCEDURE GetUsersAll()
BEGIN
    SELECT u.UserId, u.UserName, m.Email, m.IsApproved, i.firstname, i.lastname
    FROM aspnet_Users u JOIN aspnet_Membership m ON m.UserId = u.UserId LEFT JOIN MemberInfo i ON i.memberid = u.UserId
    ORDER BY u.UserName;
END//

-- The member's first and last name, as outputs.
CREATE PROCEDURE GetMembershipInfoFirstLastName(userid CHAR(36), OUT fname VARCHAR(50), OUT lname VARCHAR(50))
BEGIN
    SELECT i.firstname, i.lastname INTO fname, lname FROM MemberInfo i WHERE i.memberid = userid;
END//

-- Attendance, on the old Events table.

-- Records the member's guests for the event, adding or replacing the Attendance row.
CREATE PROCEDURE addAttendance(UserId CHAR(36), NumberofGuests INT, EventId INT)
BEGIN
    REPLACE INTO Attendance (eventid, member, numofguest) VALUES (EventId, UserId, NumberofGuests);
END//

-- The member's number of guests for the event as output (NULL when none is recorded).
CREATE PROCEDURE GetUserAttendance(id INT, member CHAR(36), OUT UserAttendance INT)
BEGIN
    SET UserAttendance = (SELECT a.numofguest FROM Attendance a WHERE a.eventid = id AND a.member = member);
END//

-- The event's RSVP, TotalAttendance and CurrentAttendance as outputs.
CREATE PROCEDURE GetAttendance(id INT, OUT RSVP BOOLEAN, OUT TotalAttendance INT, OUT CurrentAttendance INT)
BEGIN
    SELECT e.RSVP, e.TotalAttendance, e.CurrentAttendance INTO RSVP, TotalAttendance, CurrentAttendance FROM Events e WHERE e.id = id;
END//

-- Sets the event's CurrentAttendance.
CREATE PROCEDURE AddEventsAttendance(EventId INT, CurrentAttendance INT)
BEGIN
    UPDATE Events e SET e.CurrentAttendance = CurrentAttendance WHERE e.id = EventId;
END//

-- Downloads.

-- The downloads linked to the event.
CREATE PROCEDURE DownloadsByEvent(eventid INT)
BEGIN
    SELECT d.* FROM Downloads d JOIN DownloadsInEvents de ON de.downloadid = d.id WHERE de.eventid = eventid ORDER BY d.id;
END//

-- The downloads linked to the news article (articleid is the newsid).
CREATE PROCEDURE DownloadsByNews(articleid INT)
BEGIN
    SELECT d.* FROM Downloads d JOIN DownloadsInNews dn ON dn.downloadid = d.id WHERE dn.newsid = articleid ORDER BY d.id;
END//

-- Blog.

-- The post's title as output.
CREATE PROCEDURE GetBlogTitle(postid VARCHAR(50), OUT Title VARCHAR(800))
BEGIN
    SET Title = (SELECT p.Title FROM BlogPosts p WHERE p.postid = postid);
END//

-- Locations.

-- The ids of the locations before and after id, as outputs (NULL at either end).
CREATE PROCEDURE NextPrevLocation(id INT, OUT previd INT, OUT nextid INT)
BEGIN
    SET previd = (SELECT MAX(l.id) FROM Locations l WHERE l.id < id);
    SET nextid = (SELECT MIN(l.id) FROM Locations l WHERE l.id > id);
END//

-- Page pageNum (from 1) of the locations, by id.
CREATE PROCEDURE PagedLocationsList(pageNum INT, pageSize INT)
BEGIN
    DECLARE skip INT DEFAULT (pageNum - 1) * pageSize;
    SELECT l.* FROM Locations l ORDER BY l.id LIMIT skip, pageSize;
END//

-- Albums.

-- All albums of the owner.
CREATE PROCEDURE AlbumList(userid CHAR(36))
BEGIN
    SELECT a.* FROM Albums a WHERE a.ownerid = userid ORDER BY a.id;
END//

-- Page pageNum (from 1) of the owner's albums, by id.
CREATE PROCEDURE PagedAlbumList(ownerID CHAR(36), pageNum INT, pageSize INT)
BEGIN
    DECLARE skip INT DEFAULT (pageNum - 1) * pageSize;
    SELECT a.* FROM Albums a WHERE a.ownerid = ownerID ORDER BY a.id LIMIT skip, pageSize;
END//

-- Page pageNum (from 1) of the owner's albums, by id, as PagedAlbumList.
CREATE PROCEDURE PagedAlbumList1(ownerID CHAR(36), pageNum INT, pageSize INT)
BEGIN
    CALL PagedAlbumList(ownerID, pageNum, pageSize);
END//

-- Sports. A game's season is the season of its home team (team1id).

-- The id of the player's team (the player found by Players.MemKey) in the season.
CREATE PROCEDURE PlayersTeamID(playermemkey CHAR(36), seasonid INT)
BEGIN
    SELECT t.id AS TeamID FROM Teams t JOIN PlayersInTeams pt ON pt.TeamID = t.id JOIN Players p ON p.id = pt.PlayerID
    WHERE p.MemKey = playermemkey AND t.SeasonID = seasonid;
END//

-- The player's statistics in each game of the season, by date.
CREATE PROCEDURE PlayersSeasonGameData(playermemkey CHAR(36), seasonid INT)
BEGIN
    SELECT g.id AS GameID, g.Dte, s.Goals, s.Assists FROM PlayersInStats s JOIN Players p ON p.id = s.PlayerID
    JOIN Games g ON g.id = s.Gameid JOIN Teams t ON t.id = g.team1id
    WHERE p.MemKey = playermemkey AND t.SeasonID = seasonid ORDER BY g.Dte;
END//

-- The player's statistics summed over the games of the season, with the number of games.
CREATE PROCEDURE PlayerSynopsizedStatistics(player CHAR(36), season INT)
BEGIN
    SELECT COUNT(*) AS Games, COALESCE(SUM(s.Goals), 0) AS Goals, COALESCE(SUM(s.Assists), 0) AS Assists
    FROM PlayersInStats s JOIN Players p ON p.id = s.PlayerID JOIN Games g ON g.id = s.Gameid JOIN Teams t ON t.id = g.team1id
    WHERE p.MemKey = player AND t.SeasonID = season;
END//

-- The seasons in which a team of that name played, by start date; Selected marks the season of SelectedTeamID.
CREATE PROCEDURE TeamSeasonsList(TeamName VARCHAR(50), SelectedTeamID INT)
BEGIN
    SELECT s.ID AS SeasonID, s.SimpleName, t.id AS TeamID, t.id = SelectedTeamID AS Selected
    FROM Seasons s JOIN Teams t ON t.SeasonID = s.ID WHERE t.TeamName = TeamName ORDER BY s.StartDate;
END//

-- The teams of the season, by name.
CREATE PROCEDURE SeasonsTeamList(seasonid INT)
BEGIN
    SELECT t.* FROM Teams t WHERE t.SeasonID = seasonid ORDER BY t.TeamName;
END//

-- The season's games that are complete, or not, by date.
CREATE PROCEDURE SeasonGames(seasonid INT, completed BOOLEAN)
BEGIN
    SELECT g.* FROM Games g JOIN Teams t ON t.id = g.team1id WHERE t.SeasonID = seasonid AND g.IsComplete = completed ORDER BY g.Dte;
END//

-- The team's wins, losses and ties over its completed games; the scores are whole numbers held as strings.
CREATE PROCEDURE TeamStats(teamid INT)
BEGIN
    SELECT COALESCE(SUM(r.own > r.other), 0) AS Wins, COALESCE(SUM(r.own < r.other), 0) AS Losses, COALESCE(SUM(r.own = r.other), 0) AS Ties
    FROM (SELECT CAST(IF(g.team1id = teamid, g.team1score, g.team2score) AS SIGNED) AS own,
                 CAST(IF(g.team1id = teamid, g.team2score, g.team1score) AS SIGNED) AS other
          FROM Games g WHERE g.IsComplete AND (g.team1id = teamid OR g.team2id = teamid)) r;
END//

-- The statistics of the team's players in the game.
CREATE PROCEDURE GameStatistics(gameid INT, teamid INT)
BEGIN
    SELECT s.PlayerID, p.MemKey, s.Goals, s.Assists FROM PlayersInStats s
    JOIN PlayersInTeams pt ON pt.PlayerID = s.PlayerID JOIN Players p ON p.id = s.PlayerID
    WHERE s.Gameid = gameid AND pt.TeamID = teamid ORDER BY s.PlayerID;
END//

DELIMITER ;
