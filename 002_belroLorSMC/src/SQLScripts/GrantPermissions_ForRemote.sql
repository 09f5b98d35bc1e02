-- belroLor permissions for SQL Server authentication (New Installation, last step).
-- Runs in the new database. The System Management Console replaces <BELROLOR_DBNAME>,
-- <LOGINNAME> and <LOGINPASSWORD> with the database name and the SQL login typed in its form.
-- The login is made when the server does not have it yet, and becomes a user of the new
-- database with read, write and execute rights. The login that created the database already
-- owns it, so nothing more is needed for it.
IF NOT EXISTS (SELECT name FROM master.dbo.syslogins WHERE name = N'<LOGINNAME>')
	EXEC sp_addlogin N'<LOGINNAME>', N'<LOGINPASSWORD>', N'<BELROLOR_DBNAME>'
GO
IF NOT EXISTS (SELECT name FROM dbo.sysusers WHERE name = N'<LOGINNAME>') AND SUSER_SNAME() <> N'<LOGINNAME>'
BEGIN
	EXEC sp_grantdbaccess N'<LOGINNAME>', N'<LOGINNAME>'
	EXEC sp_addrolemember N'db_datareader', N'<LOGINNAME>'
	EXEC sp_addrolemember N'db_datawriter', N'<LOGINNAME>'
	GRANT EXECUTE TO [<LOGINNAME>]
END
GO
