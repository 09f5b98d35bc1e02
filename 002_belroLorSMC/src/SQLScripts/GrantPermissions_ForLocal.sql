-- belroLor permissions for Windows authentication (New Installation, last step).
-- Runs in the new database. The System Management Console replaces <TRUSTEDACCOUNT> with the
-- account the web applications and services run as (ASPNET or NT AUTHORITY\NETWORK SERVICE)
-- and gives it read, write and execute rights in the database.
IF NOT EXISTS (SELECT name FROM master.dbo.syslogins WHERE name = N'<TRUSTEDACCOUNT>')
	EXEC sp_grantlogin N'<TRUSTEDACCOUNT>'
GO
IF NOT EXISTS (SELECT name FROM dbo.sysusers WHERE name = N'<TRUSTEDACCOUNT>')
	EXEC sp_grantdbaccess N'<TRUSTEDACCOUNT>', N'<TRUSTEDACCOUNT>'
GO
EXEC sp_addrolemember N'db_datareader', N'<TRUSTEDACCOUNT>'
GO
EXEC sp_addrolemember N'db_datawriter', N'<TRUSTEDACCOUNT>'
GO
GRANT EXECUTE TO [<TRUSTEDACCOUNT>]
GO
