-- belroLor database structure (New Installation, structure step). Runs in the new database.
-- Every table and view the suite's code reads or writes, with the columns it uses, then the stored
-- procedures it calls. Batches end with a line holding only GO (CR LF line ends: the System
-- Management Console splits on "GO" followed by CR). Keep the tilde character out of this file: the
-- console also splits on it. Text columns whose length the code does not show are nvarchar(255), or
-- nvarchar(max) for bodies, notes and settings values; flags are bit with default 0.
-- Tables Contact, CouncilStructure and Software* stand for the outside directories and the SMS
-- inventory that some pages read through their own connection settings.
-- ---------------------------------------------------------------------------------------------
-- Tables
-- ---------------------------------------------------------------------------------------------
CREATE TABLE [dbo].[Contact] (
	[ContactID] int NULL,
	[FirstName] nvarchar(255) NULL,
	[KnownAs] nvarchar(255) NULL,
	[Surname] nvarchar(255) NULL
)
GO

CREATE TABLE [dbo].[CouncilStructure] (
	[StrucID] int NULL,
	[StrucName] nvarchar(255) NULL,
	[StrucParent] nvarchar(255) NULL
)
GO

CREATE TABLE [dbo].[SoftwareFile] (
	[FileId] int NULL,
	[FileName] nvarchar(255) NULL,
	[ProductId] int NULL
)
GO

CREATE TABLE [dbo].[SoftwareInventory] (
	[ClientId] int NULL,
	[FileId] int NULL,
	[ProductId] int NULL
)
GO

CREATE TABLE [dbo].[SoftwareProduct] (
	[ProductId] int NULL,
	[ProductName] nvarchar(255) NULL,
	[ProductVersion] nvarchar(255) NULL
)
GO

CREATE TABLE [dbo].[tbl_ActionAudit] (
	[ActionCount] int NULL,
	[ActionDate] datetime NULL,
	[ActionID] int NULL,
	[Description] nvarchar(max) NULL,
	[Flag] int NULL,
	[Headers] nvarchar(max) NULL,
	[IsUnread] bit NULL DEFAULT 0,
	[MailBcc] nvarchar(max) NULL,
	[MailCc] nvarchar(max) NULL,
	[MailFrom] nvarchar(255) NULL,
	[MailTo] nvarchar(max) NULL,
	[Notes] nvarchar(max) NULL,
	[PerformedOn] datetime NULL,
	[RecordID] int NULL,
	[RecordTypeID] int NULL,
	[ResUserID] int NULL,
	[SendMail] bit NULL DEFAULT 0,
	[Subject] nvarchar(255) NULL,
	[SysReplication] int NULL,
	[TaskID] int NULL,
	[TimeWorked] int NULL,
	[UserID] int NULL
)
GO

CREATE TABLE [dbo].[tbl_ActionAuditAttach] (
	[ActionCount] int NULL,
	[FileName] nvarchar(255) NULL,
	[FileObject] varbinary(max) NULL,
	[FileSize] int NULL,
	[SeqNum] int NULL,
	[SiteID] int NULL,
	[SysReplication] int NULL,
	[TaskID] int NULL,
	[UpdateGUID] nvarchar(255) NULL
)
GO

CREATE TABLE [dbo].[tbl_ActionCustom1] (
	[ActionCustom1ID] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
	[ActionCustom1] nvarchar(255) NULL
)
GO

CREATE TABLE [dbo].[tbl_ActionCustom2] (
	[ActionCustom2ID] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
	[ActionCustom2] nvarchar(255) NULL
)
GO

CREATE TABLE [dbo].[tbl_ActionCustom3] (
	[ActionCustom3ID] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
	[ActionCustom3] nvarchar(255) NULL
)
GO

CREATE TABLE [dbo].[tbl_ActionEscalations] (
	[TaskID] int NULL,
	[Recipients] nvarchar(255) NULL,
	[SysReplication] int NULL,
	[TriggerStatus] int NULL
)
GO

CREATE TABLE [dbo].[tbl_ActionRisk] (
	[RiskID] int NULL,
	[Risk] nvarchar(255) NULL
)
GO

CREATE TABLE [dbo].[tbl_Actions] (
	[TaskID] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
	[ActionDescription] nvarchar(max) NULL,
	[ActionStatusID] int NULL,
	[ActionTitle] nvarchar(255) NULL,
	[ArchiveID] int NULL,
	[AssignedToEmail] nvarchar(255) NULL,
	[AssignedToFirstName] nvarchar(255) NULL,
	[AssignedToLastName] nvarchar(255) NULL,
	[AssignedToLocation] nvarchar(255) NULL,
	[CallActionID] int NULL,
	[CallID] int NULL,
	[DateEntered] datetime NULL,
	[DistributionGroupID] int NULL,
	[DueDate] datetime NULL,
	[NotificationWhenLogged] bit NULL DEFAULT 0,
	[PercentComplete] int NULL,
	[RecordID] int NULL,
	[RecordTypeID] int NULL,
	[RiskID] int NULL,
	[SiteID] int NULL
)
GO

CREATE TABLE [dbo].[tbl_ActionStatus] (
	[ActionStatusID] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
	[ActionStatus] nvarchar(255) NULL
)
GO

CREATE TABLE [dbo].[tbl_ActionTemplates] (
	[ActionStatusID] int NULL,
	[ActionTitle] nvarchar(255) NULL,
	[AssignedToFirstName] nvarchar(255) NULL,
	[AssignedToLastName] nvarchar(255) NULL,
	[DateEntered] datetime NULL,
	[DueDate] datetime NULL,
	[LastUpdated] datetime NULL,
	[PercentComplete] int NULL,
	[RiskID] int NULL,
	[TemplateID] int NULL,
	[TemplateName] nvarchar(255) NULL
)
GO

CREATE TABLE [dbo].[tbl_ActionTemplatesEscalations] (
	[TemplateID] int NULL,
	[Recipients1] nvarchar(255) NULL,
	[Recipients2] nvarchar(255) NULL,
	[Recipients3] nvarchar(255) NULL,
	[Recipients4] nvarchar(255) NULL,
	[Recipients5] nvarchar(255) NULL,
	[Trigger1RelativeTime] int NULL,
	[Trigger1RelativeTo] int NULL,
	[Trigger2RelativeTime] int NULL,
	[Trigger2RelativeTo] int NULL,
	[Trigger3RelativeTime] int NULL,
	[Trigger3RelativeTo] int NULL,
	[Trigger4RelativeTime] int NULL,
	[Trigger4RelativeTo] int NULL,
	[Trigger5RelativeTime] int NULL,
	[Trigger5RelativeTo] int NULL
)
GO

CREATE TABLE [dbo].[tbl_ActionTemplateWorkflows] (
	[ActionTemplateID] int NULL,
	[InstanceID] int NULL,
	[PredecessorID] int NULL,
	[PredecessorInstanceID] int NULL,
	[RecordTypeID] int NULL,
	[SuccessorID] int NULL,
	[SuccessorInstanceID] int NULL,
	[TemplateID] int NULL,
	[WorkflowOrder] int NULL
)
GO

CREATE TABLE [dbo].[tbl_ActionTypes] (
	[ActionTypeID] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
	[ActionType] nvarchar(255) NULL
)
GO

CREATE TABLE [dbo].[tbl_ActionWorkflows] (
	[PredecessorID] int NULL,
	[SuccessorID] int NULL,
	[TaskID] int NULL,
	[WorkflowOrder] int NULL
)
GO

CREATE TABLE [dbo].[tbl_AnnouncementLog] (
	[AnnouncementCount] int NULL,
	[MessageID] int NULL,
	[NextMinutesDisplay] int NULL,
	[PerformedOn] datetime NULL,
	[UserID] int NULL
)
GO

CREATE TABLE [dbo].[tbl_AnnouncementQueueUsers] (
	[MessageID] int NULL,
	[QueueID] int NULL,
	[UserID] int NULL
)
GO

CREATE TABLE [dbo].[tbl_Announcements] (
	[Active] bit NULL DEFAULT 0,
	[DefaultReminder] int NULL,
	[Message] nvarchar(max) NULL,
	[MessageID] int NULL,
	[NotifyEnd] bit NULL DEFAULT 0,
	[NotifyStart] bit NULL DEFAULT 0,
	[ScheduleEnd] datetime NULL,
	[ScheduleStart] datetime NULL,
	[Title] nvarchar(255) NULL
)
GO

CREATE TABLE [dbo].[tbl_ApplicationSettings] (
	[ID] int NULL,
	[Description] nvarchar(max) NULL,
	[GroupID] int NULL,
	[Name] nvarchar(255) NULL,
	[Status] int NULL,
	[TypeID] int NULL,
	[Value1] nvarchar(max) NULL,
	[Value2] nvarchar(max) NULL,
	[Value3] nvarchar(max) NULL,
	[Value4] nvarchar(max) NULL
)
GO

CREATE TABLE [dbo].[tbl_ArchiveVolumes] (
	[ArchiveBaseURL] nvarchar(255) NULL,
	[ArchiveDatabase] nvarchar(255) NULL,
	[ArchiveID] int NULL,
	[ArchivePWD] nvarchar(255) NULL,
	[ArchiveServer] nvarchar(255) NULL,
	[ArchiveUID] int NULL
)
GO

CREATE TABLE [dbo].[tbl_AssetManufacturer] (
	[AssetManufacturerID] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
	[AssetManufacturer] nvarchar(255) NULL
)
GO

CREATE TABLE [dbo].[tbl_Assets] (
	[AssetID] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
	[AssetDisplayID] nvarchar(255) NULL,
	[AssetManufacturerID] int NULL,
	[AssetPID] int NULL,
	[AssetStatusID] int NULL,
	[AssetTag] nvarchar(255) NULL,
	[AssetTypeID] int NULL,
	[BDepartment] nvarchar(255) NULL,
	[BDivision] nvarchar(255) NULL,
	[BEmail] nvarchar(255) NULL,
	[BFax] nvarchar(255) NULL,
	[BLocation] nvarchar(255) NULL,
	[BMobile] nvarchar(255) NULL,
	[BPhone] nvarchar(255) NULL,
	[Company] nvarchar(255) NULL,
	[CompanyID] int NULL,
	[CompanyIDGUID] nvarchar(255) NULL,
	[ComputerName] nvarchar(255) NULL,
	[Configuration] nvarchar(255) NULL,
	[ContactID] int NULL,
	[ContactIDGUID] nvarchar(255) NULL,
	[CurrentValue] money NULL,
	[DateEntered] datetime NULL,
	[FirstName] nvarchar(255) NULL,
	[IsBeingServiced] bit NULL DEFAULT 0,
	[IsComputer] bit NULL DEFAULT 0,
	[IsUnderWarranty] bit NULL DEFAULT 0,
	[JobTitle] nvarchar(255) NULL,
	[KnownAs] nvarchar(255) NULL,
	[LastUpdated] datetime NULL,
	[LeasedFrom] nvarchar(255) NULL,
	[LeaseExpiryDate] datetime NULL,
	[LeaseSchedule] nvarchar(255) NULL,
	[LeaseStartDate] datetime NULL,
	[Location] nvarchar(255) NULL,
	[MiddleName] nvarchar(255) NULL,
	[Model] nvarchar(255) NULL,
	[Notes] nvarchar(max) NULL,
	[PurchaseDate] datetime NULL,
	[PurchaseInvoice] nvarchar(255) NULL,
	[PurchasePrice] money NULL,
	[SaleDate] datetime NULL,
	[SaleInvoice] nvarchar(255) NULL,
	[SalePrice] money NULL,
	[SerialNumber] nvarchar(255) NULL,
	[SiteID] int NULL,
	[SoldTo] nvarchar(255) NULL,
	[SoldToID] int NULL,
	[Supplier] nvarchar(255) NULL,
	[SupplierID] int NULL,
	[Surname] nvarchar(255) NULL,
	[SysReplication] int NULL,
	[Title] nvarchar(255) NULL,
	[TotalDepreciation] money NULL,
	[TotalServiceCost] money NULL,
	[WarrantyDetails] nvarchar(max) NULL,
	[WarrantyExpiryDate] datetime NULL,
	[WarrantyStartDate] datetime NULL,
	[WarrantyTypeID] int NULL
)
GO

CREATE TABLE [dbo].[tbl_AssetStatus] (
	[AssetStatusID] int NULL,
	[AssetStatus] nvarchar(255) NULL
)
GO

CREATE TABLE [dbo].[tbl_AssetTypes] (
	[AssetTypeID] int NULL,
	[AssetType] nvarchar(255) NULL
)
GO

CREATE TABLE [dbo].[tbl_AssetWarrantyTypes] (
	[WarrantyTypeID] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
	[WarrantyType] nvarchar(255) NULL
)
GO

CREATE TABLE [dbo].[tbl_CallAssets] (
	[AssetID] int NULL,
	[CallID] int NULL,
	[Removed] int NULL,
	[SiteID] int NULL,
	[SysReplication] int NULL
)
GO

CREATE TABLE [dbo].[tbl_CallAudit] (
	[ActionCount] int NULL,
	[ActionDate] datetime NULL,
	[ActionID] int NULL,
	[CallID] int NULL,
	[Description] nvarchar(max) NULL,
	[Flag] int NULL,
	[Headers] nvarchar(max) NULL,
	[IsUnRead] bit NULL DEFAULT 0,
	[LinkID] int NULL,
	[MailBcc] nvarchar(max) NULL,
	[MailCc] nvarchar(max) NULL,
	[MailFrom] nvarchar(255) NULL,
	[MailTo] nvarchar(max) NULL,
	[Notes] nvarchar(max) NULL,
	[PerformedOn] datetime NULL,
	[ResUserID] int NULL,
	[SendMail] int NULL,
	[SiteID] int NULL,
	[Subject] nvarchar(255) NULL,
	[SysReplication] int NULL,
	[TimeWorked] int NULL,
	[UserID] int NULL
)
GO

CREATE TABLE [dbo].[tbl_CallAuditAttach] (
	[ActionCount] int NULL,
	[CallID] int NULL,
	[FileName] nvarchar(255) NULL,
	[FileObject] varbinary(max) NULL,
	[FileSize] int NULL,
	[SeqNum] int NULL,
	[SiteID] int NULL,
	[SysReplication] int NULL,
	[UpdateGUID] nvarchar(255) NULL
)
GO

CREATE TABLE [dbo].[tbl_CallEscalations] (
	[CallID] int NULL,
	[SysReplication] int NULL,
	[Trigger1] int NULL,
	[Trigger10] int NULL,
	[Trigger2] int NULL,
	[Trigger3] int NULL,
	[Trigger4] int NULL,
	[Trigger5] int NULL,
	[Trigger6] int NULL,
	[Trigger7] int NULL,
	[Trigger8] int NULL,
	[Trigger9] int NULL
)
GO

CREATE TABLE [dbo].[tbl_Calls] (
	[CallID] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
	[ArchiveID] int NULL,
	[CallLocked] int NULL,
	[CallPID] int NULL,
	[CallStatusID] int NULL,
	[CallType] int NULL,
	[CauseCodeID] int NULL,
	[Closed] datetime NULL,
	[ClosedOnCall] int NULL,
	[CloseNotificationOnLog] int NULL,
	[ClosureTypeID] int NULL,
	[CompanyID] int NULL,
	[CompanyIDGUID] nvarchar(255) NULL,
	[CompanyName] nvarchar(255) NULL,
	[Computer] nvarchar(255) NULL,
	[ContactID] int NULL,
	[ContactIDGUID] nvarchar(255) NULL,
	[DateEntered] datetime NULL,
	[Department] nvarchar(255) NULL,
	[Description] nvarchar(max) NULL,
	[Division] nvarchar(255) NULL,
	[DueDate] datetime NULL,
	[DueDateNotification] int NULL,
	[ElapsedTime] int NULL,
	[Email] nvarchar(255) NULL,
	[EmailNotification] int NULL,
	[EstSolDate] datetime NULL,
	[EstSolDateNotification] int NULL,
	[FirstName] nvarchar(255) NULL,
	[GroupID] int NULL,
	[HDUserID] int NULL,
	[ImpactID] int NULL,
	[JobTitle] nvarchar(255) NULL,
	[Key1] int NULL,
	[Key2] int NULL,
	[Key3] int NULL,
	[LastName] nvarchar(255) NULL,
	[LastUpdated] datetime NULL,
	[Location] nvarchar(255) NULL,
	[Notification] int NULL,
	[OpenNotificationOnLog] int NULL,
	[PerformedOn] datetime NULL,
	[Phone] nvarchar(255) NULL,
	[PriorityID] int NULL,
	[ProductID] int NULL,
	[ProductTypeID] int NULL,
	[QueueID] int NULL,
	[ReceivedBy] int NULL,
	[ReqCompanyID] int NULL,
	[ReqCompanyIDGUID] nvarchar(255) NULL,
	[ReqCompanyName] nvarchar(255) NULL,
	[ReqComputer] nvarchar(255) NULL,
	[ReqContactID] int NULL,
	[ReqContactIDGUID] nvarchar(255) NULL,
	[ReqDepartment] nvarchar(255) NULL,
	[ReqDivision] nvarchar(255) NULL,
	[ReqEmail] nvarchar(255) NULL,
	[ReqFirstName] nvarchar(255) NULL,
	[ReqJobTitle] nvarchar(255) NULL,
	[ReqLastName] nvarchar(255) NULL,
	[ReqLocation] nvarchar(255) NULL,
	[ReqPhone] nvarchar(255) NULL,
	[ReqUsername] nvarchar(255) NULL,
	[ResUserID] int NULL,
	[RiskID] int NULL,
	[ServiceAreaID] int NULL,
	[SiteID] int NULL,
	[Solution] nvarchar(max) NULL,
	[SolutionTypeID] int NULL,
	[Subject] nvarchar(255) NULL,
	[SymptomCodeID] int NULL,
	[SysReplication] int NULL,
	[UrgencyID] int NULL,
	[UserID] int NULL,
	[Username] nvarchar(255) NULL
)
GO

CREATE TABLE [dbo].[tbl_CallSchedules] (
	[ScheduleID] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
	[DateEntered] datetime NULL,
	[DayNum] int NULL,
	[DayOfWeek] int NULL,
	[EndDate] datetime NULL,
	[EndDateStatus] int NULL,
	[Every] int NULL,
	[Frequency] int NULL,
	[Fri] int NULL,
	[Mon] int NULL,
	[NextDate] datetime NULL,
	[Repeat] int NULL,
	[RepeatCount] int NULL,
	[RepeatStatus] int NULL,
	[Sat] int NULL,
	[ScheduleName] nvarchar(255) NULL,
	[ScheduleStatus] bit NULL DEFAULT 0,
	[StartDate] datetime NULL,
	[Sun] int NULL,
	[TemplateID] int NULL,
	[Thu] int NULL,
	[Tue] int NULL,
	[Wed] int NULL,
	[Weekdays] int NULL,
	[WeekOfMonth] int NULL
)
GO

CREATE TABLE [dbo].[tbl_CallStatus] (
	[CallStatusID] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
	[CallStatusTitle] nvarchar(255) NULL
)
GO

CREATE TABLE [dbo].[tbl_CallTemplates] (
	[Key1] int NULL,
	[Key2] int NULL,
	[LastUpdated] datetime NULL,
	[TemplateID] int NULL,
	[TemplateName] nvarchar(255) NULL
)
GO

CREATE TABLE [dbo].[tbl_CallType] (
	[CallTypeID] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
	[CallTypeTitle] nvarchar(255) NULL
)
GO

CREATE TABLE [dbo].[tbl_CallUpdateTemplates] (
	[TemplateID] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
	[LastUpdated] datetime NULL,
	[TemplateName] nvarchar(255) NULL
)
GO

CREATE TABLE [dbo].[tbl_CallWatchers] (
	[CallID] int NULL,
	[Email] nvarchar(255) NULL
)
GO

CREATE TABLE [dbo].[tbl_CauseCode] (
	[CauseCodeID] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
	[CauseCode] nvarchar(255) NULL
)
GO

CREATE TABLE [dbo].[tbl_ChangeRequestApprovalLog] (
	[ApprovalLogID] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
	[ApprovalStatusID] int NULL,
	[ChangeRequestID] int NULL,
	[ContactID] int NULL,
	[DateEntered] datetime NULL,
	[Email] nvarchar(255) NULL,
	[FirstName] nvarchar(255) NULL,
	[IsMandatory] bit NULL DEFAULT 0,
	[LastName] nvarchar(255) NULL,
	[LastUpdated] datetime NULL,
	[SeqNum] int NULL
)
GO

CREATE TABLE [dbo].[tbl_ChangeRequestApproverStatus] (
	[ApprovalStatusID] int NULL,
	[ApprovalStatus] nvarchar(255) NULL
)
GO

CREATE TABLE [dbo].[tbl_ChangeRequestAudit] (
	[ActionCount] int NULL,
	[ActionDate] datetime NULL,
	[ActionID] int NULL,
	[ChangeRequestID] int NULL,
	[Description] nvarchar(max) NULL,
	[Flag] int NULL,
	[Headers] nvarchar(max) NULL,
	[IsUnread] bit NULL DEFAULT 0,
	[LinkID] int NULL,
	[MailBcc] nvarchar(max) NULL,
	[MailCc] nvarchar(max) NULL,
	[MailFrom] nvarchar(255) NULL,
	[MailTo] nvarchar(max) NULL,
	[Notes] nvarchar(max) NULL,
	[PerformedOn] datetime NULL,
	[RecordID] int NULL,
	[ResUserID] int NULL,
	[SendMail] bit NULL DEFAULT 0,
	[Subject] nvarchar(255) NULL,
	[TimeWorked] int NULL,
	[UserID] int NULL
)
GO

CREATE TABLE [dbo].[tbl_ChangeRequestAuditAttach] (
	[ActionCount] int NULL,
	[ChangeRequestID] int NULL,
	[FileName] nvarchar(255) NULL,
	[FileObject] varbinary(max) NULL,
	[FileSize] int NULL,
	[SeqNum] int NULL,
	[SiteID] int NULL,
	[SysReplication] int NULL,
	[UpdateGUID] nvarchar(255) NULL
)
GO

CREATE TABLE [dbo].[tbl_ChangeRequestEscalations] (
	[ChangeRequestID] int NULL,
	[SysReplication] int NULL,
	[Trigger1] int NULL,
	[Trigger10] int NULL,
	[Trigger2] int NULL,
	[Trigger3] int NULL,
	[Trigger4] int NULL,
	[Trigger5] int NULL,
	[Trigger6] int NULL,
	[Trigger7] int NULL,
	[Trigger8] int NULL,
	[Trigger9] int NULL
)
GO

CREATE TABLE [dbo].[tbl_ChangeRequestJustificationCode] (
	[ChangeRequestJustificationCodeID] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
	[ChangeRequestJustificationCode] nvarchar(255) NULL
)
GO

CREATE TABLE [dbo].[tbl_ChangeRequestPolicies] (
	[PolicyID] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
	[ChangeRequestTypeID] int NULL,
	[DateEntered] datetime NULL,
	[GroupID] int NULL,
	[IsActive] bit NULL DEFAULT 0,
	[IsWorkingHours] bit NULL DEFAULT 0,
	[Key1] int NULL,
	[Key2] int NULL,
	[Key3] int NULL,
	[LastUpdated] datetime NULL,
	[MinNumApprovers] int NULL,
	[PolicyDetails] nvarchar(max) NULL,
	[PolicyName] nvarchar(255) NULL,
	[PolicyType] int NULL,
	[PriorityID] int NULL,
	[ProductID] int NULL,
	[ProductTypeID] int NULL,
	[QueueID] int NULL,
	[RelativeDueDate] int NULL,
	[ServiceAreaID] int NULL,
	[SymptomCodeID] int NULL
)
GO

CREATE TABLE [dbo].[tbl_ChangeRequestPolicyApprovers] (
	[ContactID] uniqueidentifier NULL,
	[Email] nvarchar(255) NULL,
	[FirstName] nvarchar(255) NULL,
	[IsMandatory] nvarchar(255) NULL,
	[LastName] nvarchar(255) NULL,
	[PolicyID] int NULL,
	[SeqNum] int NULL
)
GO

CREATE TABLE [dbo].[tbl_ChangeRequests] (
	[ChangeRequestID] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
	[ApprovalStatusID] int NULL,
	[ArchiveID] int NULL,
	[CallID] int NULL,
	[CauseCodeID] int NULL,
	[ChangeRequestLocked] int NULL,
	[ChangeRequestPID] int NULL,
	[ChangeRequestStatusID] int NULL,
	[ChangeRequestTypeID] int NULL,
	[Closed] datetime NULL,
	[ClosureTypeID] int NULL,
	[CompanyID] int NULL,
	[CompanyIDGUID] nvarchar(255) NULL,
	[CompanyName] nvarchar(255) NULL,
	[Computer] nvarchar(255) NULL,
	[ContactID] int NULL,
	[ContactIDGUID] nvarchar(255) NULL,
	[DateEntered] datetime NULL,
	[Department] nvarchar(255) NULL,
	[Description] nvarchar(max) NULL,
	[Division] nvarchar(255) NULL,
	[DueDate] datetime NULL,
	[DueDateNotification] int NULL,
	[Email] nvarchar(255) NULL,
	[EstSolDate] datetime NULL,
	[EstSolDateNotification] int NULL,
	[FirstName] nvarchar(255) NULL,
	[GroupID] int NULL,
	[ImpactID] int NULL,
	[JobTitle] nvarchar(255) NULL,
	[Key1] int NULL,
	[Key2] int NULL,
	[Key3] int NULL,
	[LastName] nvarchar(255) NULL,
	[LastUpdated] datetime NULL,
	[Location] nvarchar(255) NULL,
	[MinNumApprovers] nvarchar(255) NULL,
	[PerformedOn] datetime NULL,
	[Phone] nvarchar(255) NULL,
	[PolicyDecisionCompletedDate] datetime NULL,
	[PolicyID] int NULL,
	[PolicyType] int NULL,
	[PriorityID] int NULL,
	[ProblemID] int NULL,
	[ProductID] int NULL,
	[ProductTypeID] int NULL,
	[QueueID] int NULL,
	[ReceivedByID] int NULL,
	[ReqCompanyID] int NULL,
	[ReqCompanyIDGUID] nvarchar(255) NULL,
	[ReqCompanyName] nvarchar(255) NULL,
	[ReqComputer] nvarchar(255) NULL,
	[ReqContactID] int NULL,
	[ReqContactIDGUID] nvarchar(255) NULL,
	[ReqDepartment] nvarchar(255) NULL,
	[ReqDivision] nvarchar(255) NULL,
	[ReqEmail] nvarchar(255) NULL,
	[ReqFirstName] nvarchar(255) NULL,
	[ReqJobTitle] nvarchar(255) NULL,
	[ReqLastName] nvarchar(255) NULL,
	[ReqLocation] nvarchar(255) NULL,
	[ReqPhone] nvarchar(255) NULL,
	[ReqUsername] nvarchar(255) NULL,
	[ResUserID] int NULL,
	[RiskID] int NULL,
	[ServiceAreaID] int NULL,
	[Subject] nvarchar(255) NULL,
	[SymptomCodeID] int NULL,
	[SysReplication] int NULL,
	[UrgencyID] int NULL,
	[UserID] int NULL,
	[Username] nvarchar(255) NULL,
	[PostImplementationReview] nvarchar(max) NULL
)
GO

CREATE TABLE [dbo].[tbl_ChangeRequestStatus] (
	[ChangeRequestStatusID] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
	[ChangeRequestStatusTitle] nvarchar(255) NULL
)
GO

CREATE TABLE [dbo].[tbl_ChangeRequestTemplates] (
	[TemplateID] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
	[LastUpdated] datetime NULL,
	[TemplateName] nvarchar(255) NULL
)
GO

CREATE TABLE [dbo].[tbl_ChangeRequestType] (
	[ChangeRequestTypeID] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
	[ChangeRequestTypeTitle] nvarchar(255) NULL
)
GO

CREATE TABLE [dbo].[tbl_ChangeRequestWatchers] (
	[ChangeRequestID] int NULL,
	[Email] nvarchar(255) NULL
)
GO

CREATE TABLE [dbo].[tbl_ClientAccess] (
	[BCity] nvarchar(255) NULL,
	[BComputerNum] nvarchar(255) NULL,
	[BCountry] nvarchar(255) NULL,
	[bCustom1] nvarchar(255) NULL,
	[bCustom2] nvarchar(255) NULL,
	[bCustom3] nvarchar(255) NULL,
	[BEmail] nvarchar(255) NULL,
	[BFax] nvarchar(255) NULL,
	[BMobile] nvarchar(255) NULL,
	[BOrg1] nvarchar(255) NULL,
	[BOrg2] nvarchar(255) NULL,
	[BOrg3] nvarchar(255) NULL,
	[BOrg4] nvarchar(255) NULL,
	[BPhone] nvarchar(255) NULL,
	[BState] nvarchar(255) NULL,
	[BStreet] nvarchar(255) NULL,
	[BWeb] nvarchar(255) NULL,
	[BZip] nvarchar(255) NULL,
	[CID] int NULL,
	[Company] nvarchar(255) NULL,
	[CostCentre] nvarchar(255) NULL,
	[DateEntered] datetime NULL,
	[EmployeeNumber] nvarchar(255) NULL,
	[FirstName] nvarchar(255) NULL,
	[HCity] nvarchar(255) NULL,
	[HCountry] nvarchar(255) NULL,
	[HEmail] nvarchar(255) NULL,
	[HFax] nvarchar(255) NULL,
	[HMobile] nvarchar(255) NULL,
	[HPhone] nvarchar(255) NULL,
	[HState] nvarchar(255) NULL,
	[HStreet] nvarchar(255) NULL,
	[HWeb] nvarchar(255) NULL,
	[HZip] nvarchar(255) NULL,
	[JobTitle] nvarchar(255) NULL,
	[KnownAs] nvarchar(255) NULL,
	[LastUpdated] datetime NULL,
	[MiddleName] nvarchar(255) NULL,
	[Notes] nvarchar(max) NULL,
	[Password] nvarchar(255) NULL,
	[RecNum] int NULL,
	[Site] nvarchar(255) NULL,
	[Status] bit NULL DEFAULT 0,
	[Surname] nvarchar(255) NULL,
	[tCustom1] nvarchar(255) NULL,
	[tCustom2] nvarchar(255) NULL,
	[tCustom3] nvarchar(255) NULL,
	[Title] nvarchar(255) NULL,
	[Username] nvarchar(255) NULL
)
GO

CREATE TABLE [dbo].[tbl_ClosureType] (
	[ClosureTypeID] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
	[ClosureType] nvarchar(255) NULL
)
GO

CREATE TABLE [dbo].[tbl_Contacts] (
	[BCity] nvarchar(255) NULL,
	[BComputerNum] nvarchar(255) NULL,
	[BCountry] nvarchar(255) NULL,
	[bCustom1] nvarchar(255) NULL,
	[bCustom2] nvarchar(255) NULL,
	[bCustom3] nvarchar(255) NULL,
	[BDepartment] nvarchar(255) NULL,
	[BDivision] nvarchar(255) NULL,
	[BEmail] nvarchar(255) NULL,
	[BFax] nvarchar(255) NULL,
	[BLocation] nvarchar(255) NULL,
	[BMobile] nvarchar(255) NULL,
	[BPhone] nvarchar(255) NULL,
	[BState] nvarchar(255) NULL,
	[BStreet] nvarchar(255) NULL,
	[BWeb] nvarchar(255) NULL,
	[BZip] nvarchar(255) NULL,
	[CID] int NULL,
	[Company] nvarchar(255) NULL,
	[CostCentre] nvarchar(255) NULL,
	[DateEntered] datetime NULL,
	[FirstName] nvarchar(255) NULL,
	[HCity] nvarchar(255) NULL,
	[HCountry] nvarchar(255) NULL,
	[HEmail] nvarchar(255) NULL,
	[HFax] nvarchar(255) NULL,
	[HMobile] nvarchar(255) NULL,
	[HPhone] nvarchar(255) NULL,
	[HState] nvarchar(255) NULL,
	[HStreet] nvarchar(255) NULL,
	[HWeb] nvarchar(255) NULL,
	[HZip] nvarchar(255) NULL,
	[JobTitle] nvarchar(255) NULL,
	[KnownAs] nvarchar(255) NULL,
	[LastUpdated] datetime NULL,
	[MiddleName] nvarchar(255) NULL,
	[Notes] nvarchar(max) NULL,
	[RecNum] int NULL,
	[Site] nvarchar(255) NULL,
	[Status] int NULL,
	[Surname] nvarchar(255) NULL,
	[tCustom1] nvarchar(255) NULL,
	[tCustom2] nvarchar(255) NULL,
	[tCustom3] nvarchar(255) NULL,
	[Title] nvarchar(255) NULL,
	[Username] nvarchar(255) NULL
)
GO

CREATE TABLE [dbo].[tbl_Counters] (
	[RecID] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
	[UnmanagedContacts] int NULL
)
GO

CREATE TABLE [dbo].[tbl_CultureInfo] (
	[DisplayName] nvarchar(255) NULL,
	[Name] nvarchar(255) NULL
)
GO

CREATE TABLE [dbo].[tbl_CurrentVersion] (
	[CurrentVersion] nvarchar(255) NULL
)
GO

CREATE TABLE [dbo].[tbl_CustomControlData] (
	[CustomFieldID] int NULL,
	[CustomTabID] int NULL,
	[ParentID] uniqueidentifier NULL,
	[ParentTypeID] int NULL
)
GO

CREATE TABLE [dbo].[tbl_CustomControlFields] (
	[ControlID] int NULL,
	[CustomTabID] int NULL,
	[FieldChoices] nvarchar(255) NULL,
	[FieldCssStyle] nvarchar(255) NULL,
	[FieldDataType] int NULL,
	[FieldID] int NULL,
	[FieldLabel] nvarchar(255) NULL,
	[FieldMaxCharacters] int NULL,
	[FieldMinCharacters] int NULL,
	[FieldName] nvarchar(255) NULL,
	[FieldSeqOrder] int NULL,
	[FieldStatus] bit NULL DEFAULT 0,
	[FieldType] int NULL,
	[LookupFieldID] nvarchar(255) NULL,
	[LookupFieldName] nvarchar(255) NULL,
	[LookupTable] nvarchar(255) NULL,
	[ParentTypeID] int NULL,
	[TableLookup] bit NULL DEFAULT 0
)
GO

CREATE TABLE [dbo].[tbl_CustomControls] (
	[ControlID] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
	[ControlPath] nvarchar(255) NULL,
	[CustomData] varbinary(max) NULL,
	[DefaultTabName] nvarchar(255) NULL,
	[ParentTypeID] int NULL,
	[Status] bit NULL DEFAULT 0,
	[TabBodyName] nvarchar(255) NULL,
	[TabBodyNumCols] int NULL,
	[TabID] int NULL,
	[TabName] nvarchar(255) NULL
)
GO

CREATE TABLE [dbo].[tbl_Documents] (
	[DocumentID] int NULL,
	[DateEntered] datetime NULL,
	[EnteredUserID] int NULL,
	[Filename] nvarchar(255) NULL,
	[FileObject] varbinary(max) NULL,
	[FileSize] int NULL,
	[LastUpdated] datetime NULL,
	[ParentID] int NULL,
	[PrimaryClassificationID] int NULL,
	[PublishingStatus] int NULL,
	[SiteID] int NULL,
	[SysReplication] int NULL,
	[TypeID] int NULL,
	[UpdatedUserID] int NULL,
	[Version] int NULL
)
GO

CREATE TABLE [dbo].[tbl_EventCategories] (
	[CategoryID] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
	[CategoryDesc] nvarchar(255) NULL,
	[CategoryTitle] nvarchar(255) NULL,
	[FacebookBcc] nvarchar(255) NULL,
	[FacebookBody] int NULL,
	[FacebookCc] nvarchar(255) NULL,
	[FacebookFrom] nvarchar(255) NULL,
	[FacebookSubject] int NULL,
	[FacebookTo] nvarchar(255) NULL,
	[NewsBody] nvarchar(max) NULL,
	[NewsTitle] nvarchar(255) NULL,
	[TwitterBcc] nvarchar(255) NULL,
	[TwitterBody] int NULL,
	[TwitterCc] nvarchar(255) NULL,
	[TwitterFrom] nvarchar(255) NULL,
	[TwitterSubject] int NULL,
	[TwitterTo] nvarchar(255) NULL
)
GO

CREATE TABLE [dbo].[tbl_EventQueuePublishing] (
	[EventID] int NULL,
	[QueueID] int NULL
)
GO

CREATE TABLE [dbo].[tbl_Events] (
	[EventID] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
	[CategoryID] int NULL,
	[EventEndDate] datetime NULL,
	[EventItem] nvarchar(255) NULL,
	[EventStartDate] datetime NULL,
	[EventTitle] nvarchar(255) NULL,
	[QueueID] int NULL
)
GO

CREATE TABLE [dbo].[tbl_FileTypes] (
	[FileTypeID] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
	[FileExtension] nvarchar(255) NULL,
	[IconFile] nvarchar(255) NULL,
	[MimeType] nvarchar(255) NULL,
	[SendAsAttachment] bit NULL DEFAULT 0
)
GO

CREATE TABLE [dbo].[tbl_Groups] (
	[GroupID] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
	[GroupDesc] nvarchar(255) NULL,
	[GroupName] nvarchar(255) NULL,
	[GroupStatus] bit NULL DEFAULT 0
)
GO

CREATE TABLE [dbo].[tbl_HotNews] (
	[CategoryID] int NULL,
	[DateEntered] datetime NULL,
	[EnablePublicAccess] bit NULL DEFAULT 0,
	[NewsColour] int NULL,
	[NewsEndDate] datetime NULL,
	[NewsID] int NULL,
	[NewsItem] nvarchar(255) NULL,
	[NewsPublish] int NULL,
	[NewsStartDate] datetime NULL,
	[NewsTitle] nvarchar(255) NULL
)
GO

CREATE TABLE [dbo].[tbl_HotNewsCategories] (
	[CategoryID] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
	[CategoryDesc] nvarchar(255) NULL,
	[CategoryTitle] nvarchar(255) NULL,
	[FacebookBcc] nvarchar(255) NULL,
	[FacebookBody] int NULL,
	[FacebookCc] nvarchar(255) NULL,
	[FacebookFrom] nvarchar(255) NULL,
	[FacebookSubject] int NULL,
	[FacebookTo] nvarchar(255) NULL,
	[TwitterBcc] nvarchar(255) NULL,
	[TwitterBody] int NULL,
	[TwitterCc] nvarchar(255) NULL,
	[TwitterFrom] nvarchar(255) NULL,
	[TwitterSubject] int NULL,
	[TwitterTo] nvarchar(255) NULL
)
GO

CREATE TABLE [dbo].[tbl_HotNewsQueuePublishing] (
	[NewsID] int NULL,
	[QueueID] int NULL
)
GO

CREATE TABLE [dbo].[tbl_Images] (
	[ImageID] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
	[ContentType] int NULL,
	[DateEntered] datetime NULL,
	[ImageFile] nvarchar(255) NULL,
	[ImageHeight] int NULL,
	[ImageName] nvarchar(255) NULL,
	[ImageSize] int NULL,
	[ImageWidth] int NULL,
	[LastHeight] nvarchar(255) NULL,
	[LastUpdated] datetime NULL,
	[LastWidth] nvarchar(255) NULL,
	[LevelID] int NULL,
	[LinkedID] int NULL,
	[LinkID] int NULL,
	[Publish] int NULL,
	[Title] nvarchar(255) NULL,
	[TypeID] int NULL
)
GO

CREATE TABLE [dbo].[tbl_Impact] (
	[ImpactID] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
	[Impact] nvarchar(255) NULL
)
GO

CREATE TABLE [dbo].[tbl_IxvadorAssetAttachments] (
	[AssetID] int NULL,
	[AttachmentTypeID] int NULL,
	[DateEntered] datetime NULL,
	[Filename] nvarchar(255) NULL,
	[FileObject] varbinary(max) NULL,
	[FileSize] int NULL,
	[LastUpdated] datetime NULL,
	[SeqNum] int NULL,
	[SiteID] int NULL,
	[SysReplication] int NULL
)
GO

CREATE TABLE [dbo].[tbl_IxvadorAssets] (
	[AssetID] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
	[AssetDisplayID] nvarchar(255) NULL,
	[AssetPID] int NULL,
	[AssetStatusID] int NULL,
	[AssetTag] nvarchar(255) NULL,
	[AssetTypeID] int NULL,
	[BOrg1] nvarchar(255) NULL,
	[ComputerName] nvarchar(255) NULL,
	[Configuration] nvarchar(255) NULL,
	[FirstName] nvarchar(255) NULL,
	[LastUpdated] datetime NULL,
	[Location] nvarchar(255) NULL,
	[Model] nvarchar(255) NULL,
	[SerialNumber] int NULL,
	[Surname] nvarchar(255) NULL
)
GO

CREATE TABLE [dbo].[tbl_IxvadorAssets_Agent_Software] (
	[AssetID] int NULL,
	[CheckLicenses] bit NULL DEFAULT 0,
	[LicenseFiles] nvarchar(255) NULL,
	[LicenseKeys] nvarchar(255) NULL,
	[Licenses] int NULL,
	[LicensesDetected] int NULL,
	[LicenseType] nvarchar(255) NULL,
	[MediaQuantity] int NULL,
	[StorageLocation] nvarchar(255) NULL,
	[StorageName] nvarchar(255) NULL
)
GO

CREATE TABLE [dbo].[tbl_IxvadorAssets_Agent_Software_File] (
	[AssetID] int NULL,
	[FileID] int NULL,
	[FileName] nvarchar(255) NULL
)
GO

CREATE TABLE [dbo].[tbl_IxvadorAssets_Agent_Software_Inventory] (
	[AssetID] int NULL,
	[ClientID] int NULL,
	[FileId] int NULL
)
GO

CREATE TABLE [dbo].[tbl_IxvadorAssets_Agent_Software_Product] (
	[AssetID] int NULL,
	[ProductName] nvarchar(255) NULL,
	[ProductVersion] nvarchar(255) NULL
)
GO

CREATE TABLE [dbo].[tbl_IxvadorAssets_Computer_AntiVirus] (
	[AssetID] int NULL,
	[DisplayName] nvarchar(255) NULL,
	[IsEnabled] bit NULL DEFAULT 0,
	[IsUpToDate] datetime NULL,
	[SeqNum] int NULL
)
GO

CREATE TABLE [dbo].[tbl_IxvadorAssets_Computer_Disk_Data] (
	[AssetID] int NULL,
	[DeviceID] int NULL,
	[InterfaceType] nvarchar(255) NULL,
	[Model] nvarchar(255) NULL,
	[SeqNum] int NULL,
	[Size] int NULL
)
GO

CREATE TABLE [dbo].[tbl_IxvadorAssets_Computer_Enclosure_Data] (
	[AssetID] int NULL,
	[SerialNumber] int NULL
)
GO

CREATE TABLE [dbo].[tbl_IxvadorAssets_Computer_LogicalDisk_Data] (
	[AssetID] int NULL,
	[FreeSpace] int NULL,
	[Name] nvarchar(255) NULL,
	[SeqNum] int NULL,
	[Size] int NULL
)
GO

CREATE TABLE [dbo].[tbl_IxvadorAssets_Computer_Memory_Data] (
	[AssetID] int NULL,
	[TotalPhysicalMemory] int NULL
)
GO

CREATE TABLE [dbo].[tbl_IxvadorAssets_Computer_Network_Data] (
	[AssetID] int NULL,
	[DefaultIPGateway] nvarchar(255) NULL,
	[DHCPEnabled] bit NULL DEFAULT 0,
	[DHCPServer] nvarchar(255) NULL,
	[IPAddress] nvarchar(255) NULL,
	[IPSubnet] nvarchar(255) NULL,
	[MACAddress] nvarchar(255) NULL,
	[SeqNum] int NULL
)
GO

CREATE TABLE [dbo].[tbl_IxvadorAssets_Computer_Processor_Data] (
	[AssetID] int NULL,
	[CurrentClockSpeed] nvarchar(255) NULL,
	[DeviceID] int NULL,
	[Manufacturer] nvarchar(255) NULL,
	[Name] nvarchar(255) NULL,
	[SeqNum] int NULL,
	[Version] nvarchar(255) NULL
)
GO

CREATE TABLE [dbo].[tbl_IxvadorAssets_Computer_Sound_Data] (
	[AssetID] int NULL,
	[ProductName] nvarchar(255) NULL
)
GO

CREATE TABLE [dbo].[tbl_IxvadorAssets_Computer_System_Data] (
	[AssetID] int NULL,
	[BiosVersion] nvarchar(255) NULL,
	[ChassisType] int NULL,
	[Description] nvarchar(max) NULL,
	[Domain] nvarchar(255) NULL,
	[Manufacturer] nvarchar(255) NULL,
	[MediaType] int NULL,
	[Model] nvarchar(255) NULL,
	[Name] nvarchar(255) NULL,
	[NumberOfProcessors] nvarchar(255) NULL,
	[OSName] nvarchar(255) NULL,
	[Roles] nvarchar(255) NULL,
	[SystemType] int NULL,
	[UserName] nvarchar(255) NULL
)
GO

CREATE TABLE [dbo].[tbl_IxvadorAssets_Computer_Video_Controller_Data] (
	[AdapterRAM] int NULL,
	[AssetID] int NULL,
	[CurrentHorizontalResolution] nvarchar(max) NULL,
	[CurrentRefreshRate] money NULL,
	[CurrentVerticalResolution] nvarchar(max) NULL,
	[Description] nvarchar(max) NULL,
	[SeqNum] int NULL,
	[VideoModeDescription] nvarchar(max) NULL
)
GO

CREATE TABLE [dbo].[tbl_IxvadorAssetStatus] (
	[AssetStatusID] int NULL,
	[AssetStatus] nvarchar(255) NULL
)
GO

CREATE TABLE [dbo].[tbl_ixvadorAssetTypes] (
	[AssetTypeID] int NULL,
	[AssetType] nvarchar(255) NULL,
	[IconFile] nvarchar(255) NULL
)
GO

CREATE TABLE [dbo].[tbl_ixvadorCampaigns] (
	[CampaignID] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
	[CampaignData] nvarchar(255) NULL,
	[CampaignName] nvarchar(255) NULL,
	[CampaignTypeID] int NULL,
	[CreatedBy] int NULL,
	[DateEntered] datetime NULL,
	[Description] nvarchar(max) NULL,
	[LastUpdated] datetime NULL,
	[LastUpdatedBy] int NULL
)
GO

CREATE TABLE [dbo].[tbl_ixvadorReports] (
	[ReportID] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
	[CreatedBy] int NULL,
	[DateEntered] datetime NULL,
	[Description] nvarchar(max) NULL,
	[LastUpdated] datetime NULL,
	[LastUpdatedBy] int NULL,
	[ReportData] varbinary(max) NULL,
	[ReportName] nvarchar(max) NULL
)
GO

CREATE TABLE [dbo].[tbl_ixvadorTutorials] (
	[TutorialID] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
	[DateEntered] datetime NULL,
	[EnablePublicAccess] bit NULL DEFAULT 0,
	[EnteredByID] int NULL,
	[IsPublished] bit NULL DEFAULT 0,
	[LastUpdated] datetime NULL,
	[TutorialTitle] nvarchar(255) NULL,
	[UpdatedByID] int NULL
)
GO

CREATE TABLE [dbo].[tbl_ixvadorTutorialSlides] (
	[SlideID] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
	[SlideBody] nvarchar(max) NULL,
	[SlideOrder] int NULL,
	[SlideTitle] nvarchar(255) NULL,
	[TutorialID] int NULL
)
GO

CREATE TABLE [dbo].[tbl_kbarticles] (
	[ArticleID] int NULL,
	[ArticleDate] datetime NULL,
	[ArticleGroup1] nvarchar(255) NULL,
	[ArticleGroup2] nvarchar(255) NULL,
	[ArticleGroup3] nvarchar(255) NULL,
	[ArticleGroup4] nvarchar(255) NULL,
	[ArticleGroup5] nvarchar(255) NULL,
	[ArticleNum] int NULL,
	[ArticleTitle] nvarchar(255) NULL,
	[ArticleUpdate] datetime NULL,
	[CategoryID] int NULL,
	[EnablePublicAccess] bit NULL DEFAULT 0,
	[KBID] int NULL,
	[PublishSection1] bit NULL DEFAULT 0,
	[PublishSection2] bit NULL DEFAULT 0,
	[PublishSection3] bit NULL DEFAULT 0,
	[PublishSection4] bit NULL DEFAULT 0,
	[PublishSection5] bit NULL DEFAULT 0,
	[PublishSection6] bit NULL DEFAULT 0,
	[PublishSection7] bit NULL DEFAULT 0,
	[QueueID] int NULL,
	[Section1] nvarchar(255) NULL,
	[Section2] nvarchar(255) NULL,
	[Section3] nvarchar(255) NULL,
	[Section4] nvarchar(255) NULL,
	[Section5] nvarchar(255) NULL,
	[Section6] nvarchar(255) NULL,
	[Section7] nvarchar(255) NULL
)
GO

CREATE TABLE [dbo].[tbl_kbarticlesattach] (
	[ArticleID] int NULL,
	[DateEntered] datetime NULL,
	[FileName] nvarchar(255) NULL,
	[FileObject] varbinary(max) NULL,
	[FileSize] int NULL,
	[LastUpdated] datetime NULL,
	[SeqNum] int NULL,
	[SiteID] int NULL,
	[SysReplication] int NULL
)
GO

CREATE TABLE [dbo].[tbl_kbcategory] (
	[CategoryID] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
	[CategoryTitle] nvarchar(255) NULL,
	[KBID] int NULL
)
GO

CREATE TABLE [dbo].[tbl_kbcounters] (
	[RecID] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
	[ArticleCount] int NULL
)
GO

CREATE TABLE [dbo].[tbl_kbkeysets] (
	[KBKeySetID] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
	[ArticleID] int NULL,
	[PrimaryKeyID] int NULL,
	[QueueID] int NULL,
	[SecondaryKeyID] int NULL,
	[TertiaryKeyID] int NULL
)
GO

CREATE TABLE [dbo].[tbl_kblog] (
	[ArticleID] int NULL,
	[ArticleDNA] int NULL,
	[ArticleHits] int NULL,
	[ArticleNo] int NULL,
	[ArticleYes] int NULL
)
GO

CREATE TABLE [dbo].[tbl_kbqueuepublishing] (
	[ArticleID] int NULL,
	[QueueID] int NULL
)
GO

CREATE TABLE [dbo].[tbl_kbsections] (
	[SectionID] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
	[KBID] int NULL,
	[Section1] nvarchar(255) NULL,
	[Section2] nvarchar(255) NULL,
	[Section3] nvarchar(255) NULL,
	[Section4] nvarchar(255) NULL,
	[Section5] nvarchar(255) NULL,
	[Section6] nvarchar(255) NULL,
	[Section7] nvarchar(255) NULL
)
GO

CREATE TABLE [dbo].[tbl_MailBoxes] (
	[MailboxID] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
	[MailboxAuthMode] int NULL,
	[MailboxPassword] nvarchar(255) NULL,
	[MailboxPort] int NULL,
	[MailboxProfile] nvarchar(255) NULL,
	[MailboxQueueID] int NULL,
	[MailboxSSL] int NULL,
	[MailProtocol] int NULL,
	[MailServer] nvarchar(255) NULL,
	[MailServerTimeout] int NULL,
	[Status] int NULL
)
GO

CREATE TABLE [dbo].[tbl_NewCallQueueWatchers] (
	[QueueID] int NULL,
	[Email] nvarchar(255) NULL
)
GO

CREATE TABLE [dbo].[tbl_NewChangeRequestQueueWatchers] (
	[QueueID] int NULL,
	[Email] nvarchar(255) NULL
)
GO

CREATE TABLE [dbo].[tbl_NewProblemQueueWatchers] (
	[QueueID] int NULL,
	[Email] nvarchar(255) NULL
)
GO

CREATE TABLE [dbo].[tbl_Other_Settings] (
	[ID] int NULL,
	[Description] nvarchar(max) NULL,
	[GroupID] int NULL,
	[Name] nvarchar(255) NULL,
	[Status] int NULL,
	[TypeID] int NULL,
	[Value1] nvarchar(max) NULL,
	[Value2] nvarchar(max) NULL,
	[Value3] nvarchar(max) NULL,
	[Value4] nvarchar(max) NULL
)
GO

CREATE TABLE [dbo].[tbl_PhoneRouteLogs] (
	[CallerID] int NULL,
	[CallID] int NULL,
	[DateEntered] datetime NULL,
	[KeyPress] nvarchar(255) NULL,
	[Language] nvarchar(255) NULL,
	[Location] nvarchar(255) NULL,
	[NoCall] nvarchar(255) NULL,
	[ShowContacts] bit NULL DEFAULT 0,
	[ShowKBKeySets] bit NULL DEFAULT 0,
	[TemplateID] int NULL,
	[UserEntry] nvarchar(255) NULL,
	[UserEntryMode] nvarchar(255) NULL
)
GO

CREATE TABLE [dbo].[tbl_PIAContactTraining] (
	[ContactID] uniqueidentifier NULL,
	[CourseID] int NULL,
	[CourseName] nvarchar(255) NULL,
	[LicenseExpiry] datetime NULL
)
GO

CREATE TABLE [dbo].[tbl_PIACourses] (
	[CourseID] int NULL
)
GO

CREATE TABLE [dbo].[tbl_PortalSettings] (
	[ID] int NULL,
	[Description] nvarchar(max) NULL,
	[GroupID] int NULL,
	[InstanceID] int NULL,
	[Name] nvarchar(255) NULL,
	[Status] int NULL,
	[TypeID] int NULL,
	[Value1] nvarchar(max) NULL,
	[Value2] nvarchar(max) NULL,
	[Value3] nvarchar(max) NULL,
	[Value4] nvarchar(max) NULL
)
GO

CREATE TABLE [dbo].[tbl_PrimaryKeys] (
	[PrimaryKeyID] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
	[PrimaryKey] nvarchar(255) NULL
)
GO

CREATE TABLE [dbo].[tbl_Priority] (
	[PriorityID] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
	[PriorityDesc] nvarchar(255) NULL
)
GO

CREATE TABLE [dbo].[tbl_ProblemAudit] (
	[ActionCount] int NULL,
	[ActionDate] datetime NULL,
	[ActionID] int NULL,
	[Description] nvarchar(max) NULL,
	[Flag] int NULL,
	[Headers] nvarchar(max) NULL,
	[IsUnread] bit NULL DEFAULT 0,
	[LinkID] int NULL,
	[MailBcc] nvarchar(max) NULL,
	[MailCc] nvarchar(max) NULL,
	[MailFrom] nvarchar(255) NULL,
	[MailTo] nvarchar(max) NULL,
	[Notes] nvarchar(max) NULL,
	[PerformedOn] datetime NULL,
	[ProblemID] int NULL,
	[ResUserID] int NULL,
	[SendMail] bit NULL DEFAULT 0,
	[Subject] nvarchar(255) NULL,
	[TimeWorked] int NULL,
	[UserID] int NULL
)
GO

CREATE TABLE [dbo].[tbl_ProblemAuditAttach] (
	[ActionCount] int NULL,
	[FileName] nvarchar(255) NULL,
	[FileObject] varbinary(max) NULL,
	[FileSize] int NULL,
	[ProblemID] int NULL,
	[SeqNum] int NULL,
	[SiteID] int NULL,
	[SysReplication] int NULL,
	[UpdateGUID] nvarchar(255) NULL
)
GO

CREATE TABLE [dbo].[tbl_ProblemEscalations] (
	[ProblemID] int NULL,
	[SysReplication] int NULL,
	[Trigger1] int NULL,
	[Trigger10] int NULL,
	[Trigger2] int NULL,
	[Trigger3] int NULL,
	[Trigger4] int NULL,
	[Trigger5] int NULL,
	[Trigger6] int NULL,
	[Trigger7] int NULL,
	[Trigger8] int NULL,
	[Trigger9] int NULL
)
GO

CREATE TABLE [dbo].[tbl_Problems] (
	[ProblemID] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
	[ArchiveID] int NULL,
	[CauseCodeID] int NULL,
	[Closed] datetime NULL,
	[ClosureTypeID] int NULL,
	[CompanyIDGUID] nvarchar(255) NULL,
	[DateEntered] datetime NULL,
	[Description] nvarchar(max) NULL,
	[DueDate] datetime NULL,
	[DueDateNotification] int NULL,
	[Email] nvarchar(255) NULL,
	[FirstName] nvarchar(255) NULL,
	[GroupID] int NULL,
	[ImpactID] int NULL,
	[Key1] int NULL,
	[Key2] int NULL,
	[Key3] int NULL,
	[LastName] nvarchar(255) NULL,
	[LastUpdated] datetime NULL,
	[Location] nvarchar(255) NULL,
	[PerformedOn] datetime NULL,
	[PriorityID] int NULL,
	[ProblemLocked] int NULL,
	[ProblemPID] int NULL,
	[ProblemStatusID] int NULL,
	[ProblemTypeID] int NULL,
	[ProductID] int NULL,
	[ProductTypeID] int NULL,
	[QueueID] int NULL,
	[ReceivedByID] int NULL,
	[ResUserID] int NULL,
	[ServiceAreaID] int NULL,
	[Solution] nvarchar(max) NULL,
	[Subject] nvarchar(255) NULL,
	[SymptomCodeID] int NULL,
	[SysReplication] int NULL,
	[UserID] int NULL,
	[CompanyName] nvarchar(255) NULL,
	[Computer] nvarchar(255) NULL,
	[Department] nvarchar(255) NULL,
	[Division] nvarchar(255) NULL,
	[Phone] nvarchar(255) NULL,
	[ReqCompanyName] nvarchar(255) NULL,
	[ReqComputer] nvarchar(255) NULL,
	[ReqDepartment] nvarchar(255) NULL,
	[ReqDivision] nvarchar(255) NULL,
	[ReqEmail] nvarchar(255) NULL,
	[ReqFirstName] nvarchar(255) NULL,
	[ReqLastName] nvarchar(255) NULL,
	[ReqLocation] nvarchar(255) NULL,
	[ReqPhone] nvarchar(255) NULL,
	[ReqUsername] nvarchar(255) NULL,
	[Username] nvarchar(255) NULL
)
GO

CREATE TABLE [dbo].[tbl_ProblemStatus] (
	[ProblemStatusID] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
	[ProblemStatusTitle] nvarchar(255) NULL
)
GO

CREATE TABLE [dbo].[tbl_ProblemTemplates] (
	[TemplateID] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
	[LastUpdated] datetime NULL,
	[TemplateName] nvarchar(255) NULL
)
GO

CREATE TABLE [dbo].[tbl_ProblemType] (
	[ProblemTypeID] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
	[ProblemTypeTitle] nvarchar(255) NULL
)
GO

CREATE TABLE [dbo].[tbl_ProblemWatchers] (
	[ProblemID] int NULL,
	[Email] nvarchar(255) NULL
)
GO

CREATE TABLE [dbo].[tbl_Product] (
	[ProductID] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
	[Product] nvarchar(255) NULL
)
GO

CREATE TABLE [dbo].[tbl_ProductType] (
	[ProductTypeID] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
	[ProductType] nvarchar(255) NULL
)
GO

CREATE TABLE [dbo].[tbl_QueueDueDates] (
	[AbsoluteMins] bit NULL DEFAULT 0,
	[DisplayLabel] bit NULL DEFAULT 0,
	[NumMins] int NULL,
	[PriorityID] int NULL,
	[QueueID] int NULL
)
GO

CREATE TABLE [dbo].[tbl_QueueEscalations] (
	[QueueID] int NULL,
	[AlertTime] nvarchar(255) NULL,
	[EscalationLevel] int NULL,
	[Recipients] nvarchar(255) NULL
)
GO

CREATE TABLE [dbo].[tbl_QueueGroups] (
	[GroupID] int NULL,
	[QueueID] int NULL
)
GO

CREATE TABLE [dbo].[tbl_QueueGroupUsers] (
	[GroupID] int NULL,
	[QueueID] int NULL,
	[UserID] int NULL
)
GO

CREATE TABLE [dbo].[tbl_QueueGroupWatchers] (
	[Email] nvarchar(255) NULL,
	[GroupID] int NULL,
	[QueueID] int NULL
)
GO

CREATE TABLE [dbo].[tbl_QueueKeySets] (
	[KeySetID] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
	[Message] nvarchar(max) NULL,
	[PrimaryKeyID] int NULL,
	[Priority] int NULL,
	[QueueID] int NULL,
	[SecondaryKeyID] int NULL,
	[TemplateID] int NULL,
	[TertiaryKeyID] int NULL,
	[UpdateTemplateID] int NULL
)
GO

CREATE TABLE [dbo].[tbl_Queues] (
	[QueueID] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
	[DDAlert] nvarchar(255) NULL,
	[DefaultGroupID] int NULL,
	[DefaultUserID] int NULL,
	[EndHour] int NULL,
	[EndMin] int NULL,
	[ESDAlert] nvarchar(255) NULL,
	[OnlyWeekdays] bit NULL DEFAULT 0,
	[OpenConfirmationOnAutoLog] nvarchar(255) NULL,
	[PrimaryAddress] nvarchar(255) NULL,
	[PrimaryDisplayName] nvarchar(255) NULL,
	[PriorityStart] int NULL,
	[QueueDesc] nvarchar(255) NULL,
	[QueueName] nvarchar(255) NULL,
	[QueueSignature] nvarchar(max) NULL,
	[QueueStatus] bit NULL DEFAULT 0,
	[SecondaryAddress] nvarchar(255) NULL,
	[SecondaryDisplayName] nvarchar(255) NULL,
	[StartHour] int NULL,
	[StartMin] int NULL,
	[TimeShift] nvarchar(255) NULL
)
GO

CREATE TABLE [dbo].[tbl_QueueUsers] (
	[QueueID] int NULL,
	[SecProfileID] int NULL,
	[UserID] int NULL
)
GO

CREATE TABLE [dbo].[tbl_QueueWatchers] (
	[QueueID] int NULL,
	[Email] nvarchar(255) NULL
)
GO

CREATE TABLE [dbo].[tbl_ReceivedBy] (
	[ReceivedByID] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
	[ReceivedByTitle] nvarchar(255) NULL
)
GO

CREATE TABLE [dbo].[tbl_RecordAssets] (
	[AssetID] int NULL,
	[RecordID] int NULL,
	[RecordTypeID] int NULL,
	[Removed] int NULL,
	[SiteID] int NULL,
	[SysReplication] int NULL
)
GO

CREATE TABLE [dbo].[tbl_RecordForms] (
	[ContactID] uniqueidentifier NULL,
	[FormID] int NULL,
	[InstanceID] int NULL,
	[OrganizationID] uniqueidentifier NULL,
	[RecordID] int NULL,
	[RecordTypeID] int NULL
)
GO

CREATE TABLE [dbo].[tbl_RecordKBArticles] (
	[ArticleID] int NULL,
	[RecordID] int NULL,
	[RecordTypeID] int NULL
)
GO

CREATE TABLE [dbo].[tbl_RecordLinks] (
	[RecordLinkID] int NULL,
	[RecordID] int NULL,
	[RecordLinkTypeID] int NULL,
	[RecordTypeID] int NULL,
	[SiteID] int NULL,
	[SysReplication] int NULL
)
GO

CREATE TABLE [dbo].[tbl_RecordReview] (
	[RecordID] int NULL,
	[RecordTypeID] int NULL,
	[IsForReview] bit NULL DEFAULT 0,
	[SeqNum] int NULL
)
GO

CREATE TABLE [dbo].[tbl_RecordSheets] (
	[DateEntered] datetime NULL,
	[InstanceID] int NULL,
	[LastUpdated] datetime NULL,
	[RecordID] int NULL,
	[RecordTypeID] int NULL,
	[SheetID] int NULL,
	[SheetName] nvarchar(255) NULL
)
GO

CREATE TABLE [dbo].[tbl_RecordTemplatesActions] (
	[TemplateID] int NULL,
	[ActionTemplateID] int NULL,
	[InstanceID] int NULL,
	[LoggedRelativeToID] int NULL,
	[LoggedRelativeToValue] int NULL,
	[NotificationWhenLogged] bit NULL DEFAULT 0,
	[RecordTypeID] int NULL,
	[RelativeToID] int NULL,
	[RelativeToValue] int NULL
)
GO

CREATE TABLE [dbo].[tbl_RecordTemplatesAssets] (
	[AssetID] int NULL,
	[RecordTypeID] int NULL,
	[TemplateID] int NULL
)
GO

CREATE TABLE [dbo].[tbl_RecordTemplatesForms] (
	[FormID] int NULL,
	[InstanceID] int NULL,
	[RecordTypeID] int NULL,
	[TemplateID] int NULL
)
GO

CREATE TABLE [dbo].[tbl_RecordTemplatesSheets] (
	[InstanceID] int NULL,
	[RecordTypeID] int NULL,
	[SheetTemplateID] int NULL,
	[TemplateID] int NULL
)
GO

CREATE TABLE [dbo].[tbl_RecordTypes] (
	[RecordTypeID] int NULL,
	[RecordType] nvarchar(255) NULL
)
GO

CREATE TABLE [dbo].[tbl_Reports] (
	[ReportID] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
	[CreatedBy] int NULL,
	[Description] nvarchar(max) NULL,
	[LastUpdated] datetime NULL,
	[Report] nvarchar(max) NULL,
	[ReportName] nvarchar(max) NULL,
	[ReportTypeID] int NULL,
	[Security] int NULL,
	[Status] int NULL
)
GO

CREATE TABLE [dbo].[tbl_ReportSchedules] (
	[ScheduleID] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
	[DateEntered] datetime NULL,
	[DayNum] int NULL,
	[DayOfWeek] int NULL,
	[EndDate] datetime NULL,
	[EndDateStatus] int NULL,
	[Every] int NULL,
	[ExportReportAs] int NULL,
	[Frequency] int NULL,
	[Fri] int NULL,
	[MailBcc] nvarchar(max) NULL,
	[MailCc] nvarchar(max) NULL,
	[MailTo] nvarchar(max) NULL,
	[Mon] int NULL,
	[NextDate] datetime NULL,
	[Repeat] int NULL,
	[RepeatCount] int NULL,
	[RepeatStatus] int NULL,
	[ReportID] int NULL,
	[ReportParameters] nvarchar(max) NULL,
	[Sat] int NULL,
	[ScheduleName] nvarchar(255) NULL,
	[ScheduleStatus] bit NULL DEFAULT 0,
	[StartDate] datetime NULL,
	[Sun] int NULL,
	[Thu] int NULL,
	[Tue] int NULL,
	[Wed] int NULL,
	[Weekdays] int NULL,
	[WeekOfMonth] int NULL
)
GO

CREATE TABLE [dbo].[tbl_Risk] (
	[RiskID] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
	[Risk] nvarchar(255) NULL
)
GO

CREATE TABLE [dbo].[tbl_RootCauseCode] (
	[RootCauseCodeID] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
	[RootCauseCode] nvarchar(255) NULL
)
GO

CREATE TABLE [dbo].[tbl_RoutingRules] (
	[RuleID] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
	[CallTypeID] int NULL,
	[CauseCodeID] int NULL,
	[DateEntered] datetime NULL,
	[GroupID] int NULL,
	[ImpactID] int NULL,
	[Key1] int NULL,
	[Key2] int NULL,
	[Key3] int NULL,
	[LastUpdated] datetime NULL,
	[OpenConfirmation] bit NULL DEFAULT 0,
	[PriorityID] int NULL,
	[ProductID] int NULL,
	[ProductTypeID] int NULL,
	[QueueID] int NULL,
	[RiskID] int NULL,
	[RuleName] nvarchar(255) NULL,
	[RuleOrder] nvarchar(255) NULL,
	[ServiceAreaID] int NULL,
	[Status] bit NULL DEFAULT 0,
	[SymptomCodeID] int NULL,
	[TemplateID] int NULL,
	[UrgencyID] int NULL,
	[UserID] int NULL
)
GO

CREATE TABLE [dbo].[tbl_RoutingRuleTypeData] (
	[RecID] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
	[RuleData] nvarchar(255) NULL,
	[RuleID] int NULL,
	[RuleTypeID] int NULL
)
GO

CREATE TABLE [dbo].[tbl_RoutingRuleTypes] (
	[RuleTypeID] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
	[Status] int NULL
)
GO

CREATE TABLE [dbo].[tbl_SecondaryKeys] (
	[SecondaryKeyID] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
	[SecondaryKey] nvarchar(255) NULL
)
GO

CREATE TABLE [dbo].[tbl_SecurityProfiles] (
	[SecProfileID] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
	[ManageCalls] int NULL,
	[ManageChangeRequests] int NULL,
	[ManageEvents] int NULL,
	[ManageHotNews] int NULL,
	[ManageKnowledgeBase] int NULL,
	[ManageProblems] int NULL,
	[ProfileDesc] nvarchar(255) NULL,
	[ProfileName] nvarchar(255) NULL,
	[UnlockCalls] int NULL
)
GO

CREATE TABLE [dbo].[tbl_ServiceArea] (
	[ServiceAreaID] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
	[ServiceArea] nvarchar(255) NULL
)
GO

CREATE TABLE [dbo].[tbl_ServiceCatalogue] (
	[ServiceID] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
	[CallTemplateID] int NULL,
	[InstanceID] int NULL,
	[IsPublished] bit NULL DEFAULT 0,
	[ServiceCategoryID] int NULL,
	[ServiceIconID] int NULL,
	[ServiceName] nvarchar(255) NULL,
	[UpdateTemplateID] int NULL
)
GO

CREATE TABLE [dbo].[tbl_ServiceCatalogueIcons] (
	[ServiceIconID] int NULL,
	[ServiceIcon] nvarchar(255) NULL
)
GO

CREATE TABLE [dbo].[tbl_ServiceState] (
	[RecID] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
	[BelroLorReplication] datetime NULL,
	[BelroLorScheduler] datetime NULL,
	[belroLorSchedulerRestart] bit NULL DEFAULT 0,
	[DalvaRia] datetime NULL,
	[dalvaRiaRestart] bit NULL DEFAULT 0,
	[ObnoTia] datetime NULL,
	[obnoTiaRestart] bit NULL DEFAULT 0
)
GO

CREATE TABLE [dbo].[tbl_Sites] (
	[SiteID] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
	[isMasterSite] bit NULL DEFAULT 0
)
GO

CREATE TABLE [dbo].[tbl_SLAMapping] (
	[UID] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
	[BDepartment] nvarchar(255) NULL,
	[BDivision] nvarchar(255) NULL,
	[Company] nvarchar(255) NULL,
	[CostCentre] nvarchar(255) NULL,
	[Site] nvarchar(255) NULL,
	[SLA] nvarchar(255) NULL
)
GO

CREATE TABLE [dbo].[tbl_SolutionTypes] (
	[SolutionTypeID] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
	[SolutionTypeText] nvarchar(max) NULL
)
GO

CREATE TABLE [dbo].[tbl_ST_JourneyManagementRecords] (
	[RecordID] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
	[Company] nvarchar(255) NULL,
	[CompanyIDGUID] nvarchar(255) NULL,
	[ContactIDGUID] nvarchar(255) NULL,
	[FirstName] nvarchar(255) NULL,
	[LastName] nvarchar(255) NULL,
	[State] nvarchar(255) NULL,
	[UnitNumber] nvarchar(255) NULL,
	[VehicleRego] nvarchar(255) NULL
)
GO

CREATE TABLE [dbo].[tbl_ST_JourneyManagementRecordTrips] (
	[TripID] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
	[DepartureLocationID] int NULL,
	[DepartureTime] datetime NULL,
	[DestinationLocationID] int NULL,
	[DestinationTime] datetime NULL,
	[RecordID] int NULL,
	[SeqNum] int NULL,
	[TripDuration] int NULL
)
GO

CREATE TABLE [dbo].[tbl_ST_Locations] (
	[LocationID] int NULL,
	[Location] nvarchar(255) NULL
)
GO

CREATE TABLE [dbo].[tbl_SymptomCode] (
	[SymptomCodeID] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
	[SymptomCode] nvarchar(255) NULL
)
GO

CREATE TABLE [dbo].[tbl_SystemActions] (
	[ActionID] int NULL,
	[ActionName] nvarchar(255) NULL,
	[Watchers] int NULL
)
GO

CREATE TABLE [dbo].[tbl_SystemActionTemplates] (
	[ActionID] int NULL,
	[PrimaryIsWatcher] int NULL,
	[QueueID] int NULL,
	[SecondaryIsWatcher] int NULL,
	[TemplateID] int NULL,
	[Watchers] int NULL
)
GO

CREATE TABLE [dbo].[tbl_SystemLabels] (
	[LabelID] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
	[CustomLabel] nvarchar(255) NULL,
	[SystemLabel] nvarchar(255) NULL
)
GO

CREATE TABLE [dbo].[tbl_SystemTables] (
	[RecID] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
	[CanAdd] bit NULL DEFAULT 0,
	[CanDelete] bit NULL DEFAULT 0,
	[DisplayName] nvarchar(255) NULL,
	[FieldName] nvarchar(255) NULL,
	[IsIdentity] bit NULL DEFAULT 0,
	[Length] int NULL,
	[Status] int NULL,
	[TableID] int NULL,
	[TableName] nvarchar(255) NULL
)
GO

CREATE TABLE [dbo].[tbl_TagRoutingRules] (
	[TagRoutingID] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
	[CreatedBy] int NULL,
	[DateEntered] datetime NULL,
	[id] nvarchar(255) NULL,
	[LastUpdated] datetime NULL,
	[LastUpdatedBy] int NULL,
	[OpenConfirmation] bit NULL DEFAULT 0,
	[RelativeTime] nvarchar(255) NULL,
	[RelativeTo] nvarchar(255) NULL,
	[RepeaterEnd] nvarchar(255) NULL,
	[RepeaterStart] nvarchar(255) NULL,
	[TagEnd] nvarchar(255) NULL,
	[TagRoutingData] nvarchar(255) NULL,
	[TagRoutingName] nvarchar(255) NULL,
	[TagRoutingOrder] int NULL,
	[TagRoutingStatus] bit NULL DEFAULT 0,
	[TagStart] nvarchar(255) NULL,
	[TaskTemplate] nvarchar(max) NULL
)
GO

CREATE TABLE [dbo].[tbl_TemplateAttachments] (
	[ActionCount] int NULL,
	[FileName] nvarchar(255) NULL,
	[FileObject] varbinary(max) NULL,
	[FileSize] int NULL,
	[SeqNum] int NULL,
	[SiteID] int NULL,
	[SysReplication] int NULL,
	[TemplateID] int NULL,
	[TemplateTypeID] int NULL,
	[UpdateGUID] nvarchar(255) NULL
)
GO

CREATE TABLE [dbo].[tbl_TertiaryKeys] (
	[TertiaryKeyID] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
	[TertiaryKey] nvarchar(255) NULL
)
GO

CREATE TABLE [dbo].[tbl_Timesheet] (
	[RecordID] int NULL,
	[MondayDate] datetime NULL,
	[Notes] nvarchar(max) NULL,
	[NumMinutes1] int NULL,
	[NumMinutes2] int NULL,
	[NumMinutes3] int NULL,
	[NumMinutes4] int NULL,
	[NumMinutes5] int NULL,
	[NumMinutes6] int NULL,
	[NumMinutes7] int NULL,
	[RecordTypeID] int NULL,
	[TaskID] int NULL,
	[UserID] int NULL
)
GO

CREATE TABLE [dbo].[tbl_TimesheetUsers] (
	[RecordID] int NULL,
	[RecordTypeID] int NULL,
	[UserID] int NULL
)
GO

CREATE TABLE [dbo].[tbl_Timezone] (
	[TimezoneLabel] nvarchar(255) NULL,
	[TimezoneName] nvarchar(255) NULL,
	[TimezoneOffsetMinutes] int NULL
)
GO

CREATE TABLE [dbo].[tbl_Urgency] (
	[UrgencyID] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
	[Urgency] nvarchar(255) NULL
)
GO

CREATE TABLE [dbo].[tbl_UserAvailability] (
	[ActionCount] int NULL,
	[DueDate] datetime NULL,
	[IsAvailable] bit NULL DEFAULT 0,
	[Notes] nvarchar(max) NULL,
	[RecordID] int NULL,
	[RecordTypeID] int NULL,
	[TemplateID] int NULL
)
GO

CREATE TABLE [dbo].[tbl_UserLockout] (
	[UserID] int NULL,
	[LastAttemptDate] datetime NULL,
	[RetryAttempts] int NULL
)
GO

CREATE TABLE [dbo].[tbl_Users] (
	[UserID] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
	[AccountResetCode] nvarchar(255) NULL,
	[Address1] nvarchar(255) NULL,
	[AliasUsername] nvarchar(255) NULL,
	[Archived] bit NULL DEFAULT 0,
	[AuthenticationToken] nvarchar(255) NULL,
	[CallLookup] int NULL,
	[CanBeAssignedJobs] bit NULL DEFAULT 0,
	[CanManageAssets] bit NULL DEFAULT 0,
	[CanManageLibrary] bit NULL DEFAULT 0,
	[CannotChangePassword] bit NULL DEFAULT 0,
	[CanRunAdminReports] bit NULL DEFAULT 0,
	[CanRunReports] bit NULL DEFAULT 0,
	[City] nvarchar(255) NULL,
	[Country] nvarchar(255) NULL,
	[Customisation] nvarchar(max) NULL,
	[DefaultQueueID] int NULL,
	[Email] nvarchar(255) NULL,
	[FirstName] nvarchar(255) NULL,
	[Home] nvarchar(255) NULL,
	[JobTitle] nvarchar(255) NULL,
	[LastLogon] datetime NULL,
	[LastName] nvarchar(255) NULL,
	[LoggedIn] bit NULL DEFAULT 0,
	[LogonStatus] bit NULL DEFAULT 0,
	[Mobile] nvarchar(255) NULL,
	[MustChangePassword] bit NULL DEFAULT 0,
	[Notes] nvarchar(max) NULL,
	[Organisation] nvarchar(255) NULL,
	[Page] nvarchar(255) NULL,
	[Password] nvarchar(255) NULL,
	[PasswordLastUpdated] datetime NULL,
	[PasswordNeverExpires] bit NULL DEFAULT 0,
	[Signature] nvarchar(max) NULL,
	[State] nvarchar(255) NULL,
	[Title] nvarchar(255) NULL,
	[UserCode] nvarchar(255) NULL,
	[Username] nvarchar(255) NULL,
	[UserRegion] nvarchar(255) NULL,
	[UserTheme] nvarchar(255) NULL,
	[UserTimezone] nvarchar(255) NULL,
	[UserType] int NULL,
	[Work] nvarchar(255) NULL,
	[Zip] nvarchar(255) NULL
)
GO

CREATE TABLE [dbo].[tbl_VCRMAccountCodes] (
	[AccountCodeID] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
	[AccountCode] nvarchar(255) NULL
)
GO

CREATE TABLE [dbo].[tbl_VCRMAccountStatus] (
	[AccountStatusID] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
	[AccountStatus] nvarchar(255) NULL
)
GO

CREATE TABLE [dbo].[tbl_VCRMAddresses] (
	[AddressID] uniqueidentifier NULL,
	[Address1] nvarchar(255) NULL,
	[Address2] nvarchar(255) NULL,
	[Address3] nvarchar(255) NULL,
	[AddressName] nvarchar(255) NULL,
	[AddressNumber] int NULL,
	[AddressTypeID] int NULL,
	[City] nvarchar(255) NULL,
	[CountryID] int NULL,
	[CreatedBy] int NULL,
	[DateEntered] datetime NULL,
	[EmailAddress1] nvarchar(255) NULL,
	[EmailAddress2] nvarchar(255) NULL,
	[EmailAddress3] nvarchar(255) NULL,
	[Fax1] nvarchar(255) NULL,
	[Fax2] nvarchar(255) NULL,
	[FTPSiteURL] nvarchar(255) NULL,
	[IsMailingAddress] bit NULL DEFAULT 0,
	[IsPrivate] bit NULL DEFAULT 0,
	[LastUpdated] datetime NULL,
	[LastUpdatedBy] int NULL,
	[ParentID] uniqueidentifier NULL,
	[ParentTypeID] int NULL,
	[StateID] int NULL,
	[Telephone1] nvarchar(255) NULL,
	[Telephone2] nvarchar(255) NULL,
	[Telephone3] nvarchar(255) NULL,
	[WebsiteURL] nvarchar(255) NULL,
	[Zip] nvarchar(255) NULL,
	[LinkToOrganization] bit NULL DEFAULT 0,
	[ScheduledMaintenance] datetime NULL,
	[ScheduledMaintenanceNotes] nvarchar(max) NULL
)
GO

CREATE TABLE [dbo].[tbl_VCRMAddressTypes] (
	[AddressTypeID] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
	[AddressType] nvarchar(255) NULL
)
GO

CREATE TABLE [dbo].[tbl_VCRMAttachments] (
	[CreatedBy] int NULL,
	[DateEntered] datetime NULL,
	[FileName] nvarchar(255) NULL,
	[FileObject] varbinary(max) NULL,
	[FileSize] int NULL,
	[RecordID] int NULL,
	[RecordTypeID] int NULL,
	[SeqNum] int NULL
)
GO

CREATE TABLE [dbo].[tbl_VCRMCategorySets] (
	[CategorySetID] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
	[ParentTypeID] int NULL,
	[PrimaryCategoryID] int NULL,
	[SecondaryCategoryID] int NULL
)
GO

CREATE TABLE [dbo].[tbl_VCRMContact] (
	[ContactID] uniqueidentifier NULL,
	[CreatedBy] int NULL,
	[EmployeeID] int NULL,
	[FirstName] nvarchar(255) NULL,
	[IsDisabled] bit NULL DEFAULT 0,
	[LastName] nvarchar(255) NULL,
	[LastUpdated] datetime NULL,
	[LastUpdatedBy] int NULL,
	[MiddleName] nvarchar(255) NULL,
	[OwningGroupID] int NULL,
	[RecordLockedBy] int NULL,
	[ScheduledMaintenance] datetime NULL,
	[ScheduledMaintenanceNotes] nvarchar(max) NULL,
	[ToBeDeleted] bit NULL DEFAULT 0,
	[Username] nvarchar(255) NULL,
	[KnownAs] nvarchar(255) NULL,
	[Salutation] nvarchar(255) NULL,
	[Postnominals] nvarchar(255) NULL,
	[Password] nvarchar(255) NULL,
	[ContactTypeID] int NULL,
	[GenderID] int NULL,
	[MaritalID] int NULL,
	[RatingID] int NULL,
	[ContactMethodID] int NULL,
	[Birthday] datetime NULL,
	[Anniversary] datetime NULL,
	[SpousesName] nvarchar(255) NULL,
	[Notes] nvarchar(max) NULL,
	[DoNotEMail] bit NULL DEFAULT 0,
	[DoNotMail] bit NULL DEFAULT 0,
	[DoNotPhone] bit NULL DEFAULT 0,
	[DoNotFax] bit NULL DEFAULT 0,
	[CanLogon] bit NULL DEFAULT 0,
	[CanManageProfile] bit NULL DEFAULT 0,
	[Culture] nvarchar(255) NULL,
	[Timezone] nvarchar(255) NULL,
	[SupportEmail] nvarchar(255) NULL,
	[SupportSubject] nvarchar(255) NULL,
	[TrackJob] bit NULL DEFAULT 0,
	[TrackName] bit NULL DEFAULT 0,
	[DateEntered] datetime NULL
)
GO

CREATE TABLE [dbo].[tbl_VCRMContactCategory] (
	[ContactID] uniqueidentifier NULL,
	[LevelID] int NULL,
	[PrimaryCategoryID] int NULL,
	[SecondaryCategoryID] int NULL
)
GO

CREATE TABLE [dbo].[tbl_VCRMContactMethods] (
	[ContactMethodID] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
	[ContactMethod] nvarchar(255) NULL
)
GO

CREATE TABLE [dbo].[tbl_VCRMContactOrganization] (
	[ContactID] uniqueidentifier NULL,
	[AddressID] uniqueidentifier NULL,
	[AssistantName] nvarchar(255) NULL,
	[AssistantPhone] nvarchar(255) NULL,
	[CreatedBy] int NULL,
	[DateEntered] datetime NULL,
	[EmployeeID] nvarchar(255) NULL,
	[IsPrimaryOrganization] bit NULL DEFAULT 0,
	[JobTitle] nvarchar(255) NULL,
	[LastUpdated] datetime NULL,
	[LastUpdatedBy] int NULL,
	[ManagerName] nvarchar(255) NULL,
	[ManagerPhone] nvarchar(255) NULL,
	[Name1] nvarchar(255) NULL,
	[Notes] nvarchar(max) NULL,
	[OrganizationID] uniqueidentifier NULL,
	[OrganizationLevel1] nvarchar(255) NULL,
	[OrganizationLevel2] nvarchar(255) NULL,
	[OrganizationLevel3] nvarchar(255) NULL,
	[OrganizationLevel4] nvarchar(255) NULL,
	[OrganizationNumber] int NULL,
	[ScheduledMaintenance] datetime NULL,
	[ScheduledMaintenanceNotes] nvarchar(max) NULL
)
GO

CREATE TABLE [dbo].[tbl_VCRMContactPhoto] (
	[ContactID] uniqueidentifier NULL,
	[ContentType1] nvarchar(255) NULL,
	[ImageBinary1] varbinary(max) NULL,
	[ImageFileName1] nvarchar(255) NULL,
	[ImageHeight1] int NULL,
	[ImageSize1] int NULL,
	[ImageWidth1] int NULL,
	[ShowPhoto1] bit NULL DEFAULT 0
)
GO

CREATE TABLE [dbo].[tbl_VCRMContactPrimaryCategory] (
	[PrimaryCategoryID] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
	[PrimaryCategory] nvarchar(255) NULL
)
GO

CREATE TABLE [dbo].[tbl_VCRMContacts] (
	[FirstName] nvarchar(255) NULL,
	[LastName] nvarchar(255) NULL
)
GO

CREATE TABLE [dbo].[tbl_VCRMContactSecondaryCategory] (
	[SecondaryCategoryID] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
	[SecondaryCategory] nvarchar(255) NULL
)
GO

CREATE TABLE [dbo].[tbl_VCRMContactType] (
	[ContactTypeID] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
	[ContactType] nvarchar(255) NULL
)
GO

CREATE TABLE [dbo].[tbl_VCRMContractFinancials] (
	[TransactionID] int NULL
)
GO

CREATE TABLE [dbo].[tbl_VCRMContracts] (
	[ContractID] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
	[Confidentiality] nvarchar(255) NULL,
	[ContactID] uniqueidentifier NULL,
	[ContractAmount] float NULL,
	[ContractNum] nvarchar(255) NULL,
	[ContractRef] nvarchar(255) NULL,
	[ContractStatusID] int NULL,
	[ContractTitle] nvarchar(255) NULL,
	[ContractType] nvarchar(255) NULL,
	[ContractTypeID] int NULL,
	[CreatedBy] int NULL,
	[CurrentCost] float NULL,
	[DateEntered] datetime NULL,
	[Description] nvarchar(max) NULL,
	[Discount] float NULL,
	[EndDate] datetime NULL,
	[Indemnification] nvarchar(255) NULL,
	[InsCertDate] datetime NULL,
	[InsCertNDays] int NULL,
	[InvoiceNumber] nvarchar(255) NULL,
	[LastUpdated] datetime NULL,
	[LastUpdatedBy] int NULL,
	[License] nvarchar(255) NULL,
	[MonthlyCost] float NULL,
	[Notes] nvarchar(max) NULL,
	[NotifyDays] int NULL,
	[OrganizationID] uniqueidentifier NULL,
	[OwnerID] int NULL,
	[Ownership] nvarchar(255) NULL,
	[PONumber] nvarchar(255) NULL,
	[PriceRevDate] datetime NULL,
	[PriceRevNDays] int NULL,
	[RevDate] datetime NULL,
	[RevNDays] int NULL,
	[SignedByID] int NULL,
	[StartDate] datetime NULL,
	[Termination] nvarchar(255) NULL,
	[Terms] nvarchar(255) NULL,
	[Warranty] nvarchar(255) NULL
)
GO

CREATE TABLE [dbo].[tbl_VCRMContractStatus] (
	[ContractStatusID] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
	[ContractStatus] nvarchar(255) NULL
)
GO

CREATE TABLE [dbo].[tbl_VCRMContractTypes] (
	[ContractTypeID] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
	[ContractType] nvarchar(255) NULL
)
GO

CREATE TABLE [dbo].[tbl_VCRMCorrespondence] (
	[CorrespondenceID] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
	[ActionID] int NULL,
	[ContactID] uniqueidentifier NULL,
	[CorrespondenceCategoryID] int NULL,
	[DateEntered] datetime NULL,
	[MailBcc] nvarchar(max) NULL,
	[MailCc] nvarchar(max) NULL,
	[MailFrom] nvarchar(255) NULL,
	[MailTo] nvarchar(max) NULL,
	[Message] nvarchar(max) NULL,
	[OrganizationID] uniqueidentifier NULL,
	[SendMail] bit NULL DEFAULT 0,
	[Subject] nvarchar(255) NULL
)
GO

CREATE TABLE [dbo].[tbl_VCRMCorrespondenceAttachments] (
	[CorrespondenceID] uniqueidentifier NULL,
	[DateEntered] datetime NULL,
	[FileName] nvarchar(255) NULL,
	[FileObject] varbinary(max) NULL,
	[FileSize] int NULL,
	[SeqNum] int NULL,
	[UpdateGUID] nvarchar(255) NULL
)
GO

CREATE TABLE [dbo].[tbl_VCRMCorrespondenceAttachmentTemp] (
	[DateEntered] datetime NULL,
	[FileName] nvarchar(255) NULL,
	[FileObject] varbinary(max) NULL,
	[FileSize] int NULL,
	[SeqNum] int NULL,
	[UpdateGUID] nvarchar(255) NULL
)
GO

CREATE TABLE [dbo].[tbl_VCRMCorrespondenceCategory] (
	[CategoryID] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
	[CategoryName] nvarchar(255) NULL,
	[CssStyleClass] nvarchar(255) NULL
)
GO

CREATE TABLE [dbo].[tbl_VCRMCorrespondenceTemplates] (
	[CorrespondenceCategoryID] int NULL,
	[CorrespondenceTypeID] int NULL,
	[LastUpdated] datetime NULL,
	[MailBcc] nvarchar(max) NULL,
	[MailCc] nvarchar(max) NULL,
	[MailTo] nvarchar(max) NULL,
	[Message] nvarchar(max) NULL,
	[Subject] nvarchar(255) NULL,
	[TemplateID] int NULL,
	[TemplateName] nvarchar(255) NULL
)
GO

CREATE TABLE [dbo].[tbl_VCRMCorrespondenceType] (
	[CorrespondenceTypeID] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
	[CorrespondenceType] nvarchar(255) NULL
)
GO

CREATE TABLE [dbo].[tbl_VCRMCounters] (
	[RecID] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
	[RecordID] int NULL
)
GO

CREATE TABLE [dbo].[tbl_VCRMCountries] (
	[CountryID] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
	[CountryCode] nvarchar(255) NULL,
	[CountryName] nvarchar(255) NULL
)
GO

CREATE TABLE [dbo].[tbl_VCRMCreditTerms] (
	[CreditTermID] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
	[CreditTerms] nvarchar(255) NULL
)
GO

CREATE TABLE [dbo].[tbl_VCRMCustomControlData] (
	[ParentTypeID] int NULL,
	[CustomData] varbinary(max) NULL,
	[CustomFieldID] int NULL,
	[CustomTabID] int NULL,
	[ParentID] uniqueidentifier NULL
)
GO

CREATE TABLE [dbo].[tbl_VCRMCustomControlFields] (
	[CustomTabID] int NULL,
	[FieldChoices] nvarchar(255) NULL,
	[FieldCssStyle] nvarchar(255) NULL,
	[FieldID] int NULL,
	[FieldLabel] nvarchar(255) NULL,
	[FieldName] nvarchar(255) NULL,
	[FieldSeqOrder] int NULL,
	[FieldStatus] int NULL,
	[FieldType] int NULL,
	[LookupFieldID] int NULL,
	[LookupFieldName] nvarchar(255) NULL,
	[LookupTable] nvarchar(255) NULL,
	[TableLookup] nvarchar(255) NULL
)
GO

CREATE TABLE [dbo].[tbl_VCRMCustomControls] (
	[ParentTypeID] int NULL,
	[Status] int NULL,
	[TabBodyName] nvarchar(255) NULL,
	[TabBodyNumCols] nvarchar(255) NULL,
	[TabID] int NULL
)
GO

CREATE TABLE [dbo].[tbl_VCRMDistributionGroupMembers] (
	[ContactID] uniqueidentifier NULL,
	[DistributionGroupID] int NULL
)
GO

CREATE TABLE [dbo].[tbl_VCRMDistributionGroups] (
	[DistributionGroupID] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
	[DistributionGroup] nvarchar(255) NULL
)
GO

CREATE TABLE [dbo].[tbl_VCRMDocumentCategory] (
	[CategoryID] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
	[CategoryName] nvarchar(255) NULL
)
GO

CREATE TABLE [dbo].[tbl_VCRMDocumentRelease] (
	[ReleaseID] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
	[ReleaseName] nvarchar(255) NULL
)
GO

CREATE TABLE [dbo].[tbl_VCRMDocuments] (
	[DocumentID] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
	[Archive] bit NULL DEFAULT 0,
	[CategoryID] int NULL,
	[ContactID] uniqueidentifier NULL,
	[CreatedBy] int NULL,
	[DateEntered] datetime NULL,
	[Filename] nvarchar(255) NULL,
	[FileObject] varbinary(max) NULL,
	[FileSize] int NULL,
	[IsPrivate] bit NULL DEFAULT 0,
	[LastUpdated] datetime NULL,
	[LastUpdatedBy] int NULL,
	[OrganizationID] uniqueidentifier NULL,
	[ParentID] int NULL,
	[PublishStatus] bit NULL DEFAULT 0,
	[ReleaseID] int NULL,
	[Title] nvarchar(255) NULL,
	[TypeID] int NULL,
	[Version] nvarchar(255) NULL
)
GO

CREATE TABLE [dbo].[tbl_VCRMFunction] (
	[FunctionID] uniqueidentifier NULL,
	[FunctionDate] datetime NULL,
	[FunctionName] nvarchar(255) NULL,
	[ToBeDeleted] bit NULL DEFAULT 0,
	[VenueID] int NULL
)
GO

CREATE TABLE [dbo].[tbl_VCRMFunctionCategory] (
	[FunctionCategoryID] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
	[FunctionCategory] nvarchar(255) NULL
)
GO

CREATE TABLE [dbo].[tbl_VCRMGender] (
	[GenderID] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
	[Gender] nvarchar(255) NULL
)
GO

CREATE TABLE [dbo].[tbl_VCRMIndustry] (
	[IndustryID] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
	[Industry] nvarchar(255) NULL
)
GO

CREATE TABLE [dbo].[tbl_VCRMLeadSource] (
	[LeadSourceID] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
	[LeadSource] nvarchar(255) NULL
)
GO

CREATE TABLE [dbo].[tbl_VCRMMaritalStatus] (
	[MaritalID] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
	[MaritalStatus] int NULL
)
GO

CREATE TABLE [dbo].[tbl_VCRMNotes] (
	[NoteID] uniqueidentifier NULL,
	[Body] nvarchar(max) NULL,
	[CreatedBy] int NULL,
	[DateEntered] datetime NULL,
	[LastUpdated] datetime NULL,
	[LastUpdatedBy] int NULL,
	[ParentID] uniqueidentifier NULL,
	[ParentTypeID] int NULL,
	[Subject] nvarchar(255) NULL
)
GO

CREATE TABLE [dbo].[tbl_VCRMOrganization] (
	[OrganizationID] uniqueidentifier NULL,
	[CreatedBy] int NULL,
	[IsDisabled] bit NULL DEFAULT 0,
	[LastUpdated] datetime NULL,
	[LastUpdatedBy] int NULL,
	[LogoFilename] nvarchar(255) NULL,
	[LogoHeight] int NULL,
	[LogoImage] varbinary(max) NULL,
	[LogoSize] int NULL,
	[LogoWidth] int NULL,
	[Name1] nvarchar(255) NULL,
	[Name2] nvarchar(255) NULL,
	[PrimaryContactID] uniqueidentifier NULL,
	[RecordLockedBy] int NULL,
	[ScheduledMaintenance] datetime NULL,
	[ScheduledMaintenanceNotes] nvarchar(max) NULL,
	[ToBeDeleted] bit NULL DEFAULT 0,
	[Description] nvarchar(max) NULL,
	[AccountManagerID] int NULL,
	[LeadSourceID] int NULL,
	[OrganizationTypeID] int NULL,
	[IndustryID] int NULL,
	[ContactMethodID] int NULL,
	[RatingID] int NULL,
	[DoNotEMail] bit NULL DEFAULT 0,
	[DoNotMail] bit NULL DEFAULT 0,
	[DoNotPhone] bit NULL DEFAULT 0,
	[DoNotFax] bit NULL DEFAULT 0,
	[DateEntered] datetime NULL
)
GO

CREATE TABLE [dbo].[tbl_VCRMOrganizationCategory] (
	[LevelID] int NULL,
	[OrganizationID] uniqueidentifier NULL,
	[PrimaryCategoryID] int NULL,
	[SecondaryCategoryID] int NULL
)
GO

CREATE TABLE [dbo].[tbl_VCRMOrganizationPrimaryCategory] (
	[PrimaryCategoryID] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
	[PrimaryCategory] nvarchar(255) NULL
)
GO

CREATE TABLE [dbo].[tbl_VCRMOrganizationSecondaryCategory] (
	[SecondaryCategoryID] int NULL,
	[SecondaryCategory] nvarchar(255) NULL
)
GO

CREATE TABLE [dbo].[tbl_VCRMOrganizationType] (
	[OrganizationTypeID] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
	[OrganizationType] nvarchar(255) NULL
)
GO

CREATE TABLE [dbo].[tbl_VCRMQuoteAddresses] (
	[Address] nvarchar(255) NULL,
	[Address1] nvarchar(255) NULL,
	[Address2] nvarchar(255) NULL,
	[AddressCategory] int NULL,
	[AddressName] nvarchar(255) NULL,
	[AddressType] int NULL,
	[AddressTypeID] int NULL,
	[City] nvarchar(255) NULL,
	[CountryName] nvarchar(255) NULL,
	[Name] nvarchar(255) NULL,
	[QuoteID] int NULL,
	[StateName] nvarchar(255) NULL,
	[Zip] nvarchar(255) NULL
)
GO

CREATE TABLE [dbo].[tbl_VCRMQuoteAttachments] (
	[ContentType] nvarchar(255) NULL,
	[EnableStatus] bit NULL DEFAULT 0,
	[FileName] nvarchar(255) NULL,
	[FileObject] varbinary(max) NULL,
	[FileSize] int NULL,
	[QuoteID] int NULL,
	[TypeID] int NULL
)
GO

CREATE TABLE [dbo].[tbl_VCRMQuoteCurrency] (
	[CurrencyCodeID] int NULL,
	[CurrencyCode] nvarchar(255) NULL
)
GO

CREATE TABLE [dbo].[tbl_VCRMQuoteItems] (
	[QuoteItemID] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
	[Code] nvarchar(255) NULL,
	[Description] nvarchar(max) NULL,
	[PriceModifier] decimal(18,2) NULL,
	[Quantity] decimal(18,2) NULL,
	[QuoteID] int NULL,
	[TaxRate] money NULL,
	[UnitCost] money NULL,
	[UnitPrice] money NULL
)
GO

CREATE TABLE [dbo].[tbl_VCRMQuotes] (
	[QuoteID] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
	[LastUpdated] datetime NULL,
	[Name] nvarchar(255) NULL,
	[QuoteStatusID] int NULL,
	[QuoteTotal] float NULL,
	[Shipping] nvarchar(255) NULL,
	[ShippingCost] float NULL
)
GO

CREATE TABLE [dbo].[tbl_VCRMQuoteSettings] (
	[QuoteID] int NULL,
	[ConvertToInvoice] bit NULL DEFAULT 0,
	[CurrencyID] int NULL,
	[CustomFooterImage] varbinary(max) NULL,
	[CustomFooterText] int NULL,
	[CustomHeaderImage] varbinary(max) NULL,
	[CustomiseFooter] nvarchar(255) NULL,
	[CustomiseHeader] nvarchar(255) NULL,
	[DefaultsEnabled] bit NULL DEFAULT 0,
	[Email] nvarchar(255) NULL,
	[FooterText] nvarchar(max) NULL,
	[HideAddress] bit NULL DEFAULT 0,
	[OrganisationNumber] int NULL,
	[Phone] nvarchar(255) NULL,
	[ValidFor] nvarchar(255) NULL
)
GO

CREATE TABLE [dbo].[tbl_VCRMQuoteStatus] (
	[QuoteStatusID] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
	[QuoteStatusTitle] nvarchar(255) NULL
)
GO

CREATE TABLE [dbo].[tbl_VCRMRating] (
	[RatingID] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
	[Rating] nvarchar(255) NULL
)
GO

CREATE TABLE [dbo].[tbl_VCRMRecordSecurity] (
	[ParentID] uniqueidentifier NULL,
	[ParentTypeID] int NULL,
	[SecProfileID] int NULL
)
GO

CREATE TABLE [dbo].[tbl_VCRMSearchableFields] (
	[DisplayName] bit NULL DEFAULT 0,
	[FieldName] nvarchar(255) NULL,
	[FieldTypeID] int NULL,
	[ParentTypeID] int NULL,
	[SearchOrder] int NULL,
	[SearchWithinID] int NULL
)
GO

CREATE TABLE [dbo].[tbl_VCRMSearchDates] (
	[ParentID] uniqueidentifier NULL,
	[ParentTypeID] int NULL,
	[SearchDate] datetime NULL,
	[SearchKeywords] nvarchar(255) NULL
)
GO

CREATE TABLE [dbo].[tbl_VCRMSecurityProfiles] (
	[SecProfileID] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
	[CanEditContracts] bit NULL DEFAULT 0,
	[CanEditNotes] bit NULL DEFAULT 0,
	[CanEditPrivate] bit NULL DEFAULT 0,
	[CanEditRecords] bit NULL DEFAULT 0,
	[CanManageDocuments] bit NULL DEFAULT 0,
	[CanManageFunctions] bit NULL DEFAULT 0,
	[CantEditPrivate] nvarchar(255) NULL,
	[CantViewPrivate] nvarchar(255) NULL,
	[CanViewContracts] bit NULL DEFAULT 0,
	[CanViewCorrespondence] bit NULL DEFAULT 0,
	[CanViewPrivate] bit NULL DEFAULT 0,
	[CanViewRecords] bit NULL DEFAULT 0,
	[ProfileDesc] nvarchar(255) NULL,
	[ProfileName] nvarchar(255) NULL
)
GO

CREATE TABLE [dbo].[tbl_VCRMServiceState] (
	[RecID] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
	[BriteLio] datetime NULL,
	[briteLioRestart] bit NULL DEFAULT 0,
	[VelveRexMailIn] datetime NULL,
	[velveRexMailInRestart] bit NULL DEFAULT 0
)
GO

CREATE TABLE [dbo].[tbl_VCRMSheets] (
	[SheetID] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
	[ContactID] int NULL,
	[DateEntered] datetime NULL,
	[InstanceID] int NULL,
	[LastUpdated] datetime NULL,
	[OrganizationID] int NULL,
	[RecordID] int NULL,
	[RecordTypeID] int NULL,
	[SheetName] nvarchar(255) NULL
)
GO

CREATE TABLE [dbo].[tbl_VCRMStateProvince] (
	[CountryID] int NULL,
	[StateCode] nvarchar(255) NULL,
	[StateID] int NULL,
	[StateName] nvarchar(255) NULL
)
GO

CREATE TABLE [dbo].[tbl_VCRMSystemLabels] (
	[LabelID] int NULL,
	[CustomLabel] nvarchar(255) NULL,
	[DefaultLabel] nvarchar(255) NULL,
	[SystemLabel] nvarchar(255) NULL
)
GO

CREATE TABLE [dbo].[tbl_VCRMTaxCodes] (
	[TaxCodeID] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
	[TaxCode] nvarchar(255) NULL
)
GO

CREATE TABLE [dbo].[tbl_VCRMTemplateAttachments] (
	[TemplateTypeID] int NULL,
	[DateEntered] datetime NULL,
	[FileName] nvarchar(255) NULL,
	[FileObject] varbinary(max) NULL,
	[FileSize] int NULL,
	[SeqNum] int NULL,
	[TemplateID] int NULL,
	[UpdateGUID] nvarchar(255) NULL
)
GO

CREATE TABLE [dbo].[tbl_VCRMUserSecurityProfiles] (
	[SecProfileID] int NULL,
	[UserID] int NULL
)
GO

CREATE TABLE [dbo].[tbl_VCRMVenue] (
	[VenueID] uniqueidentifier NULL,
	[ToBeDeleted] bit NULL DEFAULT 0,
	[VenueName1] nvarchar(255) NULL,
	[VenueName2] nvarchar(255) NULL
)
GO

CREATE TABLE [dbo].[tbl_VersaAsset_General] (
	[AssetID] int NULL,
	[AssetDetails] nvarchar(max) NULL
)
GO

CREATE TABLE [dbo].[tbl_VersaAsset_Mobile_Phone] (
	[AssetID] int NULL,
	[Accessories] nvarchar(255) NULL,
	[AccountNumber] nvarchar(255) NULL,
	[IMEI] nvarchar(255) NULL,
	[MobileNumber] nvarchar(255) NULL
)
GO

CREATE TABLE [dbo].[tbl_VersaAsset_SMS_Software] (
	[AssetID] int NULL,
	[CheckLicenses] bit NULL DEFAULT 0,
	[LicenseFiles] nvarchar(255) NULL,
	[LicenseKeys] nvarchar(255) NULL,
	[Licenses] int NULL,
	[LicensesDetected] int NULL,
	[LicenseType] nvarchar(255) NULL,
	[MediaQuantity] int NULL,
	[StorageLocation] nvarchar(255) NULL,
	[StorageName] nvarchar(255) NULL
)
GO

CREATE TABLE [dbo].[tbl_VersaAsset_SMS_Software_Group] (
	[AssetID] int NULL,
	[CheckLicenses] bit NULL DEFAULT 0,
	[LicenseKeys] nvarchar(255) NULL,
	[Licenses] int NULL,
	[LicensesDetected] int NULL,
	[LicenseType] nvarchar(255) NULL,
	[MediaQuantity] int NULL,
	[ProductName] nvarchar(255) NULL,
	[ProductVersion] nvarchar(255) NULL,
	[StorageLocation] nvarchar(255) NULL,
	[StorageName] nvarchar(255) NULL
)
GO

CREATE TABLE [dbo].[tbl_VersaAsset_SMS_Software_Noise] (
	[AssetID] int NULL,
	[NoiseFilterID] int NULL
)
GO

CREATE TABLE [dbo].[tbl_VersaAsset_SNMP_Printer] (
	[AssetID] int NULL,
	[DeviceName] nvarchar(255) NULL,
	[DeviceSpeed] nvarchar(255) NULL,
	[IPAddress] nvarchar(255) NULL,
	[TotalPageCount] int NULL
)
GO

CREATE TABLE [dbo].[tbl_VersaAssetActions] (
	[ActionID] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
	[ActionName] nvarchar(255) NULL
)
GO

CREATE TABLE [dbo].[tbl_VersaAssetAttachments] (
	[AssetID] int NULL
)
GO

CREATE TABLE [dbo].[tbl_VersaAssetAuditLog] (
	[ActionDate] datetime NULL,
	[ActionID] int NULL,
	[AssetActionCount] int NULL,
	[AssetID] int NULL,
	[Description] nvarchar(max) NULL,
	[LoggedByID] int NULL,
	[SiteID] int NULL,
	[SysReplication] int NULL
)
GO

CREATE TABLE [dbo].[tbl_VersaAssetManufacturer] (
	[AssetManufacturerID] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
	[AssetManufacturer] nvarchar(255) NULL
)
GO

CREATE TABLE [dbo].[tbl_VersaAssetNoiseFilterTypes] (
	[NoiseFilterID] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
	[NoiseFilter] nvarchar(max) NULL
)
GO

CREATE TABLE [dbo].[tbl_VersaAssets] (
	[AssetID] int NULL,
	[AssetDisplayID] nvarchar(255) NULL,
	[AssetManufacturerID] int NULL,
	[AssetPID] int NULL,
	[AssetStatusID] int NULL,
	[AssetTag] nvarchar(255) NULL,
	[AssetTypeID] int NULL,
	[BEmail] nvarchar(255) NULL,
	[BExtension] nvarchar(255) NULL,
	[BFax] nvarchar(255) NULL,
	[BLocation] nvarchar(255) NULL,
	[BMobile] nvarchar(255) NULL,
	[BOrg1] nvarchar(255) NULL,
	[BOrg2] nvarchar(255) NULL,
	[BOrg3] nvarchar(255) NULL,
	[BOrg4] nvarchar(255) NULL,
	[BPhone] nvarchar(255) NULL,
	[Company] nvarchar(255) NULL,
	[CompanyID] int NULL,
	[CompanyIDGUID] nvarchar(255) NULL,
	[ComputerName] nvarchar(255) NULL,
	[Configuration] nvarchar(255) NULL,
	[ContactID] int NULL,
	[ContactIDGUID] nvarchar(255) NULL,
	[CurrentValue] money NULL,
	[DateEntered] datetime NULL,
	[FirstName] nvarchar(255) NULL,
	[IsBeingServiced] bit NULL DEFAULT 0,
	[IsComputer] bit NULL DEFAULT 0,
	[IsUnderWarranty] bit NULL DEFAULT 0,
	[JobTitle] nvarchar(255) NULL,
	[KnownAs] nvarchar(255) NULL,
	[LastUpdated] datetime NULL,
	[LeasedFrom] nvarchar(255) NULL,
	[LeaseExpiryDate] datetime NULL,
	[LeaseSchedule] nvarchar(255) NULL,
	[LeaseStartDate] datetime NULL,
	[Location] nvarchar(255) NULL,
	[MiddleName] nvarchar(255) NULL,
	[Model] nvarchar(255) NULL,
	[Notes] nvarchar(max) NULL,
	[PurchaseDate] datetime NULL,
	[PurchaseInvoice] nvarchar(255) NULL,
	[PurchasePrice] money NULL,
	[Quantity] int NULL,
	[SaleDate] datetime NULL,
	[SaleInvoice] nvarchar(255) NULL,
	[SalePrice] money NULL,
	[SerialNumber] nvarchar(255) NULL,
	[SiteID] int NULL,
	[SMSID] int NULL,
	[SMSQuantity] int NULL,
	[SoldTo] nvarchar(255) NULL,
	[SoldToID] int NULL,
	[Supplier] nvarchar(255) NULL,
	[SupplierID] int NULL,
	[Surname] nvarchar(255) NULL,
	[SysReplication] int NULL,
	[Title] nvarchar(255) NULL,
	[TotalDepreciation] money NULL,
	[TotalServiceCost] money NULL,
	[WarrantyDetails] nvarchar(max) NULL,
	[WarrantyExpiryDate] datetime NULL,
	[WarrantyStartDate] datetime NULL,
	[WarrantyTypeID] int NULL
)
GO

CREATE TABLE [dbo].[tbl_VersaAssetSoldTo] (
	[SoldToID] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
	[SoldTo] nvarchar(255) NULL
)
GO

CREATE TABLE [dbo].[tbl_VersaAssetStatus] (
	[AssetStatusID] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
	[AssetStatus] nvarchar(255) NULL
)
GO

CREATE TABLE [dbo].[tbl_VersaAssetSupplier] (
	[SupplierID] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
	[Supplier] nvarchar(255) NULL
)
GO

CREATE TABLE [dbo].[tbl_VersaAssetTypes] (
	[AssetTypeID] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
	[AssetType] nvarchar(255) NULL,
	[ManagedExternally] int NULL,
	[ModuleTypeID] int NULL
)
GO

CREATE TABLE [dbo].[tbl_VersaAssetWarrantyTypes] (
	[WarrantyTypeID] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
	[WarrantyType] nvarchar(255) NULL
)
GO

CREATE TABLE [dbo].[tbl_versaBoard] (
	[versaBoardID] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
	[AllowPublic] bit NULL DEFAULT 0,
	[BoardName] nvarchar(255) NULL,
	[CreatedBy] int NULL,
	[DateEntered] datetime NULL,
	[LastUpdated] datetime NULL,
	[LastUpdatedBy] int NULL,
	[ReportBoard] nvarchar(max) NULL,
	[Status] bit NULL DEFAULT 0
)
GO

CREATE TABLE [dbo].[tbl_versaBoardQueues] (
	[QueueID] int NULL,
	[versaBoardID] int NULL
)
GO

CREATE TABLE [dbo].[tbl_versaReports] (
	[ReportID] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
	[CreatedBy] int NULL,
	[DateEntered] datetime NULL,
	[Description] nvarchar(max) NULL,
	[LastUpdated] datetime NULL,
	[LastUpdatedBy] int NULL,
	[ReportData] varbinary(max) NULL,
	[ReportName] nvarchar(max) NULL
)
GO

CREATE TABLE [dbo].[tbl_versaSheetTemplates] (
	[SheetTemplateID] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
	[LastUpdated] datetime NULL,
	[SheetTemplateName] nvarchar(255) NULL
)
GO

CREATE TABLE [dbo].[tbl_VFCTCurrencyFormat] (
	[CurrencyFormatID] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
	[CountryName] nvarchar(255) NULL,
	[PostSymbol] nvarchar(255) NULL,
	[PreSymbol] nvarchar(255) NULL
)
GO

CREATE TABLE [dbo].[tbl_VFCTForms] (
	[FormID] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
	[CreatedBy] int NULL,
	[DateEntered] datetime NULL,
	[FormDescription] nvarchar(max) NULL,
	[FormName] nvarchar(255) NULL,
	[LastUpdated] datetime NULL,
	[MultipleResponse] bit NULL DEFAULT 0,
	[Publish] bit NULL DEFAULT 0,
	[ShowUser] bit NULL DEFAULT 0,
	[UpdatedBy] int NULL
)
GO

CREATE TABLE [dbo].[tbl_VFCTFormStatus] (
	[DateEntered] datetime NULL,
	[FormID] int NULL,
	[InstanceID] int NULL,
	[LastUpdated] datetime NULL,
	[ResponseID] int NULL
)
GO

CREATE TABLE [dbo].[tbl_VFCTQuestions] (
	[QuestionID] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
	[FormID] int NULL,
	[Question] nvarchar(max) NULL,
	[ResponseType] int NULL,
	[ResponseTypeID] int NULL,
	[SeqOrder] int NULL
)
GO

CREATE TABLE [dbo].[tbl_VFCTResponses] (
	[FormID] int NULL
)
GO

CREATE TABLE [dbo].[tbl_VFCTResponsesGUID] (
	[FormID] int NULL
)
GO

CREATE TABLE [dbo].[tbl_VFCTResponseTypes] (
	[ResponseTypeID] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
	[ResponseType] nvarchar(255) NULL
)
GO

CREATE TABLE [dbo].[tbl_VSCTCurrencyFormat] (
	[CurrencyFormatID] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
	[CountryName] nvarchar(255) NULL,
	[PostSymbol] nvarchar(255) NULL,
	[PreSymbol] nvarchar(255) NULL
)
GO

CREATE TABLE [dbo].[tbl_VSCTForms] (
	[FormID] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
	[CreatedBy] int NULL,
	[DateEntered] datetime NULL,
	[FooterTemplate] nvarchar(max) NULL,
	[FormDescription] nvarchar(max) NULL,
	[FormName] nvarchar(255) NULL,
	[HeaderTemplate] nvarchar(max) NULL,
	[LastUpdated] datetime NULL,
	[MultipleResponse] bit NULL DEFAULT 0,
	[Notes] nvarchar(max) NULL,
	[Publish] bit NULL DEFAULT 0,
	[Secure] bit NULL DEFAULT 0,
	[ShowUser] bit NULL DEFAULT 0,
	[UpdatedBy] int NULL
)
GO

CREATE TABLE [dbo].[tbl_VSCTFormStatus] (
	[FormID] int NULL,
	[InstanceID] int NULL,
	[ResponseGUID] nvarchar(255) NULL,
	[ResponseID] int NULL
)
GO

CREATE TABLE [dbo].[tbl_VSCTQuestions] (
	[QuestionID] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
	[AdditionalField] nvarchar(255) NULL,
	[ChoiceFormat] nvarchar(255) NULL,
	[Choices] nvarchar(max) NULL,
	[FormID] int NULL,
	[Question] nvarchar(max) NULL,
	[ResponseType] int NULL,
	[ResponseTypeID] int NULL,
	[SeqOrder] int NULL
)
GO

CREATE TABLE [dbo].[tbl_VSCTResponses] (
	[ResponseID] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
	[DateEntered] datetime NULL,
	[FormID] int NULL,
	[InstanceID] int NULL,
	[LastUpdated] datetime NULL,
	[QuestionID] int NULL,
	[Response] nvarchar(255) NULL,
	[ResponseGUID] nvarchar(255) NULL,
	[ResponseIndex] int NULL
)
GO

CREATE TABLE [dbo].[tbl_VSCTResponseTypes] (
	[ResponseTypeID] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
	[ResponseType] nvarchar(255) NULL
)
GO

CREATE TABLE [dbo].[tbl_WorkaroundCategory] (
	[WorkaroundCategoryID] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
	[WorkaroundCategory] nvarchar(255) NULL
)
GO

-- ---------------------------------------------------------------------------------------------
-- Views
-- ---------------------------------------------------------------------------------------------
-- Each call with each of its audit entries (search and reporting pages).
CREATE VIEW [dbo].[vew_CallAndAuditDetails] AS
SELECT C.CallID, C.CallLocked, C.CallStatusID, C.QueueID, C.GroupID, C.UserID, C.HDUserID, C.PriorityID,
	C.DateEntered, C.DueDate, C.EstSolDate, C.Subject, C.Description, C.Solution,
	C.Username, C.FirstName, C.LastName, C.Email, C.Phone, C.CompanyName, C.Computer, C.Department, C.Division, C.Location,
	C.ReqUsername, C.ReqFirstName, C.ReqLastName, C.ReqEmail, C.ReqPhone, C.ReqCompanyName, C.ReqComputer, C.ReqDepartment, C.ReqDivision, C.ReqLocation,
	A.Subject AS ActionSubject, A.Notes, A.MailTo, A.MailCc, A.MailBcc
FROM tbl_Calls C LEFT OUTER JOIN tbl_CallAudit A ON A.CallID = C.CallID
GO
-- Each problem with each of its audit entries.
CREATE VIEW [dbo].[vew_ProblemAndAuditDetails] AS
SELECT P.ProblemID, P.ProblemLocked, P.ProblemStatusID, P.QueueID, P.GroupID, P.UserID, P.PriorityID,
	P.DateEntered, P.DueDate, P.Subject, P.Description, P.Solution,
	P.Username, P.FirstName, P.LastName, P.Email, P.Phone, P.CompanyName, P.Computer, P.Department, P.Division, P.Location,
	P.ReqUsername, P.ReqFirstName, P.ReqLastName, P.ReqEmail, P.ReqPhone, P.ReqCompanyName, P.ReqComputer, P.ReqDepartment, P.ReqDivision, P.ReqLocation,
	A.Subject AS ActionSubject, A.Notes, A.MailTo, A.MailCc, A.MailBcc
FROM tbl_Problems P LEFT OUTER JOIN tbl_ProblemAudit A ON A.ProblemID = P.ProblemID
GO
-- Each change request with each of its audit entries.
CREATE VIEW [dbo].[vew_ChangeRequestAndAuditDetails] AS
SELECT R.ChangeRequestID, R.ChangeRequestLocked, R.ChangeRequestStatusID, R.QueueID, R.GroupID, R.UserID, R.PriorityID,
	R.DateEntered, R.DueDate, R.Subject, R.Description, R.PostImplementationReview,
	R.Username, R.FirstName, R.LastName, R.Email, R.Phone, R.CompanyName, R.Computer, R.Department, R.Division, R.Location,
	R.ReqUsername, R.ReqFirstName, R.ReqLastName, R.ReqEmail, R.ReqPhone, R.ReqCompanyName, R.ReqComputer, R.ReqDepartment, R.ReqDivision, R.ReqLocation,
	A.Subject AS ActionSubject, A.Notes, A.MailTo, A.MailCc, A.MailBcc
FROM tbl_ChangeRequests R LEFT OUTER JOIN tbl_ChangeRequestAudit A ON A.ChangeRequestID = R.ChangeRequestID
GO
-- Open calls (status 1, 2, 4, 5 or 7) counted per queue, group and assignee (queue navigation bar).
CREATE VIEW [dbo].[vew_CurrentCallCount] AS
SELECT QueueID, GroupID, UserID, COUNT(CallID) AS NumCalls
FROM tbl_Calls
WHERE CallStatusID IN (1, 2, 4, 5, 7)
GROUP BY QueueID, GroupID, UserID
GO
-- Contacts of the built-in contact directory with their company details.
CREATE VIEW [dbo].[vew_CompanyAndContactDetails] AS
SELECT RecNum, FirstName, Surname, KnownAs, Company AS CompanyName, BDepartment AS Department, BDivision AS Division,
	JobTitle AS Position, BEmail AS Email, BPhone AS Phone, BFax AS Fax, Username
FROM tbl_Contacts
GO
-- CRM contacts with their organisation and the address of that link.
CREATE VIEW [dbo].[vew_VCRMCompanyAndContactDetails] AS
SELECT C.ContactID, C.Username, C.FirstName, C.MiddleName, C.LastName, C.KnownAs, C.Salutation, C.EmployeeID,
	CO.OrganizationID, O.Name1 AS OrgName, CO.JobTitle, CO.OrganizationNumber,
	CO.OrganizationLevel1, CO.OrganizationLevel2, CO.OrganizationLevel3, CO.OrganizationLevel4,
	A.AddressName, A.AddressNumber, A.Address1, A.Address2, A.Address3, A.City, S.StateName, A.Zip, N.CountryName,
	A.Telephone1, A.Telephone2, A.Telephone3, A.Fax1, A.Fax2, A.EmailAddress1, A.EmailAddress2, A.EmailAddress3, A.WebsiteURL AS WebSiteURL
FROM tbl_VCRMContact C
	LEFT OUTER JOIN tbl_VCRMContactOrganization CO ON CO.ContactID = C.ContactID
	LEFT OUTER JOIN tbl_VCRMOrganization O ON O.OrganizationID = CO.OrganizationID
	LEFT OUTER JOIN tbl_VCRMAddresses A ON A.AddressID = CO.AddressID
	LEFT OUTER JOIN tbl_VCRMStateProvince S ON S.StateID = A.StateID
	LEFT OUTER JOIN tbl_VCRMCountries N ON N.CountryID = A.CountryID
GO
-- Contact lookup in the shape of the CRM contact directory (contact lookup pages).
CREATE VIEW [dbo].[vew_AlreRenMSCRMContactDetails] AS
SELECT C.ContactID, C.FirstName, C.LastName, C.LastName AS Surname, C.KnownAs, C.Salutation,
	O.Name1 AS CompanyName, O.Name1 AS OrgName, CO.OrganizationLevel1 AS Division, CO.OrganizationLevel2 AS Department,
	CO.JobTitle AS Position, A.EmailAddress1 AS Email, A.EmailAddress1 AS EMailAddress1, A.Telephone1 AS Phone, A.Fax1 AS Fax
FROM tbl_VCRMContact C
	LEFT OUTER JOIN tbl_VCRMContactOrganization CO ON CO.ContactID = C.ContactID AND CO.IsPrimaryOrganization = 1
	LEFT OUTER JOIN tbl_VCRMOrganization O ON O.OrganizationID = CO.OrganizationID
	LEFT OUTER JOIN tbl_VCRMAddresses A ON A.AddressID = CO.AddressID
GO
