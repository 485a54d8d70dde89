-- Tables read by the site
CREATE TABLE [Language] (
    [LanguageID] INTEGER PRIMARY KEY,
    [LanguageName] NVARCHAR(50),
    [LanguageCode] NVARCHAR(10),
    [Description] NVARCHAR(255),
    [LanguageIcon] NVARCHAR(255),
    [UserID_Add] INT,
    [Date_Add] DATETIME,
    [UserID_Edit] INT,
    [Date_Edit] DATETIME
);

CREATE TABLE [Users] (
    [UserID] INTEGER PRIMARY KEY,
    [UserName] NVARCHAR(50) NOT NULL UNIQUE,
    [Password] NVARCHAR(50) NOT NULL,
    [UserLevel] INT NOT NULL,
    [FullName] NVARCHAR(100)
);

CREATE TABLE [UploadFiles] (
    [FileID] INTEGER PRIMARY KEY,
    [Upload] NVARCHAR(255),
    [Title] NVARCHAR(255)
);

CREATE TABLE [UserLevelPermissions] (
    [UserLevelID] INT NOT NULL,
    [TableName] NVARCHAR(255) NOT NULL,
    [Permission] INT NOT NULL,
    PRIMARY KEY ([UserLevelID], [TableName])
);
