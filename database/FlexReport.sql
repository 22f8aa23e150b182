-- The suite's database: every table the programs read or write, with the keys the code relies on
-- (duplicate inserts must fail with 2627/2601 and are then skipped). Types follow the code's own Jet DDL.
-- Apply it to a new, empty SQL Server database, e.g. sqlcmd -S SERVER -d DATABASE -i database/FlexReport.sql;
-- the SQL Server stand-in (stubs/SqlServerStandIn) applies it by itself to every database it creates.

CREATE TABLE log (
    ServerName nvarchar(100) NULL,
    [DateTime] datetime NULL,
    AppName nvarchar(255) NULL,
    MaxLic int NULL,
    UsedLic int NULL,
    Linger int NULL
);

CREATE TABLE tblAppName (
    AppName nvarchar(255) NOT NULL CONSTRAINT PK_tblAppName PRIMARY KEY,
    Description nvarchar(255) NULL,
    MaxLic int NULL,
    NoLog bit NULL DEFAULT 0
);

CREATE TABLE tblAppGroups (
    AppGroupName nvarchar(100) NOT NULL CONSTRAINT PK_tblAppGroups PRIMARY KEY,
    Description nvarchar(255) NULL,
    MaxLic int NULL
);

CREATE TABLE tblAppGroupsJunction (
    AppGroupName nvarchar(100) NOT NULL,
    AppName nvarchar(100) NOT NULL,
    CONSTRAINT PK_tblAppGroupsJunction PRIMARY KEY (AppGroupName, AppName)
);

CREATE TABLE tblServerNames (
    ServerName nvarchar(100) NOT NULL CONSTRAINT PK_tblServerNames PRIMARY KEY,
    Description nvarchar(255) NULL,
    MaxLic int NULL
);

CREATE TABLE tblServerGroups (
    ServerGroupName nvarchar(100) NOT NULL CONSTRAINT PK_tblServerGroups PRIMARY KEY,
    Description nvarchar(255) NULL,
    MaxLic int NULL
);

CREATE TABLE tblServerGroupsJunction (
    ServerGroupName nvarchar(100) NOT NULL,
    ServerName nvarchar(100) NOT NULL,
    CONSTRAINT PK_tblServerGroupsJunction PRIMARY KEY (ServerGroupName, ServerName)
);

CREATE TABLE tblUserDetails (
    UserName nvarchar(100) NOT NULL CONSTRAINT PK_tblUserDetails PRIMARY KEY,
    UserDescription1 nvarchar(255) NULL,
    UserDescription2 nvarchar(255) NULL,
    UserDescription3 nvarchar(255) NULL
);

CREATE TABLE tblGroups (
    GroupId int IDENTITY(1,1) NOT NULL CONSTRAINT PK_tblGroups PRIMARY KEY,
    GroupName nvarchar(100) NULL,
    GroupDescription nvarchar(255) NULL,
    MaxLic int NULL
);

CREATE TABLE tblUserNameGroup (
    UserName nvarchar(100) NULL,
    GroupId int NULL
);

CREATE TABLE tblHostDetails (
    HostName nvarchar(100) NOT NULL CONSTRAINT PK_tblHostDetails PRIMARY KEY,
    HostDescription1 nvarchar(255) NULL,
    HostDescription2 nvarchar(255) NULL,
    HostIPv4 nvarchar(15) NULL,
    HostIPv6 nvarchar(39) NULL
);

CREATE TABLE tblHostGroups (
    HostGroupId int IDENTITY(1,1) NOT NULL CONSTRAINT PK_tblHostGroups PRIMARY KEY,
    HostGroupName nvarchar(100) NULL,
    HostGroupDescription nvarchar(255) NULL,
    MaxLic int NULL
);

CREATE TABLE tblUserNameHostGroup (
    HostName nvarchar(100) NULL,
    HostGroupId int NULL
);

CREATE TABLE tblWildcard (
    ItemType nvarchar(10) NOT NULL,
    Wildcard nvarchar(100) NOT NULL,
    ItemGroup nvarchar(100) NOT NULL
);

CREATE TABLE tblUserDetailedLog (
    ServerName nvarchar(100) NOT NULL,
    UserName nvarchar(100) NOT NULL,
    UserHost nvarchar(100) NOT NULL,
    AppName nvarchar(100) NOT NULL,
    DateField datetime NOT NULL,
    LingerDate datetime NULL,
    CheckedOutDate datetime NOT NULL,
    LicHandle int NOT NULL,
    Licenses int NULL,
    ID int IDENTITY(1,1) NOT NULL,
    ProjectID int NULL,
    CONSTRAINT PK_tblUserDetailedLog PRIMARY KEY (DateField, ServerName, UserName, UserHost, AppName, CheckedOutDate, LicHandle)
);

CREATE TABLE tblUserDetailedLogPrev (
    ServerName nvarchar(100) NULL,
    UserName nvarchar(100) NULL,
    UserHost nvarchar(100) NULL,
    AppName nvarchar(100) NULL,
    DateField datetime NULL,
    LingerDate datetime NULL,
    CheckedOutDate datetime NULL,
    LicHandle int NULL,
    Licenses int NULL,
    CheckedOutDateOrg datetime NULL,
    LicenseSystem nvarchar(100) NULL,
    ProjectID int NULL
);

CREATE TABLE tblDeniedUserLog (
    UserName nvarchar(100) NOT NULL,
    HostName nvarchar(100) NOT NULL,
    AppName nvarchar(100) NOT NULL,
    FirstDenial datetime NOT NULL,
    LastDenial datetime NOT NULL,
    [OUT] datetime NOT NULL,
    Denials int NOT NULL,
    CONSTRAINT PK_tblDeniedUserLog PRIMARY KEY (UserName, HostName, AppName, FirstDenial, LastDenial, [OUT], Denials)
);
