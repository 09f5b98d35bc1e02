-- belroLor upgrade data script (Upgrade, data step): records the version of this script set.
UPDATE tbl_CurrentVersion SET CurrentVersion = N'1.0.0.0'
GO
