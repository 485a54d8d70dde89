-- Test data: the administrator, two users of level 1, 45 languages, two uploads
INSERT INTO [Users] ([UserID], [UserName], [Password], [UserLevel], [FullName]) VALUES (1, 'admin', 'admin', -1, 'Administrator');
INSERT INTO [Users] ([UserID], [UserName], [Password], [UserLevel], [FullName]) VALUES (2, 'lister', 'secret', 1, 'List User');
INSERT INTO [Users] ([UserID], [UserName], [Password], [UserLevel], [FullName]) VALUES (3, 'cook', 'fish&chips', 1, 'Cook');
-- Level 1: list and view (8 + 16) on Language, list on UploadFiles, nothing on UserLevelPermissions
INSERT INTO [UserLevelPermissions] ([UserLevelID], [TableName], [Permission]) VALUES (1, 'Language', 24);
INSERT INTO [UserLevelPermissions] ([UserLevelID], [TableName], [Permission]) VALUES (1, 'UploadFiles', 8);
WITH RECURSIVE n(i) AS (SELECT 1 UNION ALL SELECT i + 1 FROM n WHERE i < 45)
INSERT INTO [Language] ([LanguageID], [LanguageName], [LanguageCode], [Description], [LanguageIcon], [UserID_Add], [Date_Add])
SELECT i, printf('Lang%02d', i), printf('L%02d', i), 'Description ' || i, 'icon' || i || '.gif', 1, '2026-01-01 10:00:00' FROM n;
UPDATE [Language] SET [Description] = 'Fish & <Chips>' WHERE [LanguageID] = 2;
INSERT INTO [UploadFiles] ([FileID], [Upload], [Title]) VALUES (1, 'manual.pdf', 'Manual');
INSERT INTO [UploadFiles] ([FileID], [Upload], [Title]) VALUES (2, NULL, 'No file yet');
