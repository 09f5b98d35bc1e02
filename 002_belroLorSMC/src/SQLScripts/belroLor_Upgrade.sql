-- belroLor upgrade script (Upgrade, structure step), run on the connected belroLor database.
-- This is the first release of the script set, so there is no older structure to change: the
-- script only makes sure the version row exists for the data step.
IF NOT EXISTS (SELECT CurrentVersion FROM tbl_CurrentVersion)
	INSERT INTO tbl_CurrentVersion (CurrentVersion) VALUES (N'1.0.0.0')
GO
