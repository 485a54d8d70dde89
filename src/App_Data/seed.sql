-- The administrator account (user level -1 has every permission)
INSERT INTO [Users] ([UserID], [UserName], [Password], [UserLevel], [FullName]) VALUES (1, 'admin', 'admin', -1, 'Administrator');
