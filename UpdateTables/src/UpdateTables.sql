-- Upgrade script of UpdateTables for the MariaDB stand-in of SQL Server (database dbo): the upgraded
-- tables that the ProgressDB record classes map (MemberProfile is the library's table). It runs
-- after the library's schema; the Update Tables button then copies Events into ClubEvents.

CREATE TABLE ClubEvents (
    id INT NOT NULL AUTO_INCREMENT,
    starttime DATETIME NOT NULL,
    endtime DATETIME NOT NULL,
    title VARCHAR(500) NOT NULL,
    description LONGTEXT NOT NULL,
    staticURL VARCHAR(500) NOT NULL,
    photo INT NOT NULL,
    album INT NOT NULL,
    rsvp BOOLEAN NOT NULL,
    TotalAttendance INT NOT NULL,
    CurrentAttendance INT NOT NULL,
    locationname VARCHAR(500) NOT NULL,
    locationdirections LONGTEXT NOT NULL,
    PRIMARY KEY (id)
);

CREATE TABLE MembersForums (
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
