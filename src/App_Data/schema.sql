-- Tables read by the site (text compares without regard to case, as in SQL Server's default collation)
CREATE TABLE [Language] (
    [LanguageID] INTEGER PRIMARY KEY,
    [LanguageName] NVARCHAR(50) COLLATE NOCASE,
    [LanguageCode] NVARCHAR(10) COLLATE NOCASE,
    [Description] NVARCHAR(255) COLLATE NOCASE,
    [LanguageIcon] NVARCHAR(255) COLLATE NOCASE,
    [UserID_Add] INT,
    [Date_Add] DATETIME,
    [UserID_Edit] INT,
    [Date_Edit] DATETIME
);

CREATE TABLE [Users] (
    [UserID] INTEGER PRIMARY KEY,
    [UserName] NVARCHAR(50) COLLATE NOCASE NOT NULL UNIQUE,
    [Password] NVARCHAR(50) COLLATE NOCASE NOT NULL,
    [UserLevel] INT NOT NULL,
    [FullName] NVARCHAR(100) COLLATE NOCASE
);

CREATE TABLE [UploadFiles] (
    [FileID] INTEGER PRIMARY KEY,
    [Upload] NVARCHAR(255) COLLATE NOCASE,
    [Title] NVARCHAR(255) COLLATE NOCASE
);

CREATE TABLE [UserLevelPermissions] (
    [UserLevelID] INT NOT NULL,
    [TableName] NVARCHAR(255) COLLATE NOCASE NOT NULL,
    [Permission] INT NOT NULL,
    PRIMARY KEY ([UserLevelID], [TableName])
);
