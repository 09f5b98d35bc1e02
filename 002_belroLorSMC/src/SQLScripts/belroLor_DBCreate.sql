-- belroLor database create script (New Installation, step 1).
-- Runs on master. The System Management Console replaces <BELROLOR_DBNAME> with the database
-- name typed in its form, <TRUSTEDACCOUNT> with the web server's account and <AUTHTYPE> with
-- WINNT or SQL before it runs this file. An existing database of that name is dropped, as the
-- console warns before it starts.
IF EXISTS (SELECT name FROM master.dbo.sysdatabases WHERE name = N'<BELROLOR_DBNAME>')
	DROP DATABASE [<BELROLOR_DBNAME>]
GO
CREATE DATABASE [<BELROLOR_DBNAME>]
GO
