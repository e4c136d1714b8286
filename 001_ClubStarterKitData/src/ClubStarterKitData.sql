-- Schema of the ClubStarterKitData library for the MariaDB stand-in of SQL Server (database dbo):
-- one table for each record class, with the keys, auto-increment columns and defaults that its
-- TableSchema declares, and the old Events table that UpdateTables copies into ClubEvents.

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
    PRIMARY KEY (Gameid, PlayerID)
);

CREATE TABLE PlayersInTeams (
    PlayerID INT NOT NULL,
    PRIMARY KEY (PlayerID)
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
    PRIMARY KEY (id)
);

CREATE TABLE Threads (
    threadid INT NOT NULL AUTO_INCREMENT,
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
