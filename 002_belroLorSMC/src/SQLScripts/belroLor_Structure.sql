-- belroLor database structure (New Installation, structure step). Runs in the new database.
-- Every table and view the suite's code reads or writes, with the columns it uses, then the stored
-- procedures it calls. Batches end with a line holding only GO (CR LF line ends: the System
-- Management Console splits on "GO" followed by CR). Keep the tilde character out of this file: the
-- console also splits on it. Text columns whose length the code does not show are nvarchar(255), or
-- nvarchar(max) for bodies, notes and settings values; flags are bit with default 0.
-- Tables Contact, CouncilStructure, Software* and *_DATA stand for the outside directories and the SMS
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

CREATE TABLE [dbo].[Computer_System_DATA] (
	[MachineID] int NULL,
	[GroupID] int NULL,
	[Name0] nvarchar(255) NULL,
	[UserName0] nvarchar(255) NULL
)
GO

CREATE TABLE [dbo].[Disk_DATA] (
	[MachineID] int NULL,
	[GroupID] int NULL,
	[DeviceID0] nvarchar(255) NULL,
	[InterfaceType0] nvarchar(255) NULL,
	[Model0] nvarchar(255) NULL,
	[Size0] int NULL
)
GO

CREATE TABLE [dbo].[Network_DATA] (
	[MachineID] int NULL,
	[GroupID] int NULL,
	[DefaultIPGateway0] nvarchar(255) NULL,
	[DHCPEnabled0] int NULL,
	[DHCPServer0] nvarchar(255) NULL,
	[IPAddress0] nvarchar(255) NULL,
	[IPSubnet0] nvarchar(255) NULL,
	[MACAddress0] nvarchar(255) NULL
)
GO

CREATE TABLE [dbo].[PC_Memory_DATA] (
	[MachineID] int NULL,
	[GroupID] int NULL,
	[TotalPhysicalMemory0] int NULL
)
GO

CREATE TABLE [dbo].[Processor_DATA] (
	[MachineID] int NULL,
	[GroupID] int NULL,
	[CurrentClockSpeed0] int NULL,
	[DeviceID0] nvarchar(255) NULL,
	[Manufacturer0] nvarchar(255) NULL,
	[Name0] nvarchar(255) NULL,
	[Version0] nvarchar(255) NULL
)
GO

CREATE TABLE [dbo].[Sound_Devices_DATA] (
	[MachineID] int NULL,
	[GroupID] int NULL,
	[ProductName0] nvarchar(255) NULL
)
GO

CREATE TABLE [dbo].[Video_Controller_DATA] (
	[MachineID] int NULL,
	[GroupID] int NULL,
	[AdapterRAM0] int NULL,
	[CurrentHorizontalResolution0] int NULL,
	[CurrentRefreshRate0] int NULL,
	[CurrentVerticalResolution0] int NULL,
	[Description0] nvarchar(255) NULL,
	[VideoModeDescription0] nvarchar(255) NULL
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
	[UserID] int NULL,
	[IsForReview] int NULL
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
	[TriggerStatus] int NULL,
	[Trigger1] datetime NULL,
	[Recipients1] nvarchar(max) NULL,
	[TriggerStatus1] int NULL,
	[Trigger2] datetime NULL,
	[Recipients2] nvarchar(max) NULL,
	[TriggerStatus2] int NULL,
	[Trigger3] datetime NULL,
	[Recipients3] nvarchar(max) NULL,
	[TriggerStatus3] int NULL,
	[Trigger4] datetime NULL,
	[Recipients4] nvarchar(max) NULL,
	[TriggerStatus4] int NULL,
	[Trigger5] datetime NULL,
	[Recipients5] nvarchar(max) NULL,
	[TriggerStatus5] int NULL
)
GO

CREATE TABLE [dbo].[tbl_ActionRisk] (
	[RiskID] int NULL,
	[Risk] nvarchar(255) NULL
)
GO

CREATE TABLE [dbo].[tbl_Actions] (
	[TaskID] int NOT NULL PRIMARY KEY,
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
	[SiteID] int NULL,
	[ActionCheck1] bit NULL,
	[ActionCustom1ID] int NULL,
	[ActionCustom2ID] int NULL,
	[ActionCustom3ID] int NULL,
	[ActionTypeID] int NULL,
	[AssignedToCompanyID] int NULL,
	[AssignedToCompanyIDGUID] nvarchar(255) NULL,
	[AssignedToCompanyName] nvarchar(255) NULL,
	[AssignedToComputer] nvarchar(255) NULL,
	[AssignedToContactID] int NULL,
	[AssignedToContactIDGUID] nvarchar(255) NULL,
	[AssignedToDepartment] nvarchar(255) NULL,
	[AssignedToDivision] nvarchar(255) NULL,
	[AssignedToJobTitle] nvarchar(255) NULL,
	[AssignedToPhone] nvarchar(255) NULL,
	[AssignedToUsername] nvarchar(255) NULL,
	[DateCompleted] datetime NULL,
	[DateStarted] datetime NULL,
	[HDUserID] int NULL,
	[LastUpdated] datetime NULL,
	[Notes] nvarchar(max) NULL,
	[ReasonForRejection] nvarchar(255) NULL,
	[Resolution] nvarchar(max) NULL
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
	[TemplateID] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
	[TemplateName] nvarchar(255) NULL,
	[ActionCheck1] bit NULL,
	[ActionCustom1ID] int NULL,
	[ActionCustom2ID] int NULL,
	[ActionCustom3ID] int NULL,
	[ActionDescription] nvarchar(max) NULL,
	[ActionTypeID] int NULL,
	[AssignedToCompanyID] int NULL,
	[AssignedToCompanyIDGUID] nvarchar(255) NULL,
	[AssignedToCompanyName] nvarchar(255) NULL,
	[AssignedToComputer] nvarchar(255) NULL,
	[AssignedToContactID] int NULL,
	[AssignedToContactIDGUID] nvarchar(255) NULL,
	[AssignedToDepartment] nvarchar(255) NULL,
	[AssignedToDivision] nvarchar(255) NULL,
	[AssignedToEmail] nvarchar(255) NULL,
	[AssignedToJobTitle] nvarchar(255) NULL,
	[AssignedToLocation] nvarchar(255) NULL,
	[AssignedToPhone] nvarchar(255) NULL,
	[AssignedToUsername] nvarchar(255) NULL,
	[DistributionGroupID] int NULL,
	[HDUserID] int NULL,
	[IncludeAttachments] bit NULL,
	[Notes] nvarchar(max) NULL,
	[Resolution] nvarchar(max) NULL,
	[SendNotification] bit NULL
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
	[AnnouncementCount] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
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
	[ArchiveUID] nvarchar(255) NULL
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

CREATE TABLE [dbo].[tbl_ChatAvailableUsers] (
	[UserID] int NOT NULL PRIMARY KEY,
	[MaxChatRooms] int NULL,
	[CurrentChatCount] int NULL,
	[DateRegistered] datetime NULL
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
	[UserID] int NULL,
	[IsForReview] int NULL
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
	[CallID] int NOT NULL PRIMARY KEY,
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
	[Username] nvarchar(255) NULL,
	[DateStarted] datetime NULL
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
	[TemplateID] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
	[TemplateName] nvarchar(255) NULL,
	[CallStatusID] int NULL,
	[CallType] nvarchar(255) NULL,
	[CauseCodeID] int NULL,
	[CompanyID] int NULL,
	[CompanyIDGUID] nvarchar(255) NULL,
	[CompanyName] nvarchar(255) NULL,
	[Computer] nvarchar(255) NULL,
	[ContactID] int NULL,
	[ContactIDGUID] nvarchar(255) NULL,
	[Department] nvarchar(255) NULL,
	[Description] nvarchar(max) NULL,
	[Division] nvarchar(255) NULL,
	[Email] nvarchar(255) NULL,
	[FirstName] nvarchar(255) NULL,
	[HDUserID] int NULL,
	[ImpactID] int NULL,
	[JobTitle] nvarchar(255) NULL,
	[Key3] int NULL,
	[LastName] nvarchar(255) NULL,
	[Location] nvarchar(255) NULL,
	[Phone] nvarchar(255) NULL,
	[PriorityID] int NULL,
	[Subject] nvarchar(255) NULL,
	[ProductID] int NULL,
	[ProductTypeID] int NULL,
	[QueueID] int NULL,
	[ReceivedBy] nvarchar(255) NULL,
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
	[RiskID] int NULL,
	[ServiceAreaID] int NULL,
	[GroupID] int NULL,
	[Solution] nvarchar(max) NULL,
	[SolutionTypeID] int NULL,
	[SymptomCodeID] int NULL,
	[UrgencyID] int NULL,
	[UserID] int NULL,
	[Username] nvarchar(255) NULL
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
	[TemplateName] nvarchar(255) NULL,
	[Body] nvarchar(max) NULL,
	[CallStatusID] int NULL,
	[ClosedConfirmation] bit NULL,
	[ClosureTypeID] int NULL,
	[CommentsToSolution] int NULL,
	[MailBcc] nvarchar(255) NULL,
	[MailCc] nvarchar(255) NULL,
	[MailTo] nvarchar(255) NULL,
	[SignatureID] int NULL,
	[Subject] nvarchar(255) NULL,
	[UpdateTypeID] int NULL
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
	[UserID] int NULL,
	[IsForReview] int NULL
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
	[ChangeRequestID] int NOT NULL PRIMARY KEY,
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
	[PolicyName] nvarchar(255) NULL,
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
	[PostImplementationReview] nvarchar(max) NULL,
	[ActualCost] nvarchar(255) NULL,
	[ActualEnd] datetime NULL,
	[ActualStart] datetime NULL,
	[ActualTime] int NULL,
	[BusinessImpactAnalysis] nvarchar(max) NULL,
	[BusinessProductivityLoss] nvarchar(max) NULL,
	[ChangeRequest] nvarchar(255) NULL,
	[ElapsedTime] int NULL,
	[EmailNotification] bit NULL,
	[EstimatedCost] nvarchar(255) NULL,
	[EstimatedTime] int NULL,
	[HDUserID] int NULL,
	[Justification] nvarchar(max) NULL,
	[JustificationCodeID] int NULL,
	[MinNumberApprovers] int NULL,
	[Notification] int NULL,
	[OpenNotificationOnLog] bit NULL,
	[PlanEnd] datetime NULL,
	[PlanStart] datetime NULL,
	[PolicyDecisionDueDate] datetime NULL,
	[SiteID] int NULL,
	[SkillGroupID] int NULL,
	[TechnicalResources] nvarchar(max) NULL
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
	[TemplateName] nvarchar(255) NULL,
	[ActualCost] money NULL,
	[ActualEnd] datetime NULL,
	[ActualStart] datetime NULL,
	[ActualTime] int NULL,
	[ApprovalStatusID] int NULL,
	[BusinessImpactAnalysis] nvarchar(max) NULL,
	[BusinessProductivityLoss] nvarchar(max) NULL,
	[CauseCodeID] int NULL,
	[ChangeRequest] nvarchar(255) NULL,
	[ChangeRequestTypeID] int NULL,
	[CompanyID] int NULL,
	[CompanyIDGUID] nvarchar(255) NULL,
	[CompanyName] nvarchar(255) NULL,
	[Computer] nvarchar(255) NULL,
	[ContactID] int NULL,
	[ContactIDGUID] nvarchar(255) NULL,
	[Department] nvarchar(255) NULL,
	[Description] nvarchar(max) NULL,
	[Division] nvarchar(255) NULL,
	[Email] nvarchar(255) NULL,
	[EstimatedCost] money NULL,
	[EstimatedTime] int NULL,
	[FirstName] nvarchar(255) NULL,
	[ImpactID] int NULL,
	[JobTitle] nvarchar(255) NULL,
	[Justification] nvarchar(max) NULL,
	[JustificationCodeID] int NULL,
	[Key1] int NULL,
	[Key2] int NULL,
	[Key3] int NULL,
	[LastName] nvarchar(255) NULL,
	[Location] nvarchar(255) NULL,
	[MinNumberApprovers] int NULL,
	[Phone] nvarchar(255) NULL,
	[PlanEnd] datetime NULL,
	[PlanStart] datetime NULL,
	[PolicyDecisionCompletedDate] datetime NULL,
	[PolicyDecisionDueDate] datetime NULL,
	[PolicyID] int NULL,
	[PolicyName] nvarchar(255) NULL,
	[PolicyType] int NULL,
	[PostImplementationReview] nvarchar(max) NULL,
	[PriorityID] int NULL,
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
	[RiskID] int NULL,
	[ServiceAreaID] int NULL,
	[SkillGroupID] int NULL,
	[SymptomCodeID] int NULL,
	[TechnicalResources] nvarchar(max) NULL,
	[UrgencyID] int NULL,
	[UserID] int NULL,
	[Username] nvarchar(255) NULL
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
	[UnmanagedContacts] int NULL,
	[CallCount] int NULL,
	[TaskCount] int NULL,
	[ProblemCount] int NULL,
	[ChangeRequestCount] int NULL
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
	[CustomData] nvarchar(max) NULL,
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
	[FieldID] int IDENTITY(1,1) NOT NULL,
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
	[QueueID] int NULL,
	[EventPublish] bit NULL DEFAULT 0,
	[DateEntered] datetime NULL,
	[LastUpdated] datetime NULL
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
	[ContentType] nvarchar(255) NULL,
	[DateEntered] datetime NULL,
	[ImageFile] varbinary(max) NULL,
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
	[SerialNumber] nvarchar(255) NULL,
	[Surname] nvarchar(255) NULL,
	[CompanyIDGUID] nvarchar(255) NULL,
	[ContactIDGUID] nvarchar(255) NULL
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
	[FileName] nvarchar(255) NULL,
	[FileDescription] nvarchar(max) NULL,
	[FileVersion] nvarchar(255) NULL,
	[FileSize] int NULL
)
GO

CREATE TABLE [dbo].[tbl_IxvadorAssets_Agent_Software_Inventory] (
	[AssetID] int NULL,
	[ClientID] int NULL,
	[FileId] int NULL,
	[FileModifiedDate] datetime NULL
)
GO

CREATE TABLE [dbo].[tbl_IxvadorAssets_Agent_Software_Product] (
	[AssetID] int NULL,
	[ProductName] nvarchar(255) NULL,
	[ProductVersion] nvarchar(255) NULL,
	[CompanyName] nvarchar(255) NULL,
	[ProductLanguage] nvarchar(255) NULL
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
	[DeviceID] nvarchar(255) NULL,
	[InterfaceType] nvarchar(255) NULL,
	[Model] nvarchar(255) NULL,
	[SeqNum] int NULL,
	[Size] bigint NULL,
	[Description] nvarchar(max) NULL,
	[Manufacturer] nvarchar(255) NULL,
	[MediaType] nvarchar(255) NULL,
	[Partitions] int NULL,
	[DiskIndex] int NULL
)
GO

CREATE TABLE [dbo].[tbl_IxvadorAssets_Computer_Enclosure_Data] (
	[AssetID] int NULL,
	[SerialNumber] nvarchar(255) NULL,
	[Manufacturer] nvarchar(255) NULL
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
	[TotalPhysicalMemory] bigint NULL,
	[TotalPageFileSpace] bigint NULL,
	[TotalVirtualMemory] bigint NULL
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
	[SeqNum] int NULL,
	[ServiceName] nvarchar(255) NULL,
	[AdapterIndex] int NULL
)
GO

CREATE TABLE [dbo].[tbl_IxvadorAssets_Computer_Processor_Data] (
	[AssetID] int NULL,
	[CurrentClockSpeed] nvarchar(255) NULL,
	[DeviceID] nvarchar(255) NULL,
	[Manufacturer] nvarchar(255) NULL,
	[Name] nvarchar(255) NULL,
	[SeqNum] int NULL,
	[Version] nvarchar(255) NULL,
	[Family] int NULL,
	[MaxClockSpeed] int NULL,
	[ProcessorID] nvarchar(255) NULL,
	[ProcessorType] int NULL,
	[Revision] int NULL
)
GO

CREATE TABLE [dbo].[tbl_IxvadorAssets_Computer_Sound_Data] (
	[AssetID] int NULL,
	[ProductName] nvarchar(255) NULL,
	[SeqNum] int NULL,
	[Availability] nvarchar(255) NULL,
	[Description] nvarchar(max) NULL,
	[DeviceID] nvarchar(255) NULL,
	[InstallDate] nvarchar(255) NULL,
	[Manufacturer] nvarchar(255) NULL,
	[Name] nvarchar(255) NULL,
	[PNPDeviceID] nvarchar(255) NULL,
	[Status] nvarchar(255) NULL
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
	[SystemType] nvarchar(255) NULL,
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
	[VideoModeDescription] nvarchar(max) NULL,
	[VideoProcessor] nvarchar(255) NULL,
	[DeviceID] nvarchar(255) NULL,
	[DriverDate] nvarchar(255) NULL,
	[DriverVersion] nvarchar(255) NULL,
	[InstalledDisplayDrivers] nvarchar(max) NULL,
	[Name] nvarchar(255) NULL,
	[CurrentBitsPerPixel] int NULL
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
	[CampaignData] nvarchar(max) NULL,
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
	[ReportData] nvarchar(max) NULL,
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
	[ArticleNum] nvarchar(50) NULL,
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
	[UserID] int NULL,
	[IsForReview] int NULL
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
	[ProblemID] int NOT NULL PRIMARY KEY,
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
	[Username] nvarchar(255) NULL,
	[BusinessImpactAnalysis] nvarchar(max) NULL,
	[BusinessProductivityLoss] nvarchar(max) NULL,
	[ClosedOnCall] bit NULL,
	[CloseNotificationOnLog] bit NULL,
	[CompanyID] int NULL,
	[ContactID] int NULL,
	[ContactIDGUID] nvarchar(255) NULL,
	[ElapsedTime] int NULL,
	[EmailNotification] bit NULL,
	[EstSolDate] datetime NULL,
	[EstSolDateNotification] bit NULL,
	[HDUserID] int NULL,
	[JobTitle] nvarchar(255) NULL,
	[Notification] int NULL,
	[OpenNotificationOnLog] bit NULL,
	[Problem] nvarchar(255) NULL,
	[ReqCompanyID] int NULL,
	[ReqCompanyIDGUID] nvarchar(255) NULL,
	[ReqContactID] int NULL,
	[ReqContactIDGUID] nvarchar(255) NULL,
	[ReqJobTitle] nvarchar(255) NULL,
	[RiskID] int NULL,
	[RootCauseCodeID] int NULL,
	[RootCauseDateDetermined] datetime NULL,
	[RootCauseDetails] nvarchar(max) NULL,
	[RootCauseDeterminedByID] int NULL,
	[RootCauseKnownError] bit NULL,
	[RootCauseTimeSpent] int NULL,
	[SiteID] int NULL,
	[SkillGroupID] int NULL,
	[SolutionTypeID] int NULL,
	[TechnicalResources] nvarchar(max) NULL,
	[UrgencyID] int NULL,
	[WorkaroundCategoryID] int NULL,
	[WorkaroundCreatedByID] int NULL,
	[WorkaroundDateCreated] datetime NULL,
	[WorkaroundDetails] nvarchar(max) NULL,
	[WorkaroundTimeSpent] int NULL,
	[WorkaroundTitle] nvarchar(255) NULL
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
	[TemplateName] nvarchar(255) NULL,
	[BusinessImpactAnalysis] nvarchar(max) NULL,
	[BusinessProductivityLoss] nvarchar(max) NULL,
	[CauseCodeID] int NULL,
	[CompanyID] int NULL,
	[CompanyIDGUID] nvarchar(255) NULL,
	[CompanyName] nvarchar(255) NULL,
	[Computer] nvarchar(255) NULL,
	[ContactID] int NULL,
	[ContactIDGUID] nvarchar(255) NULL,
	[Department] nvarchar(255) NULL,
	[Description] nvarchar(max) NULL,
	[Division] nvarchar(255) NULL,
	[Email] nvarchar(255) NULL,
	[FirstName] nvarchar(255) NULL,
	[ImpactID] int NULL,
	[JobTitle] nvarchar(255) NULL,
	[Key1] int NULL,
	[Key2] int NULL,
	[Key3] int NULL,
	[LastName] nvarchar(255) NULL,
	[Location] nvarchar(255) NULL,
	[Phone] nvarchar(255) NULL,
	[PriorityID] int NULL,
	[Problem] nvarchar(255) NULL,
	[ProblemTypeID] int NULL,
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
	[RiskID] int NULL,
	[ServiceAreaID] int NULL,
	[SkillGroupID] int NULL,
	[Solution] nvarchar(max) NULL,
	[SolutionTypeID] int NULL,
	[SymptomCodeID] int NULL,
	[TechnicalResources] nvarchar(max) NULL,
	[UrgencyID] int NULL,
	[UserID] int NULL,
	[Username] nvarchar(255) NULL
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
	[DisplayLabel] nvarchar(255) NULL,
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
	[TimeShift] nvarchar(255) NULL,
	[AENMessage] nvarchar(max) NULL,
	[AENSMS] nvarchar(255) NULL,
	[AENSubject] nvarchar(255) NULL,
	[ANMessage] nvarchar(max) NULL,
	[ANSMS] nvarchar(255) NULL,
	[ANSubject] nvarchar(255) NULL,
	[AWPNMessage] nvarchar(max) NULL,
	[AWPNSMS] nvarchar(255) NULL,
	[AWPNSubject] nvarchar(255) NULL,
	[AWRPNMessage] nvarchar(max) NULL,
	[AWRPNSMS] nvarchar(255) NULL,
	[AWRPNSubject] nvarchar(255) NULL,
	[CAAMessage] nvarchar(max) NULL,
	[CAASMS] nvarchar(255) NULL,
	[CAASubject] nvarchar(255) NULL,
	[CallCloseTemplateID] int NULL,
	[CallForwardTemplateID] int NULL,
	[CallReplyTemplateID] int NULL,
	[CallUpdateTemplateID] int NULL,
	[ChangeRequestApproverNotificationMessage] nvarchar(max) NULL,
	[ChangeRequestApproverNotificationSMS] nvarchar(255) NULL,
	[ChangeRequestApproverNotificationSubject] nvarchar(255) NULL,
	[ChangeRequestClosedMessage] nvarchar(max) NULL,
	[ChangeRequestClosedSMS] nvarchar(255) NULL,
	[ChangeRequestClosedSubject] nvarchar(255) NULL,
	[ChangeRequestCRAAMessage] nvarchar(max) NULL,
	[ChangeRequestCRAASMS] nvarchar(255) NULL,
	[ChangeRequestCRAASubject] nvarchar(255) NULL,
	[ChangeRequestCRWMessage] nvarchar(max) NULL,
	[ChangeRequestCRWSMS] nvarchar(255) NULL,
	[ChangeRequestCRWSubject] nvarchar(255) NULL,
	[ChangeRequestDDAlert] nvarchar(255) NULL,
	[ChangeRequestDDMessage] nvarchar(max) NULL,
	[ChangeRequestDDNMessage] nvarchar(max) NULL,
	[ChangeRequestDDNSMS] nvarchar(255) NULL,
	[ChangeRequestDDNSubject] nvarchar(255) NULL,
	[ChangeRequestDDSMS] nvarchar(255) NULL,
	[ChangeRequestDDSubject] nvarchar(255) NULL,
	[ChangeRequestEMessage] nvarchar(max) NULL,
	[ChangeRequestESDAlert] nvarchar(255) NULL,
	[ChangeRequestESDMessage] nvarchar(max) NULL,
	[ChangeRequestESDSMS] nvarchar(255) NULL,
	[ChangeRequestESDSubject] nvarchar(255) NULL,
	[ChangeRequestESMS] nvarchar(255) NULL,
	[ChangeRequestESubject] nvarchar(255) NULL,
	[ChangeRequestGWMessage] nvarchar(max) NULL,
	[ChangeRequestGWSMS] nvarchar(255) NULL,
	[ChangeRequestGWSubject] nvarchar(255) NULL,
	[ChangeRequestOpenMessage] nvarchar(max) NULL,
	[ChangeRequestOpenSMS] nvarchar(255) NULL,
	[ChangeRequestOpenSubject] nvarchar(255) NULL,
	[ChangeRequestQWMessage] nvarchar(max) NULL,
	[ChangeRequestQWSMS] nvarchar(255) NULL,
	[ChangeRequestQWSubject] nvarchar(255) NULL,
	[ClosedMessage] nvarchar(max) NULL,
	[ClosedSMS] nvarchar(255) NULL,
	[ClosedSubject] nvarchar(255) NULL,
	[CWMessage] nvarchar(max) NULL,
	[CWSMS] nvarchar(255) NULL,
	[CWSubject] nvarchar(255) NULL,
	[DDMessage] nvarchar(max) NULL,
	[DDNMessage] nvarchar(max) NULL,
	[DDNSMS] nvarchar(255) NULL,
	[DDNSubject] nvarchar(255) NULL,
	[DDSMS] nvarchar(255) NULL,
	[DDSubject] nvarchar(255) NULL,
	[EMessage] nvarchar(max) NULL,
	[EnableClientAccess] bit NULL,
	[ESDMessage] nvarchar(max) NULL,
	[ESDSMS] nvarchar(255) NULL,
	[ESDSubject] nvarchar(255) NULL,
	[ESMS] nvarchar(255) NULL,
	[ESubject] nvarchar(255) NULL,
	[GWMessage] nvarchar(max) NULL,
	[GWSMS] nvarchar(255) NULL,
	[GWSubject] nvarchar(255) NULL,
	[OpenMessage] nvarchar(max) NULL,
	[OpenSMS] nvarchar(255) NULL,
	[OpenSubject] nvarchar(255) NULL,
	[ProblemClosedMessage] nvarchar(max) NULL,
	[ProblemClosedSMS] nvarchar(255) NULL,
	[ProblemClosedSubject] nvarchar(255) NULL,
	[ProblemDDAlert] nvarchar(255) NULL,
	[ProblemDDMessage] nvarchar(max) NULL,
	[ProblemDDNMessage] nvarchar(max) NULL,
	[ProblemDDNSMS] nvarchar(255) NULL,
	[ProblemDDNSubject] nvarchar(255) NULL,
	[ProblemDDSMS] nvarchar(255) NULL,
	[ProblemDDSubject] nvarchar(255) NULL,
	[ProblemEMessage] nvarchar(max) NULL,
	[ProblemESDAlert] nvarchar(255) NULL,
	[ProblemESDMessage] nvarchar(max) NULL,
	[ProblemESDSMS] nvarchar(255) NULL,
	[ProblemESDSubject] nvarchar(255) NULL,
	[ProblemESMS] nvarchar(255) NULL,
	[ProblemESubject] nvarchar(255) NULL,
	[ProblemGWMessage] nvarchar(max) NULL,
	[ProblemGWSMS] nvarchar(255) NULL,
	[ProblemGWSubject] nvarchar(255) NULL,
	[ProblemOpenMessage] nvarchar(max) NULL,
	[ProblemOpenSMS] nvarchar(255) NULL,
	[ProblemOpenSubject] nvarchar(255) NULL,
	[ProblemPAAMessage] nvarchar(max) NULL,
	[ProblemPAASMS] nvarchar(255) NULL,
	[ProblemPAASubject] nvarchar(255) NULL,
	[ProblemPWMessage] nvarchar(max) NULL,
	[ProblemPWSMS] nvarchar(255) NULL,
	[ProblemPWSubject] nvarchar(255) NULL,
	[ProblemQWMessage] nvarchar(max) NULL,
	[ProblemQWSMS] nvarchar(255) NULL,
	[ProblemQWSubject] nvarchar(255) NULL,
	[QWMessage] nvarchar(max) NULL,
	[QWSMS] nvarchar(255) NULL,
	[QWSubject] nvarchar(255) NULL,
	[SMTPAccount] nvarchar(255) NULL,
	[SMTPAuthentication] nvarchar(255) NULL,
	[SMTPDateHeaderFormat] nvarchar(255) NULL,
	[SMTPDateHeaderTimezone] nvarchar(255) NULL,
	[SMTPPassword] nvarchar(255) NULL,
	[SMTPPort] int NULL,
	[SMTPProtocol] nvarchar(255) NULL,
	[SMTPServers] nvarchar(255) NULL,
	[SMTPSSLTLS] nvarchar(255) NULL,
	[SMTPStartTLS] bit NULL,
	[SMTPStatus] bit NULL,
	[TertiaryAddress] nvarchar(255) NULL,
	[TertiaryDisplayName] nvarchar(255) NULL,
	[Timezone] nvarchar(255) NULL,
	[WNMessage] nvarchar(max) NULL,
	[WNSMS] nvarchar(255) NULL,
	[WNSubject] nvarchar(255) NULL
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
	[SheetName] nvarchar(255) NULL,
	[SheetXML] nvarchar(max) NULL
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
	[RecordID] int NOT NULL PRIMARY KEY,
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
	[TripID] int NOT NULL PRIMARY KEY,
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
	[TableID] nvarchar(255) NULL,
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
	[TransactionID] int NULL,
	[ContractID] int NULL,
	[TransactionDate] datetime NULL,
	[TransactionName] nvarchar(255) NULL,
	[AccountCode] nvarchar(255) NULL,
	[Debit] money NULL,
	[Credit] money NULL,
	[Description] nvarchar(max) NULL,
	[Notes] nvarchar(max) NULL,
	[AccountCodeID] int NULL,
	[TaxCodeID] int NULL,
	[Hours] float NULL,
	[CreatedBy] int NULL,
	[DateEntered] datetime NULL,
	[LastUpdatedBy] int NULL,
	[LastUpdated] datetime NULL
)
GO

CREATE TABLE [dbo].[tbl_VCRMContracts] (
	[ContractID] int NOT NULL PRIMARY KEY,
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
	[CorrespondenceID] uniqueidentifier NOT NULL PRIMARY KEY,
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
	[Subject] nvarchar(255) NULL,
	[PerformedOn] datetime NULL,
	[Duration] int NULL,
	[Flag] int NULL,
	[IsUnread] bit NULL DEFAULT 0,
	[UpdateGUID] nvarchar(255) NULL,
	[CreatedBy] int NULL,
	[LastUpdatedBy] int NULL,
	[LastUpdated] datetime NULL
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
	[TemplateName] nvarchar(255) NULL,
	[CreatedBy] int NULL,
	[LastUpdatedBy] int NULL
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
	[VenueID] uniqueidentifier NULL,
	[DateEntered] datetime NULL,
	[LastUpdated] datetime NULL,
	[CreatedBy] int NULL,
	[LastUpdatedBy] int NULL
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
	[Subject] nvarchar(255) NULL,
	[IsDisabled] bit NULL DEFAULT 0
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
	[DateEntered] datetime NULL,
	[BusinessNumber] nvarchar(255) NULL,
	[AccountStatusID] int NULL,
	[CreditTermID] int NULL,
	[CreditLimit] float NULL,
	[Discount] int NULL,
	[TaxCodeID] int NULL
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
	[ShippingCost] float NULL,
	[ContactID] uniqueidentifier NULL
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
	[ContactID] nvarchar(255) NULL,
	[DateEntered] datetime NULL,
	[InstanceID] int NULL,
	[LastUpdated] datetime NULL,
	[OrganizationID] nvarchar(255) NULL,
	[RecordID] int NULL,
	[RecordTypeID] int NULL,
	[SheetName] nvarchar(255) NULL,
	[SheetXML] nvarchar(max) NULL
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
	[VenueName2] nvarchar(255) NULL,
	[VenueLocation1] nvarchar(255) NULL,
	[LastUpdated] datetime NULL,
	[VenueLocation2] nvarchar(255) NULL,
	[VenueLocation3] nvarchar(255) NULL,
	[VenueLocation4] nvarchar(255) NULL,
	[ScheduledMaintenance] datetime NULL,
	[ScheduledMaintenanceNotes] nvarchar(max) NULL,
	[CreatedBy] int NULL,
	[DateEntered] datetime NULL,
	[LastUpdatedBy] int NULL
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
	[NoiseFilterID] int NULL,
	[NoiseFilter] nvarchar(255) NULL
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
	[ReportData] nvarchar(max) NULL,
	[ReportName] nvarchar(max) NULL
)
GO

CREATE TABLE [dbo].[tbl_versaSheetTemplates] (
	[SheetTemplateID] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
	[LastUpdated] datetime NULL,
	[SheetTemplateName] nvarchar(255) NULL,
	[SheetXML] nvarchar(max) NULL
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
	[ResponseTypeID] int NULL,
	[SeqOrder] int NULL,
	[DateOnly] bit NULL DEFAULT 0,
	[MinValue] float NULL,
	[MaxValue] float NULL,
	[DecimalPlaces] int NULL,
	[ShowAsPercent] bit NULL DEFAULT 0,
	[CurrencyFormat] int NULL,
	[Choices] nvarchar(max) NULL,
	[ChoiceFormat] nvarchar(255) NULL,
	[AdditionalField] bit NULL DEFAULT 0,
	[ResponseStyle] nvarchar(255) NULL,
	[RequiredResponse] bit NULL DEFAULT 0,
	[ErrorMessage] nvarchar(max) NULL,
	[AllowHTML] bit NULL DEFAULT 0,
	[MaxCharacters] int NULL,
	[DefaultValue] nvarchar(max) NULL,
	[CreatedBy] int NULL,
	[UpdatedBy] int NULL,
	[DateEntered] datetime NULL,
	[LastUpdated] datetime NULL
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
	[ResponseGUID] uniqueidentifier NULL,
	[ResponseID] int NULL,
	[DateEntered] datetime NULL,
	[LastUpdated] datetime NULL
)
GO

CREATE TABLE [dbo].[tbl_VSCTQuestions] (
	[QuestionID] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
	[AdditionalField] bit NULL DEFAULT 0,
	[ChoiceFormat] nvarchar(255) NULL,
	[Choices] nvarchar(max) NULL,
	[FormID] int NULL,
	[Question] nvarchar(max) NULL,
	[ResponseTypeID] int NULL,
	[SeqOrder] int NULL,
	[DateOnly] bit NULL DEFAULT 0,
	[MinValue] float NULL,
	[MaxValue] float NULL,
	[DecimalPlaces] int NULL,
	[ShowAsPercent] bit NULL DEFAULT 0,
	[CurrencyFormat] int NULL,
	[ResponseStyle] nvarchar(255) NULL,
	[RequiredResponse] bit NULL DEFAULT 0,
	[ErrorMessage] nvarchar(max) NULL,
	[AllowHTML] bit NULL DEFAULT 0,
	[MaxCharacters] int NULL,
	[DefaultValue] nvarchar(max) NULL,
	[CreatedBy] int NULL,
	[UpdatedBy] int NULL,
	[DateEntered] datetime NULL,
	[LastUpdated] datetime NULL,
	[AdditionalFieldMessage] nvarchar(max) NULL,
	[HorizontalDisplay] bit NULL DEFAULT 0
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
	[ResponseGUID] uniqueidentifier NULL,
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

-- One row per audited access to a record (sp_Set_UserAccessAudit).
CREATE TABLE [dbo].[tbl_UserAccessAudit] (
	[Id] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
	[DateEntered] datetime NULL,
	[UserID] int NULL,
	[RecordID] int NULL,
	[RecordTypeID] int NULL,
	[SeqNum] int NULL,
	[ActionID] int NULL,
	[Notes] nvarchar(max) NULL,
	[UserIPAddress] nvarchar(255) NULL
)
GO

-- ---------------------------------------------------------------------------------------------
-- Views
-- ---------------------------------------------------------------------------------------------
-- Each call with each of its audit entries (search and reporting pages).
CREATE TABLE [dbo].[tbl_CallBilling] (
	[BilledTo] int NULL,
	[CallID] int NULL,
	[Charge] int NULL,
	[ChargeCompany] nvarchar(255) NULL,
	[ChargeType] int NULL,
	[CumulativeAuditTime] int NULL,
	[CumulativeTime] int NULL,
	[EstimatedTime] int NULL,
	[Notes] nvarchar(max) NULL,
	[NumTransactions] int NULL,
	[Quote] int NULL,
	[RefNum] nvarchar(255) NULL,
	[SiteID] int NULL,
	[SLA] nvarchar(255) NULL,
	[SysReplication] float NULL
)
GO

CREATE TABLE [dbo].[tbl_ChangeRequestBilling] (
	[BilledTo] int NULL,
	[ChangeRequestID] int NULL,
	[Charge] int NULL,
	[ChargeCompany] nvarchar(255) NULL,
	[ChargeType] int NULL,
	[CumulativeAuditTime] int NULL,
	[CumulativeTime] int NULL,
	[EstimatedTime] int NULL,
	[Notes] nvarchar(max) NULL,
	[NumTransactions] int NULL,
	[Quote] int NULL,
	[RefNum] nvarchar(255) NULL,
	[SiteID] int NULL,
	[SLA] nvarchar(255) NULL,
	[SysReplication] int NULL
)
GO

CREATE TABLE [dbo].[tbl_ProblemBilling] (
	[BilledTo] int NULL,
	[Charge] money NULL,
	[ChargeCompany] nvarchar(255) NULL,
	[ChargeType] int NULL,
	[CumulativeAuditTime] int NULL,
	[CumulativeTime] int NULL,
	[EstimatedTime] int NULL,
	[Notes] nvarchar(max) NULL,
	[NumTransactions] int NULL,
	[ProblemID] int NULL,
	[Quote] money NULL,
	[RefNum] nvarchar(255) NULL,
	[SiteID] int NULL,
	[SLA] nvarchar(255) NULL,
	[SysReplication] int NULL
)
GO

CREATE TABLE [dbo].[tbl_ActionBilling] (
	[BilledTo] int NULL,
	[Charge] decimal(18,2) NULL,
	[ChargeCompany] nvarchar(255) NULL,
	[ChargeType] int NULL,
	[CumulativeAuditTime] int NULL,
	[CumulativeTime] int NULL,
	[EstimatedTime] int NULL,
	[Notes] nvarchar(max) NULL,
	[NumTransactions] int NULL,
	[Quote] decimal(18,2) NULL,
	[RefNum] nvarchar(255) NULL,
	[SiteID] int NULL,
	[SLA] nvarchar(255) NULL,
	[SysReplication] int NULL,
	[TaskID] int NULL
)
GO

CREATE TABLE [dbo].[tbl_CustomFreeText] (
	[RecordID] int NULL,
	[RecordTypeID] int NULL,
	[CustomData] nvarchar(max) NULL,
	[CustomDataXml] nvarchar(max) NULL,
	[SiteID] int NULL
)
GO

CREATE TABLE [dbo].[tbl_VisualAlerts] (
	[QueueID] int NULL,
	[Alert1] int NULL,
	[Alert1Colour] nvarchar(255) NULL,
	[Alert2] int NULL,
	[Alert2Colour] nvarchar(255) NULL,
	[Alert3] int NULL,
	[Alert3Colour] nvarchar(255) NULL,
	[Alert4] int NULL,
	[Alert4Colour] nvarchar(255) NULL,
	[Alert5] int NULL,
	[Alert5Colour] nvarchar(255) NULL,
	[Alert6] int NULL,
	[Alert6Colour] nvarchar(255) NULL,
	[Alert7] int NULL,
	[Alert7Colour] nvarchar(255) NULL,
	[Alert8] int NULL,
	[Alert8Colour] nvarchar(255) NULL,
	[Alert9] int NULL,
	[Alert9Colour] nvarchar(255) NULL,
	[Alert10] int NULL,
	[Alert10Colour] nvarchar(255) NULL
)
GO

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
-- ---------------------------------------------------------------------------------------------
-- Stored procedures. Every input parameter defaults to NULL, so callers may leave any out.
-- *_By_Page: @CurrentPage (from 1) and @PageSize pick the rows, @SortBy picks a column (0 or
-- out of range: the key) and @SortOrder 1 sorts descending; @TotalRecords returns the count.
-- ---------------------------------------------------------------------------------------------
-- Call list for one page: filters by queue, group, assignee, keys, requestor and status list.
CREATE PROCEDURE [dbo].[sp_Get_Calls_By_Page]
	@ReqContactEmail nvarchar(4000) = NULL,
	@ReqQueueID int = NULL,
	@ReqGroupID int = NULL,
	@ReqUserID int = NULL,
	@ReqKey1ID int = NULL,
	@ReqKey2ID int = NULL,
	@ReqKey3ID int = NULL,
	@ReqStatusIDs varchar(4000) = NULL,
	@CustomMode int = NULL,
	@SortBy int = NULL,
	@SortOrder int = NULL,
	@CurrentPage int = NULL,
	@PageSize int = NULL,
	@TotalRecords int = NULL OUTPUT
AS
BEGIN
	SET NOCOUNT ON
	SELECT @TotalRecords = COUNT(*) FROM tbl_Calls R LEFT OUTER JOIN tbl_CallStatus S ON S.CallStatusID = R.CallStatusID LEFT OUTER JOIN tbl_Priority P ON P.PriorityID = R.PriorityID LEFT OUTER JOIN tbl_Users U ON U.UserID = R.UserID LEFT OUTER JOIN tbl_Users L ON L.UserID = R.CallLocked WHERE (ISNULL(@ReqQueueID, 0) = 0 OR R.QueueID = @ReqQueueID) AND (ISNULL(@ReqGroupID, 0) <= 0 OR R.GroupID = @ReqGroupID) AND (ISNULL(@ReqUserID, 0) = 0 OR (ISNULL(@CustomMode, 0) <> 54 AND R.UserID = @ReqUserID) OR (@CustomMode = 54 AND R.QueueID IN (SELECT QueueID FROM tbl_QueueUsers WHERE UserID = @ReqUserID))) AND (ISNULL(@ReqKey1ID, 0) = 0 OR R.Key1 = @ReqKey1ID) AND (ISNULL(@ReqKey2ID, 0) = 0 OR R.Key2 = @ReqKey2ID) AND (ISNULL(@ReqKey3ID, 0) = 0 OR R.Key3 = @ReqKey3ID) AND (@ReqContactEmail IS NULL OR R.Email = @ReqContactEmail OR R.ReqEmail = @ReqContactEmail) AND (@ReqStatusIDs IS NULL OR @ReqStatusIDs = '' OR (@ReqStatusIDs = '100' AND R.CallStatusID IN (1, 2, 4, 5, 7)) OR @ReqStatusIDs = '101' OR (',' + @ReqStatusIDs + ',') LIKE ('%,' + CAST(R.CallStatusID AS varchar(10)) + ',%'))
	SELECT * FROM (SELECT ROW_NUMBER() OVER (ORDER BY CASE WHEN @SortBy = 1 AND @SortOrder = 0 THEN S.CallStatusTitle END, CASE WHEN @SortBy = 1 AND @SortOrder <> 0 THEN S.CallStatusTitle END DESC, CASE WHEN @SortBy = 2 AND @SortOrder = 0 THEN R.PriorityID END, CASE WHEN @SortBy = 2 AND @SortOrder <> 0 THEN R.PriorityID END DESC, CASE WHEN @SortBy = 3 AND @SortOrder = 0 THEN R.DueDate END, CASE WHEN @SortBy = 3 AND @SortOrder <> 0 THEN R.DueDate END DESC, CASE WHEN @SortBy = 4 AND @SortOrder = 0 THEN R.Subject END, CASE WHEN @SortBy = 4 AND @SortOrder <> 0 THEN R.Subject END DESC, CASE WHEN @SortBy = 5 AND @SortOrder = 0 THEN R.QueueID END, CASE WHEN @SortBy = 5 AND @SortOrder <> 0 THEN R.QueueID END DESC, CASE WHEN @SortBy = 6 AND @SortOrder = 0 THEN R.Subject END, CASE WHEN @SortBy = 6 AND @SortOrder <> 0 THEN R.Subject END DESC, CASE WHEN @SortBy = 7 AND @SortOrder = 0 THEN R.GroupID END, CASE WHEN @SortBy = 7 AND @SortOrder <> 0 THEN R.GroupID END DESC, CASE WHEN @SortBy = 8 AND @SortOrder = 0 THEN R.FirstName END, CASE WHEN @SortBy = 8 AND @SortOrder <> 0 THEN R.FirstName END DESC, CASE WHEN @SortBy = 9 AND @SortOrder = 0 THEN R.DateEntered END, CASE WHEN @SortBy = 9 AND @SortOrder <> 0 THEN R.DateEntered END DESC, CASE WHEN @SortBy = 10 AND @SortOrder = 0 THEN R.CallID END, CASE WHEN @SortBy = 10 AND @SortOrder <> 0 THEN R.CallID END DESC, CASE WHEN @SortOrder <> 0 THEN R.CallID END DESC, R.CallID) AS RowNum, R.CallID, R.CallPID, R.CallStatusID, S.CallStatusTitle, R.QueueID, R.Subject, R.DateEntered, R.DueDate, R.PriorityID, P.PriorityDesc AS PriorityLabel, R.CallLocked, L.FirstName AS LOCKFN, L.LastName AS LOCKLN, U.FirstName AS CFN, U.LastName AS CLN, U.Username AS CUsername, R.FirstName AS RFN, R.LastName AS RLN, R.Username AS RUsername, (SELECT COUNT(*) FROM tbl_CallAuditAttach X WHERE X.CallID = R.CallID) AS NumAtt, (SELECT COUNT(*) FROM tbl_CallAudit X WHERE X.CallID = R.CallID AND X.MailFrom IS NOT NULL) AS NumEmails, (SELECT COUNT(*) FROM tbl_Actions X WHERE X.RecordID = R.CallID AND X.RecordTypeID = 1) AS NumActions, (SELECT COUNT(*) FROM tbl_Actions X WHERE X.RecordID = R.CallID AND X.RecordTypeID = 1 AND X.ActionStatusID <> 3) AS ActiveActions, (SELECT COUNT(*) FROM tbl_Calls X WHERE X.CallPID = R.CallID) AS NumChildCalls, (SELECT COUNT(*) FROM tbl_RecordLinks X WHERE X.RecordID = R.CallID AND X.RecordTypeID = 1) AS NumLinkCalls
		FROM tbl_Calls R LEFT OUTER JOIN tbl_CallStatus S ON S.CallStatusID = R.CallStatusID LEFT OUTER JOIN tbl_Priority P ON P.PriorityID = R.PriorityID LEFT OUTER JOIN tbl_Users U ON U.UserID = R.UserID LEFT OUTER JOIN tbl_Users L ON L.UserID = R.CallLocked WHERE (ISNULL(@ReqQueueID, 0) = 0 OR R.QueueID = @ReqQueueID) AND (ISNULL(@ReqGroupID, 0) <= 0 OR R.GroupID = @ReqGroupID) AND (ISNULL(@ReqUserID, 0) = 0 OR (ISNULL(@CustomMode, 0) <> 54 AND R.UserID = @ReqUserID) OR (@CustomMode = 54 AND R.QueueID IN (SELECT QueueID FROM tbl_QueueUsers WHERE UserID = @ReqUserID))) AND (ISNULL(@ReqKey1ID, 0) = 0 OR R.Key1 = @ReqKey1ID) AND (ISNULL(@ReqKey2ID, 0) = 0 OR R.Key2 = @ReqKey2ID) AND (ISNULL(@ReqKey3ID, 0) = 0 OR R.Key3 = @ReqKey3ID) AND (@ReqContactEmail IS NULL OR R.Email = @ReqContactEmail OR R.ReqEmail = @ReqContactEmail) AND (@ReqStatusIDs IS NULL OR @ReqStatusIDs = '' OR (@ReqStatusIDs = '100' AND R.CallStatusID IN (1, 2, 4, 5, 7)) OR @ReqStatusIDs = '101' OR (',' + @ReqStatusIDs + ',') LIKE ('%,' + CAST(R.CallStatusID AS varchar(10)) + ',%'))) AS PagedRows
	WHERE PagedRows.RowNum > (@CurrentPage - 1) * @PageSize AND PagedRows.RowNum <= @CurrentPage * @PageSize
	ORDER BY PagedRows.RowNum
END
GO

-- Call list for one page: filters by queue, group, assignee, keys, requestor and status list.
CREATE PROCEDURE [dbo].[sp_Get_Custom_Calls_By_Page]
	@ReqContactEmail nvarchar(4000) = NULL,
	@ReqQueueID int = NULL,
	@ReqGroupID int = NULL,
	@ReqUserID int = NULL,
	@ReqKey1ID int = NULL,
	@ReqKey2ID int = NULL,
	@ReqKey3ID int = NULL,
	@ReqStatusIDs varchar(4000) = NULL,
	@CustomMode int = NULL,
	@SortBy int = NULL,
	@SortOrder int = NULL,
	@CurrentPage int = NULL,
	@PageSize int = NULL,
	@TotalRecords int = NULL OUTPUT
AS
BEGIN
	SET NOCOUNT ON
	SELECT @TotalRecords = COUNT(*) FROM tbl_Calls R LEFT OUTER JOIN tbl_CallStatus S ON S.CallStatusID = R.CallStatusID LEFT OUTER JOIN tbl_Priority P ON P.PriorityID = R.PriorityID LEFT OUTER JOIN tbl_Users U ON U.UserID = R.UserID LEFT OUTER JOIN tbl_Users L ON L.UserID = R.CallLocked WHERE (ISNULL(@ReqQueueID, 0) = 0 OR R.QueueID = @ReqQueueID) AND (ISNULL(@ReqGroupID, 0) <= 0 OR R.GroupID = @ReqGroupID) AND (ISNULL(@ReqUserID, 0) = 0 OR (ISNULL(@CustomMode, 0) <> 54 AND R.UserID = @ReqUserID) OR (@CustomMode = 54 AND R.QueueID IN (SELECT QueueID FROM tbl_QueueUsers WHERE UserID = @ReqUserID))) AND (ISNULL(@ReqKey1ID, 0) = 0 OR R.Key1 = @ReqKey1ID) AND (ISNULL(@ReqKey2ID, 0) = 0 OR R.Key2 = @ReqKey2ID) AND (ISNULL(@ReqKey3ID, 0) = 0 OR R.Key3 = @ReqKey3ID) AND (@ReqContactEmail IS NULL OR R.Email = @ReqContactEmail OR R.ReqEmail = @ReqContactEmail) AND (@ReqStatusIDs IS NULL OR @ReqStatusIDs = '' OR (@ReqStatusIDs = '100' AND R.CallStatusID IN (1, 2, 4, 5, 7)) OR @ReqStatusIDs = '101' OR (',' + @ReqStatusIDs + ',') LIKE ('%,' + CAST(R.CallStatusID AS varchar(10)) + ',%'))
	SELECT * FROM (SELECT ROW_NUMBER() OVER (ORDER BY CASE WHEN @SortBy = 1 AND @SortOrder = 0 THEN S.CallStatusTitle END, CASE WHEN @SortBy = 1 AND @SortOrder <> 0 THEN S.CallStatusTitle END DESC, CASE WHEN @SortBy = 2 AND @SortOrder = 0 THEN R.PriorityID END, CASE WHEN @SortBy = 2 AND @SortOrder <> 0 THEN R.PriorityID END DESC, CASE WHEN @SortBy = 3 AND @SortOrder = 0 THEN R.DueDate END, CASE WHEN @SortBy = 3 AND @SortOrder <> 0 THEN R.DueDate END DESC, CASE WHEN @SortBy = 4 AND @SortOrder = 0 THEN R.Subject END, CASE WHEN @SortBy = 4 AND @SortOrder <> 0 THEN R.Subject END DESC, CASE WHEN @SortBy = 5 AND @SortOrder = 0 THEN R.QueueID END, CASE WHEN @SortBy = 5 AND @SortOrder <> 0 THEN R.QueueID END DESC, CASE WHEN @SortBy = 6 AND @SortOrder = 0 THEN R.Subject END, CASE WHEN @SortBy = 6 AND @SortOrder <> 0 THEN R.Subject END DESC, CASE WHEN @SortBy = 7 AND @SortOrder = 0 THEN R.GroupID END, CASE WHEN @SortBy = 7 AND @SortOrder <> 0 THEN R.GroupID END DESC, CASE WHEN @SortBy = 8 AND @SortOrder = 0 THEN R.FirstName END, CASE WHEN @SortBy = 8 AND @SortOrder <> 0 THEN R.FirstName END DESC, CASE WHEN @SortBy = 9 AND @SortOrder = 0 THEN R.DateEntered END, CASE WHEN @SortBy = 9 AND @SortOrder <> 0 THEN R.DateEntered END DESC, CASE WHEN @SortBy = 10 AND @SortOrder = 0 THEN R.CallID END, CASE WHEN @SortBy = 10 AND @SortOrder <> 0 THEN R.CallID END DESC, CASE WHEN @SortOrder <> 0 THEN R.CallID END DESC, R.CallID) AS RowNum, R.CallID, R.CallPID, R.CallStatusID, S.CallStatusTitle, R.QueueID, R.Subject, R.DateEntered, R.DueDate, R.PriorityID, P.PriorityDesc AS PriorityLabel, R.CallLocked, L.FirstName AS LOCKFN, L.LastName AS LOCKLN, U.FirstName AS CFN, U.LastName AS CLN, U.Username AS CUsername, R.FirstName AS RFN, R.LastName AS RLN, R.Username AS RUsername, (SELECT COUNT(*) FROM tbl_CallAuditAttach X WHERE X.CallID = R.CallID) AS NumAtt, (SELECT COUNT(*) FROM tbl_CallAudit X WHERE X.CallID = R.CallID AND X.MailFrom IS NOT NULL) AS NumEmails, (SELECT COUNT(*) FROM tbl_Actions X WHERE X.RecordID = R.CallID AND X.RecordTypeID = 1) AS NumActions, (SELECT COUNT(*) FROM tbl_Actions X WHERE X.RecordID = R.CallID AND X.RecordTypeID = 1 AND X.ActionStatusID <> 3) AS ActiveActions, (SELECT COUNT(*) FROM tbl_Calls X WHERE X.CallPID = R.CallID) AS NumChildCalls, (SELECT COUNT(*) FROM tbl_RecordLinks X WHERE X.RecordID = R.CallID AND X.RecordTypeID = 1) AS NumLinkCalls
		FROM tbl_Calls R LEFT OUTER JOIN tbl_CallStatus S ON S.CallStatusID = R.CallStatusID LEFT OUTER JOIN tbl_Priority P ON P.PriorityID = R.PriorityID LEFT OUTER JOIN tbl_Users U ON U.UserID = R.UserID LEFT OUTER JOIN tbl_Users L ON L.UserID = R.CallLocked WHERE (ISNULL(@ReqQueueID, 0) = 0 OR R.QueueID = @ReqQueueID) AND (ISNULL(@ReqGroupID, 0) <= 0 OR R.GroupID = @ReqGroupID) AND (ISNULL(@ReqUserID, 0) = 0 OR (ISNULL(@CustomMode, 0) <> 54 AND R.UserID = @ReqUserID) OR (@CustomMode = 54 AND R.QueueID IN (SELECT QueueID FROM tbl_QueueUsers WHERE UserID = @ReqUserID))) AND (ISNULL(@ReqKey1ID, 0) = 0 OR R.Key1 = @ReqKey1ID) AND (ISNULL(@ReqKey2ID, 0) = 0 OR R.Key2 = @ReqKey2ID) AND (ISNULL(@ReqKey3ID, 0) = 0 OR R.Key3 = @ReqKey3ID) AND (@ReqContactEmail IS NULL OR R.Email = @ReqContactEmail OR R.ReqEmail = @ReqContactEmail) AND (@ReqStatusIDs IS NULL OR @ReqStatusIDs = '' OR (@ReqStatusIDs = '100' AND R.CallStatusID IN (1, 2, 4, 5, 7)) OR @ReqStatusIDs = '101' OR (',' + @ReqStatusIDs + ',') LIKE ('%,' + CAST(R.CallStatusID AS varchar(10)) + ',%'))) AS PagedRows
	WHERE PagedRows.RowNum > (@CurrentPage - 1) * @PageSize AND PagedRows.RowNum <= @CurrentPage * @PageSize
	ORDER BY PagedRows.RowNum
END
GO

-- Problem list for one page: filters by queue, group, assignee, keys, requestor and status list.
CREATE PROCEDURE [dbo].[sp_Get_Problems_By_Page]
	@ReqContactEmail nvarchar(4000) = NULL,
	@ReqQueueID int = NULL,
	@ReqGroupID int = NULL,
	@ReqUserID int = NULL,
	@ReqKey1ID int = NULL,
	@ReqKey2ID int = NULL,
	@ReqKey3ID int = NULL,
	@ReqStatusIDs nvarchar(4000) = NULL,
	@CustomMode int = NULL,
	@SortBy int = NULL,
	@SortOrder int = NULL,
	@CurrentPage int = NULL,
	@PageSize int = NULL,
	@TotalRecords int = NULL OUTPUT
AS
BEGIN
	SET NOCOUNT ON
	SELECT @TotalRecords = COUNT(*) FROM tbl_Problems R LEFT OUTER JOIN tbl_ProblemStatus S ON S.ProblemStatusID = R.ProblemStatusID LEFT OUTER JOIN tbl_Priority P ON P.PriorityID = R.PriorityID LEFT OUTER JOIN tbl_Users U ON U.UserID = R.UserID LEFT OUTER JOIN tbl_Users L ON L.UserID = R.ProblemLocked WHERE (ISNULL(@ReqQueueID, 0) = 0 OR R.QueueID = @ReqQueueID) AND (ISNULL(@ReqGroupID, 0) <= 0 OR R.GroupID = @ReqGroupID) AND (ISNULL(@ReqUserID, 0) = 0 OR (ISNULL(@CustomMode, 0) <> 54 AND R.UserID = @ReqUserID) OR (@CustomMode = 54 AND R.QueueID IN (SELECT QueueID FROM tbl_QueueUsers WHERE UserID = @ReqUserID))) AND (ISNULL(@ReqKey1ID, 0) = 0 OR R.Key1 = @ReqKey1ID) AND (ISNULL(@ReqKey2ID, 0) = 0 OR R.Key2 = @ReqKey2ID) AND (ISNULL(@ReqKey3ID, 0) = 0 OR R.Key3 = @ReqKey3ID) AND (@ReqContactEmail IS NULL OR R.Email = @ReqContactEmail OR R.ReqEmail = @ReqContactEmail) AND (@ReqStatusIDs IS NULL OR @ReqStatusIDs = '' OR (@ReqStatusIDs = '100' AND R.ProblemStatusID IN (1, 2, 4, 5, 7)) OR @ReqStatusIDs = '101' OR (',' + @ReqStatusIDs + ',') LIKE ('%,' + CAST(R.ProblemStatusID AS varchar(10)) + ',%'))
	SELECT * FROM (SELECT ROW_NUMBER() OVER (ORDER BY CASE WHEN @SortBy = 1 AND @SortOrder = 0 THEN S.ProblemStatusTitle END, CASE WHEN @SortBy = 1 AND @SortOrder <> 0 THEN S.ProblemStatusTitle END DESC, CASE WHEN @SortBy = 2 AND @SortOrder = 0 THEN R.PriorityID END, CASE WHEN @SortBy = 2 AND @SortOrder <> 0 THEN R.PriorityID END DESC, CASE WHEN @SortBy = 3 AND @SortOrder = 0 THEN R.DueDate END, CASE WHEN @SortBy = 3 AND @SortOrder <> 0 THEN R.DueDate END DESC, CASE WHEN @SortBy = 4 AND @SortOrder = 0 THEN R.Subject END, CASE WHEN @SortBy = 4 AND @SortOrder <> 0 THEN R.Subject END DESC, CASE WHEN @SortBy = 5 AND @SortOrder = 0 THEN R.QueueID END, CASE WHEN @SortBy = 5 AND @SortOrder <> 0 THEN R.QueueID END DESC, CASE WHEN @SortBy = 6 AND @SortOrder = 0 THEN R.Subject END, CASE WHEN @SortBy = 6 AND @SortOrder <> 0 THEN R.Subject END DESC, CASE WHEN @SortBy = 7 AND @SortOrder = 0 THEN R.GroupID END, CASE WHEN @SortBy = 7 AND @SortOrder <> 0 THEN R.GroupID END DESC, CASE WHEN @SortBy = 8 AND @SortOrder = 0 THEN R.FirstName END, CASE WHEN @SortBy = 8 AND @SortOrder <> 0 THEN R.FirstName END DESC, CASE WHEN @SortBy = 9 AND @SortOrder = 0 THEN R.DateEntered END, CASE WHEN @SortBy = 9 AND @SortOrder <> 0 THEN R.DateEntered END DESC, CASE WHEN @SortBy = 10 AND @SortOrder = 0 THEN R.ProblemID END, CASE WHEN @SortBy = 10 AND @SortOrder <> 0 THEN R.ProblemID END DESC, CASE WHEN @SortOrder <> 0 THEN R.ProblemID END DESC, R.ProblemID) AS RowNum, R.ProblemID, R.ProblemPID, R.ProblemStatusID, S.ProblemStatusTitle, R.QueueID, R.Subject, R.DateEntered, R.DueDate, R.PriorityID, P.PriorityDesc AS PriorityLabel, R.ProblemLocked, L.FirstName AS LOCKFN, L.LastName AS LOCKLN, U.FirstName AS CFN, U.LastName AS CLN, U.Username AS CUsername, R.FirstName AS RFN, R.LastName AS RLN, R.Username AS RUsername, (SELECT COUNT(*) FROM tbl_ProblemAuditAttach X WHERE X.ProblemID = R.ProblemID) AS NumAtt, (SELECT COUNT(*) FROM tbl_ProblemAudit X WHERE X.ProblemID = R.ProblemID AND X.MailFrom IS NOT NULL) AS NumEmails, (SELECT COUNT(*) FROM tbl_Actions X WHERE X.RecordID = R.ProblemID AND X.RecordTypeID = 4) AS NumActions, (SELECT COUNT(*) FROM tbl_Actions X WHERE X.RecordID = R.ProblemID AND X.RecordTypeID = 4 AND X.ActionStatusID <> 3) AS ActiveActions, (SELECT COUNT(*) FROM tbl_Problems X WHERE X.ProblemPID = R.ProblemID) AS NumChildProblems, (SELECT COUNT(*) FROM tbl_RecordLinks X WHERE X.RecordID = R.ProblemID AND X.RecordTypeID = 4) AS NumLinkProblems
		FROM tbl_Problems R LEFT OUTER JOIN tbl_ProblemStatus S ON S.ProblemStatusID = R.ProblemStatusID LEFT OUTER JOIN tbl_Priority P ON P.PriorityID = R.PriorityID LEFT OUTER JOIN tbl_Users U ON U.UserID = R.UserID LEFT OUTER JOIN tbl_Users L ON L.UserID = R.ProblemLocked WHERE (ISNULL(@ReqQueueID, 0) = 0 OR R.QueueID = @ReqQueueID) AND (ISNULL(@ReqGroupID, 0) <= 0 OR R.GroupID = @ReqGroupID) AND (ISNULL(@ReqUserID, 0) = 0 OR (ISNULL(@CustomMode, 0) <> 54 AND R.UserID = @ReqUserID) OR (@CustomMode = 54 AND R.QueueID IN (SELECT QueueID FROM tbl_QueueUsers WHERE UserID = @ReqUserID))) AND (ISNULL(@ReqKey1ID, 0) = 0 OR R.Key1 = @ReqKey1ID) AND (ISNULL(@ReqKey2ID, 0) = 0 OR R.Key2 = @ReqKey2ID) AND (ISNULL(@ReqKey3ID, 0) = 0 OR R.Key3 = @ReqKey3ID) AND (@ReqContactEmail IS NULL OR R.Email = @ReqContactEmail OR R.ReqEmail = @ReqContactEmail) AND (@ReqStatusIDs IS NULL OR @ReqStatusIDs = '' OR (@ReqStatusIDs = '100' AND R.ProblemStatusID IN (1, 2, 4, 5, 7)) OR @ReqStatusIDs = '101' OR (',' + @ReqStatusIDs + ',') LIKE ('%,' + CAST(R.ProblemStatusID AS varchar(10)) + ',%'))) AS PagedRows
	WHERE PagedRows.RowNum > (@CurrentPage - 1) * @PageSize AND PagedRows.RowNum <= @CurrentPage * @PageSize
	ORDER BY PagedRows.RowNum
END
GO

-- Problem list for one page: filters by queue, group, assignee, keys, requestor and status list.
CREATE PROCEDURE [dbo].[sp_Get_Custom_Problems_By_Page]
	@ReqContactEmail nvarchar(4000) = NULL,
	@ReqQueueID int = NULL,
	@ReqGroupID int = NULL,
	@ReqUserID int = NULL,
	@ReqKey1ID int = NULL,
	@ReqKey2ID int = NULL,
	@ReqKey3ID int = NULL,
	@ReqStatusIDs varchar(4000) = NULL,
	@CustomMode int = NULL,
	@SortBy int = NULL,
	@SortOrder int = NULL,
	@CurrentPage int = NULL,
	@PageSize int = NULL,
	@TotalRecords int = NULL OUTPUT
AS
BEGIN
	SET NOCOUNT ON
	SELECT @TotalRecords = COUNT(*) FROM tbl_Problems R LEFT OUTER JOIN tbl_ProblemStatus S ON S.ProblemStatusID = R.ProblemStatusID LEFT OUTER JOIN tbl_Priority P ON P.PriorityID = R.PriorityID LEFT OUTER JOIN tbl_Users U ON U.UserID = R.UserID LEFT OUTER JOIN tbl_Users L ON L.UserID = R.ProblemLocked WHERE (ISNULL(@ReqQueueID, 0) = 0 OR R.QueueID = @ReqQueueID) AND (ISNULL(@ReqGroupID, 0) <= 0 OR R.GroupID = @ReqGroupID) AND (ISNULL(@ReqUserID, 0) = 0 OR (ISNULL(@CustomMode, 0) <> 54 AND R.UserID = @ReqUserID) OR (@CustomMode = 54 AND R.QueueID IN (SELECT QueueID FROM tbl_QueueUsers WHERE UserID = @ReqUserID))) AND (ISNULL(@ReqKey1ID, 0) = 0 OR R.Key1 = @ReqKey1ID) AND (ISNULL(@ReqKey2ID, 0) = 0 OR R.Key2 = @ReqKey2ID) AND (ISNULL(@ReqKey3ID, 0) = 0 OR R.Key3 = @ReqKey3ID) AND (@ReqContactEmail IS NULL OR R.Email = @ReqContactEmail OR R.ReqEmail = @ReqContactEmail) AND (@ReqStatusIDs IS NULL OR @ReqStatusIDs = '' OR (@ReqStatusIDs = '100' AND R.ProblemStatusID IN (1, 2, 4, 5, 7)) OR @ReqStatusIDs = '101' OR (',' + @ReqStatusIDs + ',') LIKE ('%,' + CAST(R.ProblemStatusID AS varchar(10)) + ',%'))
	SELECT * FROM (SELECT ROW_NUMBER() OVER (ORDER BY CASE WHEN @SortBy = 1 AND @SortOrder = 0 THEN S.ProblemStatusTitle END, CASE WHEN @SortBy = 1 AND @SortOrder <> 0 THEN S.ProblemStatusTitle END DESC, CASE WHEN @SortBy = 2 AND @SortOrder = 0 THEN R.PriorityID END, CASE WHEN @SortBy = 2 AND @SortOrder <> 0 THEN R.PriorityID END DESC, CASE WHEN @SortBy = 3 AND @SortOrder = 0 THEN R.DueDate END, CASE WHEN @SortBy = 3 AND @SortOrder <> 0 THEN R.DueDate END DESC, CASE WHEN @SortBy = 4 AND @SortOrder = 0 THEN R.Subject END, CASE WHEN @SortBy = 4 AND @SortOrder <> 0 THEN R.Subject END DESC, CASE WHEN @SortBy = 5 AND @SortOrder = 0 THEN R.QueueID END, CASE WHEN @SortBy = 5 AND @SortOrder <> 0 THEN R.QueueID END DESC, CASE WHEN @SortBy = 6 AND @SortOrder = 0 THEN R.Subject END, CASE WHEN @SortBy = 6 AND @SortOrder <> 0 THEN R.Subject END DESC, CASE WHEN @SortBy = 7 AND @SortOrder = 0 THEN R.GroupID END, CASE WHEN @SortBy = 7 AND @SortOrder <> 0 THEN R.GroupID END DESC, CASE WHEN @SortBy = 8 AND @SortOrder = 0 THEN R.FirstName END, CASE WHEN @SortBy = 8 AND @SortOrder <> 0 THEN R.FirstName END DESC, CASE WHEN @SortBy = 9 AND @SortOrder = 0 THEN R.DateEntered END, CASE WHEN @SortBy = 9 AND @SortOrder <> 0 THEN R.DateEntered END DESC, CASE WHEN @SortBy = 10 AND @SortOrder = 0 THEN R.ProblemID END, CASE WHEN @SortBy = 10 AND @SortOrder <> 0 THEN R.ProblemID END DESC, CASE WHEN @SortOrder <> 0 THEN R.ProblemID END DESC, R.ProblemID) AS RowNum, R.ProblemID, R.ProblemPID, R.ProblemStatusID, S.ProblemStatusTitle, R.QueueID, R.Subject, R.DateEntered, R.DueDate, R.PriorityID, P.PriorityDesc AS PriorityLabel, R.ProblemLocked, L.FirstName AS LOCKFN, L.LastName AS LOCKLN, U.FirstName AS CFN, U.LastName AS CLN, U.Username AS CUsername, R.FirstName AS RFN, R.LastName AS RLN, R.Username AS RUsername, (SELECT COUNT(*) FROM tbl_ProblemAuditAttach X WHERE X.ProblemID = R.ProblemID) AS NumAtt, (SELECT COUNT(*) FROM tbl_ProblemAudit X WHERE X.ProblemID = R.ProblemID AND X.MailFrom IS NOT NULL) AS NumEmails, (SELECT COUNT(*) FROM tbl_Actions X WHERE X.RecordID = R.ProblemID AND X.RecordTypeID = 4) AS NumActions, (SELECT COUNT(*) FROM tbl_Actions X WHERE X.RecordID = R.ProblemID AND X.RecordTypeID = 4 AND X.ActionStatusID <> 3) AS ActiveActions, (SELECT COUNT(*) FROM tbl_Problems X WHERE X.ProblemPID = R.ProblemID) AS NumChildProblems, (SELECT COUNT(*) FROM tbl_RecordLinks X WHERE X.RecordID = R.ProblemID AND X.RecordTypeID = 4) AS NumLinkProblems
		FROM tbl_Problems R LEFT OUTER JOIN tbl_ProblemStatus S ON S.ProblemStatusID = R.ProblemStatusID LEFT OUTER JOIN tbl_Priority P ON P.PriorityID = R.PriorityID LEFT OUTER JOIN tbl_Users U ON U.UserID = R.UserID LEFT OUTER JOIN tbl_Users L ON L.UserID = R.ProblemLocked WHERE (ISNULL(@ReqQueueID, 0) = 0 OR R.QueueID = @ReqQueueID) AND (ISNULL(@ReqGroupID, 0) <= 0 OR R.GroupID = @ReqGroupID) AND (ISNULL(@ReqUserID, 0) = 0 OR (ISNULL(@CustomMode, 0) <> 54 AND R.UserID = @ReqUserID) OR (@CustomMode = 54 AND R.QueueID IN (SELECT QueueID FROM tbl_QueueUsers WHERE UserID = @ReqUserID))) AND (ISNULL(@ReqKey1ID, 0) = 0 OR R.Key1 = @ReqKey1ID) AND (ISNULL(@ReqKey2ID, 0) = 0 OR R.Key2 = @ReqKey2ID) AND (ISNULL(@ReqKey3ID, 0) = 0 OR R.Key3 = @ReqKey3ID) AND (@ReqContactEmail IS NULL OR R.Email = @ReqContactEmail OR R.ReqEmail = @ReqContactEmail) AND (@ReqStatusIDs IS NULL OR @ReqStatusIDs = '' OR (@ReqStatusIDs = '100' AND R.ProblemStatusID IN (1, 2, 4, 5, 7)) OR @ReqStatusIDs = '101' OR (',' + @ReqStatusIDs + ',') LIKE ('%,' + CAST(R.ProblemStatusID AS varchar(10)) + ',%'))) AS PagedRows
	WHERE PagedRows.RowNum > (@CurrentPage - 1) * @PageSize AND PagedRows.RowNum <= @CurrentPage * @PageSize
	ORDER BY PagedRows.RowNum
END
GO

-- ChangeRequest list for one page: filters by queue, group, assignee, keys, requestor and status list.
CREATE PROCEDURE [dbo].[sp_Get_ChangeRequests_By_Page]
	@ReqContactEmail nvarchar(4000) = NULL,
	@ReqQueueID int = NULL,
	@ReqGroupID int = NULL,
	@ReqUserID int = NULL,
	@ReqKey1ID int = NULL,
	@ReqKey2ID int = NULL,
	@ReqKey3ID int = NULL,
	@ReqStatusIDs varchar(4000) = NULL,
	@CustomMode int = NULL,
	@SortBy int = NULL,
	@SortOrder int = NULL,
	@CurrentPage int = NULL,
	@PageSize int = NULL,
	@TotalRecords int = NULL OUTPUT
AS
BEGIN
	SET NOCOUNT ON
	SELECT @TotalRecords = COUNT(*) FROM tbl_ChangeRequests R LEFT OUTER JOIN tbl_ChangeRequestStatus S ON S.ChangeRequestStatusID = R.ChangeRequestStatusID LEFT OUTER JOIN tbl_Priority P ON P.PriorityID = R.PriorityID LEFT OUTER JOIN tbl_Users U ON U.UserID = R.UserID LEFT OUTER JOIN tbl_Users L ON L.UserID = R.ChangeRequestLocked LEFT OUTER JOIN tbl_Calls C ON C.CallID = R.CallID LEFT OUTER JOIN tbl_CallStatus CS ON CS.CallStatusID = C.CallStatusID LEFT OUTER JOIN tbl_Problems PR ON PR.ProblemID = R.ProblemID LEFT OUTER JOIN tbl_ProblemStatus PS ON PS.ProblemStatusID = PR.ProblemStatusID WHERE (ISNULL(@ReqQueueID, 0) = 0 OR R.QueueID = @ReqQueueID) AND (ISNULL(@ReqGroupID, 0) <= 0 OR R.GroupID = @ReqGroupID) AND (ISNULL(@ReqUserID, 0) = 0 OR (ISNULL(@CustomMode, 0) <> 54 AND R.UserID = @ReqUserID) OR (@CustomMode = 54 AND R.QueueID IN (SELECT QueueID FROM tbl_QueueUsers WHERE UserID = @ReqUserID))) AND (ISNULL(@ReqKey1ID, 0) = 0 OR R.Key1 = @ReqKey1ID) AND (ISNULL(@ReqKey2ID, 0) = 0 OR R.Key2 = @ReqKey2ID) AND (ISNULL(@ReqKey3ID, 0) = 0 OR R.Key3 = @ReqKey3ID) AND (@ReqContactEmail IS NULL OR R.Email = @ReqContactEmail OR R.ReqEmail = @ReqContactEmail) AND (@ReqStatusIDs IS NULL OR @ReqStatusIDs = '' OR (@ReqStatusIDs = '100' AND R.ChangeRequestStatusID IN (1, 2, 4, 5, 7)) OR @ReqStatusIDs = '101' OR (',' + @ReqStatusIDs + ',') LIKE ('%,' + CAST(R.ChangeRequestStatusID AS varchar(10)) + ',%'))
	SELECT * FROM (SELECT ROW_NUMBER() OVER (ORDER BY CASE WHEN @SortBy = 1 AND @SortOrder = 0 THEN S.ChangeRequestStatusTitle END, CASE WHEN @SortBy = 1 AND @SortOrder <> 0 THEN S.ChangeRequestStatusTitle END DESC, CASE WHEN @SortBy = 2 AND @SortOrder = 0 THEN R.PriorityID END, CASE WHEN @SortBy = 2 AND @SortOrder <> 0 THEN R.PriorityID END DESC, CASE WHEN @SortBy = 3 AND @SortOrder = 0 THEN R.DueDate END, CASE WHEN @SortBy = 3 AND @SortOrder <> 0 THEN R.DueDate END DESC, CASE WHEN @SortBy = 4 AND @SortOrder = 0 THEN R.Subject END, CASE WHEN @SortBy = 4 AND @SortOrder <> 0 THEN R.Subject END DESC, CASE WHEN @SortBy = 5 AND @SortOrder = 0 THEN R.QueueID END, CASE WHEN @SortBy = 5 AND @SortOrder <> 0 THEN R.QueueID END DESC, CASE WHEN @SortBy = 6 AND @SortOrder = 0 THEN R.Subject END, CASE WHEN @SortBy = 6 AND @SortOrder <> 0 THEN R.Subject END DESC, CASE WHEN @SortBy = 7 AND @SortOrder = 0 THEN R.GroupID END, CASE WHEN @SortBy = 7 AND @SortOrder <> 0 THEN R.GroupID END DESC, CASE WHEN @SortBy = 8 AND @SortOrder = 0 THEN R.FirstName END, CASE WHEN @SortBy = 8 AND @SortOrder <> 0 THEN R.FirstName END DESC, CASE WHEN @SortBy = 9 AND @SortOrder = 0 THEN R.DateEntered END, CASE WHEN @SortBy = 9 AND @SortOrder <> 0 THEN R.DateEntered END DESC, CASE WHEN @SortBy = 10 AND @SortOrder = 0 THEN R.ChangeRequestID END, CASE WHEN @SortBy = 10 AND @SortOrder <> 0 THEN R.ChangeRequestID END DESC, CASE WHEN @SortOrder <> 0 THEN R.ChangeRequestID END DESC, R.ChangeRequestID) AS RowNum, R.ChangeRequestID, R.ChangeRequestPID, R.ChangeRequestStatusID, S.ChangeRequestStatusTitle, R.QueueID, R.Subject, R.DateEntered, R.DueDate, R.PriorityID, P.PriorityDesc AS PriorityLabel, R.ChangeRequestLocked, L.FirstName AS LOCKFN, L.LastName AS LOCKLN, U.FirstName AS CFN, U.LastName AS CLN, U.Username AS CUsername, R.FirstName AS RFN, R.LastName AS RLN, R.Username AS RUsername, (SELECT COUNT(*) FROM tbl_ChangeRequestAuditAttach X WHERE X.ChangeRequestID = R.ChangeRequestID) AS NumAtt, (SELECT COUNT(*) FROM tbl_ChangeRequestAudit X WHERE X.ChangeRequestID = R.ChangeRequestID AND X.MailFrom IS NOT NULL) AS NumEmails, (SELECT COUNT(*) FROM tbl_Actions X WHERE X.RecordID = R.ChangeRequestID AND X.RecordTypeID = 8) AS NumActions, (SELECT COUNT(*) FROM tbl_Actions X WHERE X.RecordID = R.ChangeRequestID AND X.RecordTypeID = 8 AND X.ActionStatusID <> 3) AS ActiveActions, (SELECT COUNT(*) FROM tbl_ChangeRequests X WHERE X.ChangeRequestPID = R.ChangeRequestID) AS NumChildChangeRequests, (SELECT COUNT(*) FROM tbl_RecordLinks X WHERE X.RecordID = R.ChangeRequestID AND X.RecordTypeID = 8) AS NumLinkChangeRequests, R.CallID, R.ProblemID, CS.CallStatusTitle, PS.ProblemStatusTitle
		FROM tbl_ChangeRequests R LEFT OUTER JOIN tbl_ChangeRequestStatus S ON S.ChangeRequestStatusID = R.ChangeRequestStatusID LEFT OUTER JOIN tbl_Priority P ON P.PriorityID = R.PriorityID LEFT OUTER JOIN tbl_Users U ON U.UserID = R.UserID LEFT OUTER JOIN tbl_Users L ON L.UserID = R.ChangeRequestLocked LEFT OUTER JOIN tbl_Calls C ON C.CallID = R.CallID LEFT OUTER JOIN tbl_CallStatus CS ON CS.CallStatusID = C.CallStatusID LEFT OUTER JOIN tbl_Problems PR ON PR.ProblemID = R.ProblemID LEFT OUTER JOIN tbl_ProblemStatus PS ON PS.ProblemStatusID = PR.ProblemStatusID WHERE (ISNULL(@ReqQueueID, 0) = 0 OR R.QueueID = @ReqQueueID) AND (ISNULL(@ReqGroupID, 0) <= 0 OR R.GroupID = @ReqGroupID) AND (ISNULL(@ReqUserID, 0) = 0 OR (ISNULL(@CustomMode, 0) <> 54 AND R.UserID = @ReqUserID) OR (@CustomMode = 54 AND R.QueueID IN (SELECT QueueID FROM tbl_QueueUsers WHERE UserID = @ReqUserID))) AND (ISNULL(@ReqKey1ID, 0) = 0 OR R.Key1 = @ReqKey1ID) AND (ISNULL(@ReqKey2ID, 0) = 0 OR R.Key2 = @ReqKey2ID) AND (ISNULL(@ReqKey3ID, 0) = 0 OR R.Key3 = @ReqKey3ID) AND (@ReqContactEmail IS NULL OR R.Email = @ReqContactEmail OR R.ReqEmail = @ReqContactEmail) AND (@ReqStatusIDs IS NULL OR @ReqStatusIDs = '' OR (@ReqStatusIDs = '100' AND R.ChangeRequestStatusID IN (1, 2, 4, 5, 7)) OR @ReqStatusIDs = '101' OR (',' + @ReqStatusIDs + ',') LIKE ('%,' + CAST(R.ChangeRequestStatusID AS varchar(10)) + ',%'))) AS PagedRows
	WHERE PagedRows.RowNum > (@CurrentPage - 1) * @PageSize AND PagedRows.RowNum <= @CurrentPage * @PageSize
	ORDER BY PagedRows.RowNum
END
GO

-- ChangeRequest list for one page: filters by queue, group, assignee, keys, requestor and status list.
CREATE PROCEDURE [dbo].[sp_Get_Custom_ChangeRequests_By_Page]
	@ReqContactEmail nvarchar(4000) = NULL,
	@ReqQueueID int = NULL,
	@ReqGroupID int = NULL,
	@ReqUserID int = NULL,
	@ReqKey1ID int = NULL,
	@ReqKey2ID int = NULL,
	@ReqKey3ID int = NULL,
	@ReqStatusIDs varchar(4000) = NULL,
	@CustomMode int = NULL,
	@SortBy int = NULL,
	@SortOrder int = NULL,
	@CurrentPage int = NULL,
	@PageSize int = NULL,
	@TotalRecords int = NULL OUTPUT
AS
BEGIN
	SET NOCOUNT ON
	SELECT @TotalRecords = COUNT(*) FROM tbl_ChangeRequests R LEFT OUTER JOIN tbl_ChangeRequestStatus S ON S.ChangeRequestStatusID = R.ChangeRequestStatusID LEFT OUTER JOIN tbl_Priority P ON P.PriorityID = R.PriorityID LEFT OUTER JOIN tbl_Users U ON U.UserID = R.UserID LEFT OUTER JOIN tbl_Users L ON L.UserID = R.ChangeRequestLocked LEFT OUTER JOIN tbl_Calls C ON C.CallID = R.CallID LEFT OUTER JOIN tbl_CallStatus CS ON CS.CallStatusID = C.CallStatusID LEFT OUTER JOIN tbl_Problems PR ON PR.ProblemID = R.ProblemID LEFT OUTER JOIN tbl_ProblemStatus PS ON PS.ProblemStatusID = PR.ProblemStatusID WHERE (ISNULL(@ReqQueueID, 0) = 0 OR R.QueueID = @ReqQueueID) AND (ISNULL(@ReqGroupID, 0) <= 0 OR R.GroupID = @ReqGroupID) AND (ISNULL(@ReqUserID, 0) = 0 OR (ISNULL(@CustomMode, 0) <> 54 AND R.UserID = @ReqUserID) OR (@CustomMode = 54 AND R.QueueID IN (SELECT QueueID FROM tbl_QueueUsers WHERE UserID = @ReqUserID))) AND (ISNULL(@ReqKey1ID, 0) = 0 OR R.Key1 = @ReqKey1ID) AND (ISNULL(@ReqKey2ID, 0) = 0 OR R.Key2 = @ReqKey2ID) AND (ISNULL(@ReqKey3ID, 0) = 0 OR R.Key3 = @ReqKey3ID) AND (@ReqContactEmail IS NULL OR R.Email = @ReqContactEmail OR R.ReqEmail = @ReqContactEmail) AND (@ReqStatusIDs IS NULL OR @ReqStatusIDs = '' OR (@ReqStatusIDs = '100' AND R.ChangeRequestStatusID IN (1, 2, 4, 5, 7)) OR @ReqStatusIDs = '101' OR (',' + @ReqStatusIDs + ',') LIKE ('%,' + CAST(R.ChangeRequestStatusID AS varchar(10)) + ',%'))
	SELECT * FROM (SELECT ROW_NUMBER() OVER (ORDER BY CASE WHEN @SortBy = 1 AND @SortOrder = 0 THEN S.ChangeRequestStatusTitle END, CASE WHEN @SortBy = 1 AND @SortOrder <> 0 THEN S.ChangeRequestStatusTitle END DESC, CASE WHEN @SortBy = 2 AND @SortOrder = 0 THEN R.PriorityID END, CASE WHEN @SortBy = 2 AND @SortOrder <> 0 THEN R.PriorityID END DESC, CASE WHEN @SortBy = 3 AND @SortOrder = 0 THEN R.DueDate END, CASE WHEN @SortBy = 3 AND @SortOrder <> 0 THEN R.DueDate END DESC, CASE WHEN @SortBy = 4 AND @SortOrder = 0 THEN R.Subject END, CASE WHEN @SortBy = 4 AND @SortOrder <> 0 THEN R.Subject END DESC, CASE WHEN @SortBy = 5 AND @SortOrder = 0 THEN R.QueueID END, CASE WHEN @SortBy = 5 AND @SortOrder <> 0 THEN R.QueueID END DESC, CASE WHEN @SortBy = 6 AND @SortOrder = 0 THEN R.Subject END, CASE WHEN @SortBy = 6 AND @SortOrder <> 0 THEN R.Subject END DESC, CASE WHEN @SortBy = 7 AND @SortOrder = 0 THEN R.GroupID END, CASE WHEN @SortBy = 7 AND @SortOrder <> 0 THEN R.GroupID END DESC, CASE WHEN @SortBy = 8 AND @SortOrder = 0 THEN R.FirstName END, CASE WHEN @SortBy = 8 AND @SortOrder <> 0 THEN R.FirstName END DESC, CASE WHEN @SortBy = 9 AND @SortOrder = 0 THEN R.DateEntered END, CASE WHEN @SortBy = 9 AND @SortOrder <> 0 THEN R.DateEntered END DESC, CASE WHEN @SortBy = 10 AND @SortOrder = 0 THEN R.ChangeRequestID END, CASE WHEN @SortBy = 10 AND @SortOrder <> 0 THEN R.ChangeRequestID END DESC, CASE WHEN @SortOrder <> 0 THEN R.ChangeRequestID END DESC, R.ChangeRequestID) AS RowNum, R.ChangeRequestID, R.ChangeRequestPID, R.ChangeRequestStatusID, S.ChangeRequestStatusTitle, R.QueueID, R.Subject, R.DateEntered, R.DueDate, R.PriorityID, P.PriorityDesc AS PriorityLabel, R.ChangeRequestLocked, L.FirstName AS LOCKFN, L.LastName AS LOCKLN, U.FirstName AS CFN, U.LastName AS CLN, U.Username AS CUsername, R.FirstName AS RFN, R.LastName AS RLN, R.Username AS RUsername, (SELECT COUNT(*) FROM tbl_ChangeRequestAuditAttach X WHERE X.ChangeRequestID = R.ChangeRequestID) AS NumAtt, (SELECT COUNT(*) FROM tbl_ChangeRequestAudit X WHERE X.ChangeRequestID = R.ChangeRequestID AND X.MailFrom IS NOT NULL) AS NumEmails, (SELECT COUNT(*) FROM tbl_Actions X WHERE X.RecordID = R.ChangeRequestID AND X.RecordTypeID = 8) AS NumActions, (SELECT COUNT(*) FROM tbl_Actions X WHERE X.RecordID = R.ChangeRequestID AND X.RecordTypeID = 8 AND X.ActionStatusID <> 3) AS ActiveActions, (SELECT COUNT(*) FROM tbl_ChangeRequests X WHERE X.ChangeRequestPID = R.ChangeRequestID) AS NumChildChangeRequests, (SELECT COUNT(*) FROM tbl_RecordLinks X WHERE X.RecordID = R.ChangeRequestID AND X.RecordTypeID = 8) AS NumLinkChangeRequests, R.CallID, R.ProblemID, CS.CallStatusTitle, PS.ProblemStatusTitle
		FROM tbl_ChangeRequests R LEFT OUTER JOIN tbl_ChangeRequestStatus S ON S.ChangeRequestStatusID = R.ChangeRequestStatusID LEFT OUTER JOIN tbl_Priority P ON P.PriorityID = R.PriorityID LEFT OUTER JOIN tbl_Users U ON U.UserID = R.UserID LEFT OUTER JOIN tbl_Users L ON L.UserID = R.ChangeRequestLocked LEFT OUTER JOIN tbl_Calls C ON C.CallID = R.CallID LEFT OUTER JOIN tbl_CallStatus CS ON CS.CallStatusID = C.CallStatusID LEFT OUTER JOIN tbl_Problems PR ON PR.ProblemID = R.ProblemID LEFT OUTER JOIN tbl_ProblemStatus PS ON PS.ProblemStatusID = PR.ProblemStatusID WHERE (ISNULL(@ReqQueueID, 0) = 0 OR R.QueueID = @ReqQueueID) AND (ISNULL(@ReqGroupID, 0) <= 0 OR R.GroupID = @ReqGroupID) AND (ISNULL(@ReqUserID, 0) = 0 OR (ISNULL(@CustomMode, 0) <> 54 AND R.UserID = @ReqUserID) OR (@CustomMode = 54 AND R.QueueID IN (SELECT QueueID FROM tbl_QueueUsers WHERE UserID = @ReqUserID))) AND (ISNULL(@ReqKey1ID, 0) = 0 OR R.Key1 = @ReqKey1ID) AND (ISNULL(@ReqKey2ID, 0) = 0 OR R.Key2 = @ReqKey2ID) AND (ISNULL(@ReqKey3ID, 0) = 0 OR R.Key3 = @ReqKey3ID) AND (@ReqContactEmail IS NULL OR R.Email = @ReqContactEmail OR R.ReqEmail = @ReqContactEmail) AND (@ReqStatusIDs IS NULL OR @ReqStatusIDs = '' OR (@ReqStatusIDs = '100' AND R.ChangeRequestStatusID IN (1, 2, 4, 5, 7)) OR @ReqStatusIDs = '101' OR (',' + @ReqStatusIDs + ',') LIKE ('%,' + CAST(R.ChangeRequestStatusID AS varchar(10)) + ',%'))) AS PagedRows
	WHERE PagedRows.RowNum > (@CurrentPage - 1) * @PageSize AND PagedRows.RowNum <= @CurrentPage * @PageSize
	ORDER BY PagedRows.RowNum
END
GO

-- Call list for one page: filters by queue, group, assignee, keys, requestor and status (-1, 100 and 101: the open ones).
CREATE PROCEDURE [dbo].[sp_Get_Calls_By_Page_Lite]
	@ReqContactEmail nvarchar(4000) = NULL,
	@ReqGroupID int = NULL,
	@ReqQueueID int = NULL,
	@ReqUserID int = NULL,
	@ReqKey1ID int = NULL,
	@ReqKey2ID int = NULL,
	@ReqKey3ID int = NULL,
	@ReqStatusID int = NULL,
	@CustomMode int = NULL,
	@SortBy int = NULL,
	@SortOrder int = NULL,
	@CurrentPage int = NULL,
	@PageSize int = NULL,
	@TotalRecords int = NULL OUTPUT
AS
BEGIN
	SET NOCOUNT ON
	SELECT @TotalRecords = COUNT(*) FROM tbl_Calls R LEFT OUTER JOIN tbl_CallStatus S ON S.CallStatusID = R.CallStatusID LEFT OUTER JOIN tbl_Priority P ON P.PriorityID = R.PriorityID LEFT OUTER JOIN tbl_Users U ON U.UserID = R.UserID LEFT OUTER JOIN tbl_Users L ON L.UserID = R.CallLocked WHERE (ISNULL(@ReqQueueID, 0) = 0 OR R.QueueID = @ReqQueueID) AND (ISNULL(@ReqGroupID, 0) = 0 OR R.GroupID = @ReqGroupID) AND (ISNULL(@ReqUserID, 0) = 0 OR R.UserID = @ReqUserID) AND (ISNULL(@ReqKey1ID, 0) = 0 OR R.Key1 = @ReqKey1ID) AND (ISNULL(@ReqKey2ID, 0) = 0 OR R.Key2 = @ReqKey2ID) AND (ISNULL(@ReqKey3ID, 0) = 0 OR R.Key3 = @ReqKey3ID) AND (@ReqContactEmail IS NULL OR R.Email = @ReqContactEmail OR R.ReqEmail = @ReqContactEmail) AND (ISNULL(@ReqStatusID, 0) = 0 OR (@ReqStatusID IN (-1, 100, 101) AND R.CallStatusID IN (1, 2, 4, 5, 7)) OR R.CallStatusID = @ReqStatusID)
	SELECT * FROM (SELECT ROW_NUMBER() OVER (ORDER BY CASE WHEN @SortBy = 1 AND @SortOrder = 0 THEN S.CallStatusTitle END, CASE WHEN @SortBy = 1 AND @SortOrder <> 0 THEN S.CallStatusTitle END DESC, CASE WHEN @SortBy = 2 AND @SortOrder = 0 THEN R.PriorityID END, CASE WHEN @SortBy = 2 AND @SortOrder <> 0 THEN R.PriorityID END DESC, CASE WHEN @SortBy = 3 AND @SortOrder = 0 THEN R.DueDate END, CASE WHEN @SortBy = 3 AND @SortOrder <> 0 THEN R.DueDate END DESC, CASE WHEN @SortBy = 4 AND @SortOrder = 0 THEN R.Subject END, CASE WHEN @SortBy = 4 AND @SortOrder <> 0 THEN R.Subject END DESC, CASE WHEN @SortBy = 5 AND @SortOrder = 0 THEN R.QueueID END, CASE WHEN @SortBy = 5 AND @SortOrder <> 0 THEN R.QueueID END DESC, CASE WHEN @SortBy = 6 AND @SortOrder = 0 THEN R.Subject END, CASE WHEN @SortBy = 6 AND @SortOrder <> 0 THEN R.Subject END DESC, CASE WHEN @SortBy = 7 AND @SortOrder = 0 THEN R.GroupID END, CASE WHEN @SortBy = 7 AND @SortOrder <> 0 THEN R.GroupID END DESC, CASE WHEN @SortBy = 8 AND @SortOrder = 0 THEN R.FirstName END, CASE WHEN @SortBy = 8 AND @SortOrder <> 0 THEN R.FirstName END DESC, CASE WHEN @SortBy = 9 AND @SortOrder = 0 THEN R.DateEntered END, CASE WHEN @SortBy = 9 AND @SortOrder <> 0 THEN R.DateEntered END DESC, CASE WHEN @SortBy = 10 AND @SortOrder = 0 THEN R.CallID END, CASE WHEN @SortBy = 10 AND @SortOrder <> 0 THEN R.CallID END DESC, CASE WHEN @SortOrder <> 0 THEN R.CallID END DESC, R.CallID) AS RowNum, R.CallID, R.CallPID, R.CallStatusID, S.CallStatusTitle, R.QueueID, R.Subject, R.DateEntered, R.DueDate, R.PriorityID, P.PriorityDesc AS PriorityLabel, R.CallLocked, L.FirstName AS LOCKFN, L.LastName AS LOCKLN, U.FirstName AS CFN, U.LastName AS CLN, U.Username AS CUsername, R.FirstName AS RFN, R.LastName AS RLN, R.Username AS RUsername, (SELECT COUNT(*) FROM tbl_CallAuditAttach X WHERE X.CallID = R.CallID) AS NumAtt, (SELECT COUNT(*) FROM tbl_CallAudit X WHERE X.CallID = R.CallID AND X.MailFrom IS NOT NULL) AS NumEmails, (SELECT COUNT(*) FROM tbl_Actions X WHERE X.RecordID = R.CallID AND X.RecordTypeID = 1) AS NumActions, (SELECT COUNT(*) FROM tbl_Actions X WHERE X.RecordID = R.CallID AND X.RecordTypeID = 1 AND X.ActionStatusID <> 3) AS ActiveActions, (SELECT COUNT(*) FROM tbl_Calls X WHERE X.CallPID = R.CallID) AS NumChildCalls, (SELECT COUNT(*) FROM tbl_RecordLinks X WHERE X.RecordID = R.CallID AND X.RecordTypeID = 1) AS NumLinkCalls
		FROM tbl_Calls R LEFT OUTER JOIN tbl_CallStatus S ON S.CallStatusID = R.CallStatusID LEFT OUTER JOIN tbl_Priority P ON P.PriorityID = R.PriorityID LEFT OUTER JOIN tbl_Users U ON U.UserID = R.UserID LEFT OUTER JOIN tbl_Users L ON L.UserID = R.CallLocked WHERE (ISNULL(@ReqQueueID, 0) = 0 OR R.QueueID = @ReqQueueID) AND (ISNULL(@ReqGroupID, 0) = 0 OR R.GroupID = @ReqGroupID) AND (ISNULL(@ReqUserID, 0) = 0 OR R.UserID = @ReqUserID) AND (ISNULL(@ReqKey1ID, 0) = 0 OR R.Key1 = @ReqKey1ID) AND (ISNULL(@ReqKey2ID, 0) = 0 OR R.Key2 = @ReqKey2ID) AND (ISNULL(@ReqKey3ID, 0) = 0 OR R.Key3 = @ReqKey3ID) AND (@ReqContactEmail IS NULL OR R.Email = @ReqContactEmail OR R.ReqEmail = @ReqContactEmail) AND (ISNULL(@ReqStatusID, 0) = 0 OR (@ReqStatusID IN (-1, 100, 101) AND R.CallStatusID IN (1, 2, 4, 5, 7)) OR R.CallStatusID = @ReqStatusID)) AS PagedRows
	WHERE PagedRows.RowNum > (@CurrentPage - 1) * @PageSize AND PagedRows.RowNum <= @CurrentPage * @PageSize
	ORDER BY PagedRows.RowNum
END
GO

-- Call list for one page: filters by queue, group, assignee, keys, requestor and status list.
CREATE PROCEDURE [dbo].[sp_Get_VelveRex_Calls_By_Page]
	@ReqUserID int = NULL,
	@ReqCompanyIDGUID varchar(4000) = NULL,
	@ReqContactIDGUID varchar(4000) = NULL,
	@ReqQueueID int = NULL,
	@ReqKey1ID int = NULL,
	@ReqKey2ID int = NULL,
	@ReqKey3ID int = NULL,
	@ReqStatusID int = NULL,
	@SortBy int = NULL,
	@SortOrder int = NULL,
	@CurrentPage int = NULL,
	@PageSize int = NULL,
	@TotalRecords int = NULL OUTPUT
AS
BEGIN
	SET NOCOUNT ON
	SELECT @TotalRecords = COUNT(*) FROM tbl_Calls R LEFT OUTER JOIN tbl_CallStatus S ON S.CallStatusID = R.CallStatusID LEFT OUTER JOIN tbl_Priority P ON P.PriorityID = R.PriorityID LEFT OUTER JOIN tbl_Users U ON U.UserID = R.UserID LEFT OUTER JOIN tbl_Users L ON L.UserID = R.CallLocked WHERE (ISNULL(@ReqQueueID, 0) <= 0 OR R.QueueID = @ReqQueueID) AND (ISNULL(@ReqUserID, 0) = 0 OR R.QueueID IN (SELECT QueueID FROM tbl_QueueUsers WHERE UserID = @ReqUserID)) AND (ISNULL(@ReqKey1ID, 0) = 0 OR R.Key1 = @ReqKey1ID) AND (ISNULL(@ReqKey2ID, 0) = 0 OR R.Key2 = @ReqKey2ID) AND (ISNULL(@ReqKey3ID, 0) = 0 OR R.Key3 = @ReqKey3ID) AND (ISNULL(@ReqStatusID, 0) = 0 OR (@ReqStatusID IN (-1, 100) AND R.CallStatusID IN (1, 2, 4, 5, 7)) OR R.CallStatusID = @ReqStatusID) AND (ISNULL(@ReqCompanyIDGUID, '') IN ('', 'NA') OR R.CompanyIDGUID = @ReqCompanyIDGUID) AND (ISNULL(@ReqContactIDGUID, '') IN ('', 'NA') OR R.ContactIDGUID = @ReqContactIDGUID)
	SELECT * FROM (SELECT ROW_NUMBER() OVER (ORDER BY CASE WHEN @SortBy = 1 AND @SortOrder = 0 THEN S.CallStatusTitle END, CASE WHEN @SortBy = 1 AND @SortOrder <> 0 THEN S.CallStatusTitle END DESC, CASE WHEN @SortBy = 2 AND @SortOrder = 0 THEN R.PriorityID END, CASE WHEN @SortBy = 2 AND @SortOrder <> 0 THEN R.PriorityID END DESC, CASE WHEN @SortBy = 3 AND @SortOrder = 0 THEN R.DueDate END, CASE WHEN @SortBy = 3 AND @SortOrder <> 0 THEN R.DueDate END DESC, CASE WHEN @SortBy = 4 AND @SortOrder = 0 THEN R.Subject END, CASE WHEN @SortBy = 4 AND @SortOrder <> 0 THEN R.Subject END DESC, CASE WHEN @SortBy = 5 AND @SortOrder = 0 THEN R.QueueID END, CASE WHEN @SortBy = 5 AND @SortOrder <> 0 THEN R.QueueID END DESC, CASE WHEN @SortBy = 6 AND @SortOrder = 0 THEN R.Subject END, CASE WHEN @SortBy = 6 AND @SortOrder <> 0 THEN R.Subject END DESC, CASE WHEN @SortBy = 7 AND @SortOrder = 0 THEN R.GroupID END, CASE WHEN @SortBy = 7 AND @SortOrder <> 0 THEN R.GroupID END DESC, CASE WHEN @SortBy = 8 AND @SortOrder = 0 THEN R.FirstName END, CASE WHEN @SortBy = 8 AND @SortOrder <> 0 THEN R.FirstName END DESC, CASE WHEN @SortBy = 9 AND @SortOrder = 0 THEN R.DateEntered END, CASE WHEN @SortBy = 9 AND @SortOrder <> 0 THEN R.DateEntered END DESC, CASE WHEN @SortBy = 10 AND @SortOrder = 0 THEN R.CallID END, CASE WHEN @SortBy = 10 AND @SortOrder <> 0 THEN R.CallID END DESC, CASE WHEN @SortOrder <> 0 THEN R.CallID END DESC, R.CallID) AS RowNum, R.CallID, R.CallPID, R.CallStatusID, S.CallStatusTitle, R.QueueID, R.Subject, R.DateEntered, R.DueDate, R.PriorityID, P.PriorityDesc AS PriorityLabel, R.CallLocked, L.FirstName AS LOCKFN, L.LastName AS LOCKLN, U.FirstName AS CFN, U.LastName AS CLN, U.Username AS CUsername, R.FirstName AS RFN, R.LastName AS RLN, R.Username AS RUsername, (SELECT COUNT(*) FROM tbl_CallAuditAttach X WHERE X.CallID = R.CallID) AS NumAtt, (SELECT COUNT(*) FROM tbl_CallAudit X WHERE X.CallID = R.CallID AND X.MailFrom IS NOT NULL) AS NumEmails, (SELECT COUNT(*) FROM tbl_Actions X WHERE X.RecordID = R.CallID AND X.RecordTypeID = 1) AS NumActions, (SELECT COUNT(*) FROM tbl_Actions X WHERE X.RecordID = R.CallID AND X.RecordTypeID = 1 AND X.ActionStatusID <> 3) AS ActiveActions, (SELECT COUNT(*) FROM tbl_Calls X WHERE X.CallPID = R.CallID) AS NumChildCalls, (SELECT COUNT(*) FROM tbl_RecordLinks X WHERE X.RecordID = R.CallID AND X.RecordTypeID = 1) AS NumLinkCalls
		FROM tbl_Calls R LEFT OUTER JOIN tbl_CallStatus S ON S.CallStatusID = R.CallStatusID LEFT OUTER JOIN tbl_Priority P ON P.PriorityID = R.PriorityID LEFT OUTER JOIN tbl_Users U ON U.UserID = R.UserID LEFT OUTER JOIN tbl_Users L ON L.UserID = R.CallLocked WHERE (ISNULL(@ReqQueueID, 0) <= 0 OR R.QueueID = @ReqQueueID) AND (ISNULL(@ReqUserID, 0) = 0 OR R.QueueID IN (SELECT QueueID FROM tbl_QueueUsers WHERE UserID = @ReqUserID)) AND (ISNULL(@ReqKey1ID, 0) = 0 OR R.Key1 = @ReqKey1ID) AND (ISNULL(@ReqKey2ID, 0) = 0 OR R.Key2 = @ReqKey2ID) AND (ISNULL(@ReqKey3ID, 0) = 0 OR R.Key3 = @ReqKey3ID) AND (ISNULL(@ReqStatusID, 0) = 0 OR (@ReqStatusID IN (-1, 100) AND R.CallStatusID IN (1, 2, 4, 5, 7)) OR R.CallStatusID = @ReqStatusID) AND (ISNULL(@ReqCompanyIDGUID, '') IN ('', 'NA') OR R.CompanyIDGUID = @ReqCompanyIDGUID) AND (ISNULL(@ReqContactIDGUID, '') IN ('', 'NA') OR R.ContactIDGUID = @ReqContactIDGUID)) AS PagedRows
	WHERE PagedRows.RowNum > (@CurrentPage - 1) * @PageSize AND PagedRows.RowNum <= @CurrentPage * @PageSize
	ORDER BY PagedRows.RowNum
END
GO

-- Call search: @Filter is a condition on vew_CallAndAuditDetails built by the search page.
CREATE PROCEDURE [dbo].[sp_Call_Search_By_Page]
	@Filter nvarchar(4000) = NULL,
	@ReqStatusID int = NULL,
	@SortBy int = NULL,
	@SortOrder int = NULL,
	@CurrentPage int = NULL,
	@PageSize int = NULL,
	@DateMode int = NULL,
	@StartDate varchar(4000) = NULL,
	@EndDate varchar(4000) = NULL,
	@TotalRecords int = NULL OUTPUT
AS
BEGIN
	SET NOCOUNT ON
	DECLARE @SQL nvarchar(max)
	DECLARE @Params nvarchar(max)
	DECLARE @Total int
	SET @Params = N'@Filter nvarchar(4000), @ReqStatusID int, @SortBy int, @SortOrder int, @CurrentPage int, @PageSize int, @DateMode int, @StartDate varchar(4000), @EndDate varchar(4000), @Total int OUTPUT'
	SET @SQL = N'SELECT @Total = COUNT(*) FROM tbl_Calls R LEFT OUTER JOIN tbl_CallStatus S ON S.CallStatusID = R.CallStatusID LEFT OUTER JOIN tbl_Priority P ON P.PriorityID = R.PriorityID LEFT OUTER JOIN tbl_Users L ON L.UserID = R.CallLocked' + N' WHERE (ISNULL(@ReqStatusID, 0) = 0 OR (@ReqStatusID = 100 AND R.CallStatusID IN (1, 2, 4, 5, 7)) OR @ReqStatusID = 101 OR R.CallStatusID = @ReqStatusID) AND (ISNULL(@DateMode, 0) = 0 OR (@DateMode = 1 AND R.DateEntered >= CAST(NULLIF(@StartDate, '''') AS datetime) AND R.DateEntered <= CAST(NULLIF(@EndDate, '''') AS datetime)) OR (@DateMode = 2 AND R.DueDate >= CAST(NULLIF(@StartDate, '''') AS datetime) AND R.DueDate <= CAST(NULLIF(@EndDate, '''') AS datetime)))' + CASE WHEN ISNULL(@Filter, N'') = N'' THEN N'' ELSE N' AND R.CallID IN (SELECT vew_CallAndAuditDetails.CallID FROM vew_CallAndAuditDetails WHERE (' + @Filter + N'))' END
	EXEC sp_executesql @SQL, @Params, @Filter, @ReqStatusID, @SortBy, @SortOrder, @CurrentPage, @PageSize, @DateMode, @StartDate, @EndDate, @Total = @Total OUTPUT
	SET @TotalRecords = @Total
	SET @SQL = N'SELECT * FROM (SELECT ROW_NUMBER() OVER (ORDER BY CASE WHEN @SortBy = 1 AND @SortOrder = 0 THEN R.Subject END, CASE WHEN @SortBy = 1 AND @SortOrder <> 0 THEN R.Subject END DESC, CASE WHEN @SortBy = 2 AND @SortOrder = 0 THEN R.DateEntered END, CASE WHEN @SortBy = 2 AND @SortOrder <> 0 THEN R.DateEntered END DESC, CASE WHEN @SortBy = 3 AND @SortOrder = 0 THEN R.DueDate END, CASE WHEN @SortBy = 3 AND @SortOrder <> 0 THEN R.DueDate END DESC, CASE WHEN @SortBy = 4 AND @SortOrder = 0 THEN R.PriorityID END, CASE WHEN @SortBy = 4 AND @SortOrder <> 0 THEN R.PriorityID END DESC, CASE WHEN @SortOrder <> 0 THEN R.CallID END DESC, R.CallID) AS RowNum, R.CallID AS RecordID, R.CallStatusID AS RecordStatusID, S.CallStatusTitle AS RecordStatusTitle, R.Subject, R.DateEntered, R.DueDate, R.PriorityID, P.PriorityDesc AS PriorityLabel, R.CallLocked AS RecordLocked, L.FirstName AS LOCKFN, L.LastName AS LOCKLN, (SELECT COUNT(*) FROM tbl_CallAuditAttach X WHERE X.CallID = R.CallID) AS NumAtt FROM tbl_Calls R LEFT OUTER JOIN tbl_CallStatus S ON S.CallStatusID = R.CallStatusID LEFT OUTER JOIN tbl_Priority P ON P.PriorityID = R.PriorityID LEFT OUTER JOIN tbl_Users L ON L.UserID = R.CallLocked' + N' WHERE (ISNULL(@ReqStatusID, 0) = 0 OR (@ReqStatusID = 100 AND R.CallStatusID IN (1, 2, 4, 5, 7)) OR @ReqStatusID = 101 OR R.CallStatusID = @ReqStatusID) AND (ISNULL(@DateMode, 0) = 0 OR (@DateMode = 1 AND R.DateEntered >= CAST(NULLIF(@StartDate, '''') AS datetime) AND R.DateEntered <= CAST(NULLIF(@EndDate, '''') AS datetime)) OR (@DateMode = 2 AND R.DueDate >= CAST(NULLIF(@StartDate, '''') AS datetime) AND R.DueDate <= CAST(NULLIF(@EndDate, '''') AS datetime)))' + CASE WHEN ISNULL(@Filter, N'') = N'' THEN N'' ELSE N' AND R.CallID IN (SELECT vew_CallAndAuditDetails.CallID FROM vew_CallAndAuditDetails WHERE (' + @Filter + N'))' END + N') AS PagedRows WHERE PagedRows.RowNum > (@CurrentPage - 1) * @PageSize AND PagedRows.RowNum <= @CurrentPage * @PageSize ORDER BY PagedRows.RowNum'
	EXEC sp_executesql @SQL, @Params, @Filter, @ReqStatusID, @SortBy, @SortOrder, @CurrentPage, @PageSize, @DateMode, @StartDate, @EndDate, @Total = @Total OUTPUT
END
GO

-- Problem search: @Filter is a condition on vew_ProblemAndAuditDetails built by the search page.
CREATE PROCEDURE [dbo].[sp_Problem_Search_By_Page]
	@Filter nvarchar(4000) = NULL,
	@ReqStatusID int = NULL,
	@SortBy int = NULL,
	@SortOrder int = NULL,
	@CurrentPage int = NULL,
	@PageSize int = NULL,
	@DateMode int = NULL,
	@StartDate varchar(4000) = NULL,
	@EndDate varchar(4000) = NULL,
	@TotalRecords int = NULL OUTPUT
AS
BEGIN
	SET NOCOUNT ON
	DECLARE @SQL nvarchar(max)
	DECLARE @Params nvarchar(max)
	DECLARE @Total int
	SET @Params = N'@Filter nvarchar(4000), @ReqStatusID int, @SortBy int, @SortOrder int, @CurrentPage int, @PageSize int, @DateMode int, @StartDate varchar(4000), @EndDate varchar(4000), @Total int OUTPUT'
	SET @SQL = N'SELECT @Total = COUNT(*) FROM tbl_Problems R LEFT OUTER JOIN tbl_ProblemStatus S ON S.ProblemStatusID = R.ProblemStatusID LEFT OUTER JOIN tbl_Priority P ON P.PriorityID = R.PriorityID LEFT OUTER JOIN tbl_Users L ON L.UserID = R.ProblemLocked' + N' WHERE (ISNULL(@ReqStatusID, 0) = 0 OR (@ReqStatusID = 100 AND R.ProblemStatusID IN (1, 2, 4, 5, 7)) OR @ReqStatusID = 101 OR R.ProblemStatusID = @ReqStatusID) AND (ISNULL(@DateMode, 0) = 0 OR (@DateMode = 1 AND R.DateEntered >= CAST(NULLIF(@StartDate, '''') AS datetime) AND R.DateEntered <= CAST(NULLIF(@EndDate, '''') AS datetime)) OR (@DateMode = 2 AND R.DueDate >= CAST(NULLIF(@StartDate, '''') AS datetime) AND R.DueDate <= CAST(NULLIF(@EndDate, '''') AS datetime)))' + CASE WHEN ISNULL(@Filter, N'') = N'' THEN N'' ELSE N' AND R.ProblemID IN (SELECT vew_ProblemAndAuditDetails.ProblemID FROM vew_ProblemAndAuditDetails WHERE (' + @Filter + N'))' END
	EXEC sp_executesql @SQL, @Params, @Filter, @ReqStatusID, @SortBy, @SortOrder, @CurrentPage, @PageSize, @DateMode, @StartDate, @EndDate, @Total = @Total OUTPUT
	SET @TotalRecords = @Total
	SET @SQL = N'SELECT * FROM (SELECT ROW_NUMBER() OVER (ORDER BY CASE WHEN @SortBy = 1 AND @SortOrder = 0 THEN R.Subject END, CASE WHEN @SortBy = 1 AND @SortOrder <> 0 THEN R.Subject END DESC, CASE WHEN @SortBy = 2 AND @SortOrder = 0 THEN R.DateEntered END, CASE WHEN @SortBy = 2 AND @SortOrder <> 0 THEN R.DateEntered END DESC, CASE WHEN @SortBy = 3 AND @SortOrder = 0 THEN R.DueDate END, CASE WHEN @SortBy = 3 AND @SortOrder <> 0 THEN R.DueDate END DESC, CASE WHEN @SortBy = 4 AND @SortOrder = 0 THEN R.PriorityID END, CASE WHEN @SortBy = 4 AND @SortOrder <> 0 THEN R.PriorityID END DESC, CASE WHEN @SortOrder <> 0 THEN R.ProblemID END DESC, R.ProblemID) AS RowNum, R.ProblemID AS RecordID, R.ProblemStatusID AS RecordStatusID, S.ProblemStatusTitle AS RecordStatusTitle, R.Subject, R.DateEntered, R.DueDate, R.PriorityID, P.PriorityDesc AS PriorityLabel, R.ProblemLocked AS RecordLocked, L.FirstName AS LOCKFN, L.LastName AS LOCKLN, (SELECT COUNT(*) FROM tbl_ProblemAuditAttach X WHERE X.ProblemID = R.ProblemID) AS NumAtt FROM tbl_Problems R LEFT OUTER JOIN tbl_ProblemStatus S ON S.ProblemStatusID = R.ProblemStatusID LEFT OUTER JOIN tbl_Priority P ON P.PriorityID = R.PriorityID LEFT OUTER JOIN tbl_Users L ON L.UserID = R.ProblemLocked' + N' WHERE (ISNULL(@ReqStatusID, 0) = 0 OR (@ReqStatusID = 100 AND R.ProblemStatusID IN (1, 2, 4, 5, 7)) OR @ReqStatusID = 101 OR R.ProblemStatusID = @ReqStatusID) AND (ISNULL(@DateMode, 0) = 0 OR (@DateMode = 1 AND R.DateEntered >= CAST(NULLIF(@StartDate, '''') AS datetime) AND R.DateEntered <= CAST(NULLIF(@EndDate, '''') AS datetime)) OR (@DateMode = 2 AND R.DueDate >= CAST(NULLIF(@StartDate, '''') AS datetime) AND R.DueDate <= CAST(NULLIF(@EndDate, '''') AS datetime)))' + CASE WHEN ISNULL(@Filter, N'') = N'' THEN N'' ELSE N' AND R.ProblemID IN (SELECT vew_ProblemAndAuditDetails.ProblemID FROM vew_ProblemAndAuditDetails WHERE (' + @Filter + N'))' END + N') AS PagedRows WHERE PagedRows.RowNum > (@CurrentPage - 1) * @PageSize AND PagedRows.RowNum <= @CurrentPage * @PageSize ORDER BY PagedRows.RowNum'
	EXEC sp_executesql @SQL, @Params, @Filter, @ReqStatusID, @SortBy, @SortOrder, @CurrentPage, @PageSize, @DateMode, @StartDate, @EndDate, @Total = @Total OUTPUT
END
GO

-- ChangeRequest search: @Filter is a condition on vew_ChangeRequestAndAuditDetails built by the search page.
CREATE PROCEDURE [dbo].[sp_ChangeRequest_Search_By_Page]
	@Filter nvarchar(4000) = NULL,
	@ReqStatusID int = NULL,
	@SortBy int = NULL,
	@SortOrder int = NULL,
	@CurrentPage int = NULL,
	@PageSize int = NULL,
	@DateMode int = NULL,
	@StartDate varchar(4000) = NULL,
	@EndDate varchar(4000) = NULL,
	@TotalRecords int = NULL OUTPUT
AS
BEGIN
	SET NOCOUNT ON
	DECLARE @SQL nvarchar(max)
	DECLARE @Params nvarchar(max)
	DECLARE @Total int
	SET @Params = N'@Filter nvarchar(4000), @ReqStatusID int, @SortBy int, @SortOrder int, @CurrentPage int, @PageSize int, @DateMode int, @StartDate varchar(4000), @EndDate varchar(4000), @Total int OUTPUT'
	SET @SQL = N'SELECT @Total = COUNT(*) FROM tbl_ChangeRequests R LEFT OUTER JOIN tbl_ChangeRequestStatus S ON S.ChangeRequestStatusID = R.ChangeRequestStatusID LEFT OUTER JOIN tbl_Priority P ON P.PriorityID = R.PriorityID LEFT OUTER JOIN tbl_Users L ON L.UserID = R.ChangeRequestLocked' + N' WHERE (ISNULL(@ReqStatusID, 0) = 0 OR (@ReqStatusID = 100 AND R.ChangeRequestStatusID IN (1, 2, 4, 5, 7)) OR @ReqStatusID = 101 OR R.ChangeRequestStatusID = @ReqStatusID) AND (ISNULL(@DateMode, 0) = 0 OR (@DateMode = 1 AND R.DateEntered >= CAST(NULLIF(@StartDate, '''') AS datetime) AND R.DateEntered <= CAST(NULLIF(@EndDate, '''') AS datetime)) OR (@DateMode = 2 AND R.DueDate >= CAST(NULLIF(@StartDate, '''') AS datetime) AND R.DueDate <= CAST(NULLIF(@EndDate, '''') AS datetime)))' + CASE WHEN ISNULL(@Filter, N'') = N'' THEN N'' ELSE N' AND R.ChangeRequestID IN (SELECT vew_ChangeRequestAndAuditDetails.ChangeRequestID FROM vew_ChangeRequestAndAuditDetails WHERE (' + @Filter + N'))' END
	EXEC sp_executesql @SQL, @Params, @Filter, @ReqStatusID, @SortBy, @SortOrder, @CurrentPage, @PageSize, @DateMode, @StartDate, @EndDate, @Total = @Total OUTPUT
	SET @TotalRecords = @Total
	SET @SQL = N'SELECT * FROM (SELECT ROW_NUMBER() OVER (ORDER BY CASE WHEN @SortBy = 1 AND @SortOrder = 0 THEN R.Subject END, CASE WHEN @SortBy = 1 AND @SortOrder <> 0 THEN R.Subject END DESC, CASE WHEN @SortBy = 2 AND @SortOrder = 0 THEN R.DateEntered END, CASE WHEN @SortBy = 2 AND @SortOrder <> 0 THEN R.DateEntered END DESC, CASE WHEN @SortBy = 3 AND @SortOrder = 0 THEN R.DueDate END, CASE WHEN @SortBy = 3 AND @SortOrder <> 0 THEN R.DueDate END DESC, CASE WHEN @SortBy = 4 AND @SortOrder = 0 THEN R.PriorityID END, CASE WHEN @SortBy = 4 AND @SortOrder <> 0 THEN R.PriorityID END DESC, CASE WHEN @SortOrder <> 0 THEN R.ChangeRequestID END DESC, R.ChangeRequestID) AS RowNum, R.ChangeRequestID AS RecordID, R.ChangeRequestStatusID AS RecordStatusID, S.ChangeRequestStatusTitle AS RecordStatusTitle, R.Subject, R.DateEntered, R.DueDate, R.PriorityID, P.PriorityDesc AS PriorityLabel, R.ChangeRequestLocked AS RecordLocked, L.FirstName AS LOCKFN, L.LastName AS LOCKLN, (SELECT COUNT(*) FROM tbl_ChangeRequestAuditAttach X WHERE X.ChangeRequestID = R.ChangeRequestID) AS NumAtt FROM tbl_ChangeRequests R LEFT OUTER JOIN tbl_ChangeRequestStatus S ON S.ChangeRequestStatusID = R.ChangeRequestStatusID LEFT OUTER JOIN tbl_Priority P ON P.PriorityID = R.PriorityID LEFT OUTER JOIN tbl_Users L ON L.UserID = R.ChangeRequestLocked' + N' WHERE (ISNULL(@ReqStatusID, 0) = 0 OR (@ReqStatusID = 100 AND R.ChangeRequestStatusID IN (1, 2, 4, 5, 7)) OR @ReqStatusID = 101 OR R.ChangeRequestStatusID = @ReqStatusID) AND (ISNULL(@DateMode, 0) = 0 OR (@DateMode = 1 AND R.DateEntered >= CAST(NULLIF(@StartDate, '''') AS datetime) AND R.DateEntered <= CAST(NULLIF(@EndDate, '''') AS datetime)) OR (@DateMode = 2 AND R.DueDate >= CAST(NULLIF(@StartDate, '''') AS datetime) AND R.DueDate <= CAST(NULLIF(@EndDate, '''') AS datetime)))' + CASE WHEN ISNULL(@Filter, N'') = N'' THEN N'' ELSE N' AND R.ChangeRequestID IN (SELECT vew_ChangeRequestAndAuditDetails.ChangeRequestID FROM vew_ChangeRequestAndAuditDetails WHERE (' + @Filter + N'))' END + N') AS PagedRows WHERE PagedRows.RowNum > (@CurrentPage - 1) * @PageSize AND PagedRows.RowNum <= @CurrentPage * @PageSize ORDER BY PagedRows.RowNum'
	EXEC sp_executesql @SQL, @Params, @Filter, @ReqStatusID, @SortBy, @SortOrder, @CurrentPage, @PageSize, @DateMode, @StartDate, @EndDate, @Total = @Total OUTPUT
END
GO

-- Call search returning the call numbers only.
CREATE PROCEDURE [dbo].[sp_Fast_Call_Search_By_Page]
	@Filter nvarchar(4000) = NULL,
	@ReqStatusID int = NULL,
	@SortBy int = NULL,
	@SortOrder int = NULL,
	@CurrentPage int = NULL,
	@PageSize int = NULL,
	@DateMode int = NULL,
	@StartDate varchar(4000) = NULL,
	@EndDate varchar(4000) = NULL,
	@TotalRecords int = NULL OUTPUT
AS
BEGIN
	SET NOCOUNT ON
	DECLARE @SQL nvarchar(max)
	DECLARE @Params nvarchar(max)
	DECLARE @Total int
	SET @Params = N'@Filter nvarchar(4000), @ReqStatusID int, @SortBy int, @SortOrder int, @CurrentPage int, @PageSize int, @DateMode int, @StartDate varchar(4000), @EndDate varchar(4000), @Total int OUTPUT'
	SET @SQL = N'SELECT @Total = COUNT(*) FROM tbl_Calls R LEFT OUTER JOIN tbl_CallStatus S ON S.CallStatusID = R.CallStatusID LEFT OUTER JOIN tbl_Priority P ON P.PriorityID = R.PriorityID LEFT OUTER JOIN tbl_Users L ON L.UserID = R.CallLocked' + N' WHERE (ISNULL(@ReqStatusID, 0) = 0 OR (@ReqStatusID = 100 AND R.CallStatusID IN (1, 2, 4, 5, 7)) OR @ReqStatusID = 101 OR R.CallStatusID = @ReqStatusID) AND (ISNULL(@DateMode, 0) = 0 OR (@DateMode = 1 AND R.DateEntered >= CAST(NULLIF(@StartDate, '''') AS datetime) AND R.DateEntered <= CAST(NULLIF(@EndDate, '''') AS datetime)) OR (@DateMode = 2 AND R.DueDate >= CAST(NULLIF(@StartDate, '''') AS datetime) AND R.DueDate <= CAST(NULLIF(@EndDate, '''') AS datetime)))' + CASE WHEN ISNULL(@Filter, N'') = N'' THEN N'' ELSE N' AND R.CallID IN (SELECT vew_CallAndAuditDetails.CallID FROM vew_CallAndAuditDetails WHERE (' + @Filter + N'))' END
	EXEC sp_executesql @SQL, @Params, @Filter, @ReqStatusID, @SortBy, @SortOrder, @CurrentPage, @PageSize, @DateMode, @StartDate, @EndDate, @Total = @Total OUTPUT
	SET @TotalRecords = @Total
	SET @SQL = N'SELECT * FROM (SELECT ROW_NUMBER() OVER (ORDER BY CASE WHEN @SortOrder <> 0 THEN R.CallID END DESC, R.CallID) AS RowNum, R.CallID FROM tbl_Calls R LEFT OUTER JOIN tbl_CallStatus S ON S.CallStatusID = R.CallStatusID LEFT OUTER JOIN tbl_Priority P ON P.PriorityID = R.PriorityID LEFT OUTER JOIN tbl_Users L ON L.UserID = R.CallLocked' + N' WHERE (ISNULL(@ReqStatusID, 0) = 0 OR (@ReqStatusID = 100 AND R.CallStatusID IN (1, 2, 4, 5, 7)) OR @ReqStatusID = 101 OR R.CallStatusID = @ReqStatusID) AND (ISNULL(@DateMode, 0) = 0 OR (@DateMode = 1 AND R.DateEntered >= CAST(NULLIF(@StartDate, '''') AS datetime) AND R.DateEntered <= CAST(NULLIF(@EndDate, '''') AS datetime)) OR (@DateMode = 2 AND R.DueDate >= CAST(NULLIF(@StartDate, '''') AS datetime) AND R.DueDate <= CAST(NULLIF(@EndDate, '''') AS datetime)))' + CASE WHEN ISNULL(@Filter, N'') = N'' THEN N'' ELSE N' AND R.CallID IN (SELECT vew_CallAndAuditDetails.CallID FROM vew_CallAndAuditDetails WHERE (' + @Filter + N'))' END + N') AS PagedRows WHERE PagedRows.RowNum > (@CurrentPage - 1) * @PageSize AND PagedRows.RowNum <= @CurrentPage * @PageSize ORDER BY PagedRows.RowNum'
	EXEC sp_executesql @SQL, @Params, @Filter, @ReqStatusID, @SortBy, @SortOrder, @CurrentPage, @PageSize, @DateMode, @StartDate, @EndDate, @Total = @Total OUTPUT
END
GO

-- Call keyword search over subject and description, within the queues listed in @QueueList.
CREATE PROCEDURE [dbo].[sp_Full_Text_Call_Search_By_Page]
	@Keywords nvarchar(4000) = NULL,
	@SearchUsing int = NULL,
	@ReqStatusID int = NULL,
	@QueueList varchar(4000) = NULL,
	@SortBy int = NULL,
	@SortOrder int = NULL,
	@CurrentPage int = NULL,
	@PageSize int = NULL,
	@DateMode int = NULL,
	@StartDate varchar(4000) = NULL,
	@EndDate varchar(4000) = NULL,
	@TotalRecords int = NULL OUTPUT
AS
BEGIN
	SET NOCOUNT ON
	SELECT @TotalRecords = COUNT(*) FROM tbl_Calls R LEFT OUTER JOIN tbl_CallStatus S ON S.CallStatusID = R.CallStatusID LEFT OUTER JOIN tbl_Priority P ON P.PriorityID = R.PriorityID LEFT OUTER JOIN tbl_Users L ON L.UserID = R.CallLocked WHERE (ISNULL(@ReqStatusID, 0) = 0 OR (@ReqStatusID = 100 AND R.CallStatusID IN (1, 2, 4, 5, 7)) OR @ReqStatusID = 101 OR R.CallStatusID = @ReqStatusID) AND (ISNULL(@DateMode, 0) = 0 OR (@DateMode = 1 AND R.DateEntered >= CAST(NULLIF(@StartDate, '') AS datetime) AND R.DateEntered <= CAST(NULLIF(@EndDate, '') AS datetime)) OR (@DateMode = 2 AND R.DueDate >= CAST(NULLIF(@StartDate, '') AS datetime) AND R.DueDate <= CAST(NULLIF(@EndDate, '') AS datetime))) AND (ISNULL(@QueueList, '') = '' OR (',' + @QueueList + ',') LIKE ('%,' + CAST(R.QueueID AS varchar(10)) + ',%')) AND (ISNULL(@Keywords, N'') = N'' OR R.Subject LIKE (N'%' + @Keywords + N'%') OR R.Description LIKE (N'%' + @Keywords + N'%'))
	SELECT * FROM (SELECT ROW_NUMBER() OVER (ORDER BY CASE WHEN @SortBy = 1 AND @SortOrder = 0 THEN R.Subject END, CASE WHEN @SortBy = 1 AND @SortOrder <> 0 THEN R.Subject END DESC, CASE WHEN @SortBy = 2 AND @SortOrder = 0 THEN R.DateEntered END, CASE WHEN @SortBy = 2 AND @SortOrder <> 0 THEN R.DateEntered END DESC, CASE WHEN @SortBy = 3 AND @SortOrder = 0 THEN R.DueDate END, CASE WHEN @SortBy = 3 AND @SortOrder <> 0 THEN R.DueDate END DESC, CASE WHEN @SortBy = 4 AND @SortOrder = 0 THEN R.PriorityID END, CASE WHEN @SortBy = 4 AND @SortOrder <> 0 THEN R.PriorityID END DESC, CASE WHEN @SortOrder <> 0 THEN R.CallID END DESC, R.CallID) AS RowNum, R.CallID AS RecordID, R.CallStatusID AS RecordStatusID, S.CallStatusTitle AS RecordStatusTitle, R.Subject, R.DateEntered, R.DueDate, R.PriorityID, P.PriorityDesc AS PriorityLabel, R.CallLocked AS RecordLocked, L.FirstName AS LOCKFN, L.LastName AS LOCKLN, (SELECT COUNT(*) FROM tbl_CallAuditAttach X WHERE X.CallID = R.CallID) AS NumAtt
		FROM tbl_Calls R LEFT OUTER JOIN tbl_CallStatus S ON S.CallStatusID = R.CallStatusID LEFT OUTER JOIN tbl_Priority P ON P.PriorityID = R.PriorityID LEFT OUTER JOIN tbl_Users L ON L.UserID = R.CallLocked WHERE (ISNULL(@ReqStatusID, 0) = 0 OR (@ReqStatusID = 100 AND R.CallStatusID IN (1, 2, 4, 5, 7)) OR @ReqStatusID = 101 OR R.CallStatusID = @ReqStatusID) AND (ISNULL(@DateMode, 0) = 0 OR (@DateMode = 1 AND R.DateEntered >= CAST(NULLIF(@StartDate, '') AS datetime) AND R.DateEntered <= CAST(NULLIF(@EndDate, '') AS datetime)) OR (@DateMode = 2 AND R.DueDate >= CAST(NULLIF(@StartDate, '') AS datetime) AND R.DueDate <= CAST(NULLIF(@EndDate, '') AS datetime))) AND (ISNULL(@QueueList, '') = '' OR (',' + @QueueList + ',') LIKE ('%,' + CAST(R.QueueID AS varchar(10)) + ',%')) AND (ISNULL(@Keywords, N'') = N'' OR R.Subject LIKE (N'%' + @Keywords + N'%') OR R.Description LIKE (N'%' + @Keywords + N'%'))) AS PagedRows
	WHERE PagedRows.RowNum > (@CurrentPage - 1) * @PageSize AND PagedRows.RowNum <= @CurrentPage * @PageSize
	ORDER BY PagedRows.RowNum
END
GO

-- Problem keyword search over subject and description, within the queues listed in @QueueList.
CREATE PROCEDURE [dbo].[sp_Full_Text_Problem_Search_By_Page]
	@Keywords nvarchar(4000) = NULL,
	@SearchUsing int = NULL,
	@ReqStatusID int = NULL,
	@QueueList varchar(4000) = NULL,
	@SortBy int = NULL,
	@SortOrder int = NULL,
	@CurrentPage int = NULL,
	@PageSize int = NULL,
	@DateMode int = NULL,
	@StartDate varchar(4000) = NULL,
	@EndDate varchar(4000) = NULL,
	@TotalRecords int = NULL OUTPUT
AS
BEGIN
	SET NOCOUNT ON
	SELECT @TotalRecords = COUNT(*) FROM tbl_Problems R LEFT OUTER JOIN tbl_ProblemStatus S ON S.ProblemStatusID = R.ProblemStatusID LEFT OUTER JOIN tbl_Priority P ON P.PriorityID = R.PriorityID LEFT OUTER JOIN tbl_Users L ON L.UserID = R.ProblemLocked WHERE (ISNULL(@ReqStatusID, 0) = 0 OR (@ReqStatusID = 100 AND R.ProblemStatusID IN (1, 2, 4, 5, 7)) OR @ReqStatusID = 101 OR R.ProblemStatusID = @ReqStatusID) AND (ISNULL(@DateMode, 0) = 0 OR (@DateMode = 1 AND R.DateEntered >= CAST(NULLIF(@StartDate, '') AS datetime) AND R.DateEntered <= CAST(NULLIF(@EndDate, '') AS datetime)) OR (@DateMode = 2 AND R.DueDate >= CAST(NULLIF(@StartDate, '') AS datetime) AND R.DueDate <= CAST(NULLIF(@EndDate, '') AS datetime))) AND (ISNULL(@QueueList, '') = '' OR (',' + @QueueList + ',') LIKE ('%,' + CAST(R.QueueID AS varchar(10)) + ',%')) AND (ISNULL(@Keywords, N'') = N'' OR R.Subject LIKE (N'%' + @Keywords + N'%') OR R.Description LIKE (N'%' + @Keywords + N'%'))
	SELECT * FROM (SELECT ROW_NUMBER() OVER (ORDER BY CASE WHEN @SortBy = 1 AND @SortOrder = 0 THEN R.Subject END, CASE WHEN @SortBy = 1 AND @SortOrder <> 0 THEN R.Subject END DESC, CASE WHEN @SortBy = 2 AND @SortOrder = 0 THEN R.DateEntered END, CASE WHEN @SortBy = 2 AND @SortOrder <> 0 THEN R.DateEntered END DESC, CASE WHEN @SortBy = 3 AND @SortOrder = 0 THEN R.DueDate END, CASE WHEN @SortBy = 3 AND @SortOrder <> 0 THEN R.DueDate END DESC, CASE WHEN @SortBy = 4 AND @SortOrder = 0 THEN R.PriorityID END, CASE WHEN @SortBy = 4 AND @SortOrder <> 0 THEN R.PriorityID END DESC, CASE WHEN @SortOrder <> 0 THEN R.ProblemID END DESC, R.ProblemID) AS RowNum, R.ProblemID AS RecordID, R.ProblemStatusID AS RecordStatusID, S.ProblemStatusTitle AS RecordStatusTitle, R.Subject, R.DateEntered, R.DueDate, R.PriorityID, P.PriorityDesc AS PriorityLabel, R.ProblemLocked AS RecordLocked, L.FirstName AS LOCKFN, L.LastName AS LOCKLN, (SELECT COUNT(*) FROM tbl_ProblemAuditAttach X WHERE X.ProblemID = R.ProblemID) AS NumAtt
		FROM tbl_Problems R LEFT OUTER JOIN tbl_ProblemStatus S ON S.ProblemStatusID = R.ProblemStatusID LEFT OUTER JOIN tbl_Priority P ON P.PriorityID = R.PriorityID LEFT OUTER JOIN tbl_Users L ON L.UserID = R.ProblemLocked WHERE (ISNULL(@ReqStatusID, 0) = 0 OR (@ReqStatusID = 100 AND R.ProblemStatusID IN (1, 2, 4, 5, 7)) OR @ReqStatusID = 101 OR R.ProblemStatusID = @ReqStatusID) AND (ISNULL(@DateMode, 0) = 0 OR (@DateMode = 1 AND R.DateEntered >= CAST(NULLIF(@StartDate, '') AS datetime) AND R.DateEntered <= CAST(NULLIF(@EndDate, '') AS datetime)) OR (@DateMode = 2 AND R.DueDate >= CAST(NULLIF(@StartDate, '') AS datetime) AND R.DueDate <= CAST(NULLIF(@EndDate, '') AS datetime))) AND (ISNULL(@QueueList, '') = '' OR (',' + @QueueList + ',') LIKE ('%,' + CAST(R.QueueID AS varchar(10)) + ',%')) AND (ISNULL(@Keywords, N'') = N'' OR R.Subject LIKE (N'%' + @Keywords + N'%') OR R.Description LIKE (N'%' + @Keywords + N'%'))) AS PagedRows
	WHERE PagedRows.RowNum > (@CurrentPage - 1) * @PageSize AND PagedRows.RowNum <= @CurrentPage * @PageSize
	ORDER BY PagedRows.RowNum
END
GO

-- ChangeRequest keyword search over subject and description, within the queues listed in @QueueList.
CREATE PROCEDURE [dbo].[sp_Full_Text_ChangeRequest_Search_By_Page]
	@Keywords nvarchar(4000) = NULL,
	@SearchUsing int = NULL,
	@ReqStatusID int = NULL,
	@QueueList varchar(4000) = NULL,
	@SortBy int = NULL,
	@SortOrder int = NULL,
	@CurrentPage int = NULL,
	@PageSize int = NULL,
	@DateMode int = NULL,
	@StartDate varchar(4000) = NULL,
	@EndDate varchar(4000) = NULL,
	@TotalRecords int = NULL OUTPUT
AS
BEGIN
	SET NOCOUNT ON
	SELECT @TotalRecords = COUNT(*) FROM tbl_ChangeRequests R LEFT OUTER JOIN tbl_ChangeRequestStatus S ON S.ChangeRequestStatusID = R.ChangeRequestStatusID LEFT OUTER JOIN tbl_Priority P ON P.PriorityID = R.PriorityID LEFT OUTER JOIN tbl_Users L ON L.UserID = R.ChangeRequestLocked WHERE (ISNULL(@ReqStatusID, 0) = 0 OR (@ReqStatusID = 100 AND R.ChangeRequestStatusID IN (1, 2, 4, 5, 7)) OR @ReqStatusID = 101 OR R.ChangeRequestStatusID = @ReqStatusID) AND (ISNULL(@DateMode, 0) = 0 OR (@DateMode = 1 AND R.DateEntered >= CAST(NULLIF(@StartDate, '') AS datetime) AND R.DateEntered <= CAST(NULLIF(@EndDate, '') AS datetime)) OR (@DateMode = 2 AND R.DueDate >= CAST(NULLIF(@StartDate, '') AS datetime) AND R.DueDate <= CAST(NULLIF(@EndDate, '') AS datetime))) AND (ISNULL(@QueueList, '') = '' OR (',' + @QueueList + ',') LIKE ('%,' + CAST(R.QueueID AS varchar(10)) + ',%')) AND (ISNULL(@Keywords, N'') = N'' OR R.Subject LIKE (N'%' + @Keywords + N'%') OR R.Description LIKE (N'%' + @Keywords + N'%'))
	SELECT * FROM (SELECT ROW_NUMBER() OVER (ORDER BY CASE WHEN @SortBy = 1 AND @SortOrder = 0 THEN R.Subject END, CASE WHEN @SortBy = 1 AND @SortOrder <> 0 THEN R.Subject END DESC, CASE WHEN @SortBy = 2 AND @SortOrder = 0 THEN R.DateEntered END, CASE WHEN @SortBy = 2 AND @SortOrder <> 0 THEN R.DateEntered END DESC, CASE WHEN @SortBy = 3 AND @SortOrder = 0 THEN R.DueDate END, CASE WHEN @SortBy = 3 AND @SortOrder <> 0 THEN R.DueDate END DESC, CASE WHEN @SortBy = 4 AND @SortOrder = 0 THEN R.PriorityID END, CASE WHEN @SortBy = 4 AND @SortOrder <> 0 THEN R.PriorityID END DESC, CASE WHEN @SortOrder <> 0 THEN R.ChangeRequestID END DESC, R.ChangeRequestID) AS RowNum, R.ChangeRequestID AS RecordID, R.ChangeRequestStatusID AS RecordStatusID, S.ChangeRequestStatusTitle AS RecordStatusTitle, R.Subject, R.DateEntered, R.DueDate, R.PriorityID, P.PriorityDesc AS PriorityLabel, R.ChangeRequestLocked AS RecordLocked, L.FirstName AS LOCKFN, L.LastName AS LOCKLN, (SELECT COUNT(*) FROM tbl_ChangeRequestAuditAttach X WHERE X.ChangeRequestID = R.ChangeRequestID) AS NumAtt
		FROM tbl_ChangeRequests R LEFT OUTER JOIN tbl_ChangeRequestStatus S ON S.ChangeRequestStatusID = R.ChangeRequestStatusID LEFT OUTER JOIN tbl_Priority P ON P.PriorityID = R.PriorityID LEFT OUTER JOIN tbl_Users L ON L.UserID = R.ChangeRequestLocked WHERE (ISNULL(@ReqStatusID, 0) = 0 OR (@ReqStatusID = 100 AND R.ChangeRequestStatusID IN (1, 2, 4, 5, 7)) OR @ReqStatusID = 101 OR R.ChangeRequestStatusID = @ReqStatusID) AND (ISNULL(@DateMode, 0) = 0 OR (@DateMode = 1 AND R.DateEntered >= CAST(NULLIF(@StartDate, '') AS datetime) AND R.DateEntered <= CAST(NULLIF(@EndDate, '') AS datetime)) OR (@DateMode = 2 AND R.DueDate >= CAST(NULLIF(@StartDate, '') AS datetime) AND R.DueDate <= CAST(NULLIF(@EndDate, '') AS datetime))) AND (ISNULL(@QueueList, '') = '' OR (',' + @QueueList + ',') LIKE ('%,' + CAST(R.QueueID AS varchar(10)) + ',%')) AND (ISNULL(@Keywords, N'') = N'' OR R.Subject LIKE (N'%' + @Keywords + N'%') OR R.Description LIKE (N'%' + @Keywords + N'%'))) AS PagedRows
	WHERE PagedRows.RowNum > (@CurrentPage - 1) * @PageSize AND PagedRows.RowNum <= @CurrentPage * @PageSize
	ORDER BY PagedRows.RowNum
END
GO

-- Audit entries of one call; @ReqMode 1 shows e-mails only, 2 everything else.
CREATE PROCEDURE [dbo].[sp_Get_Audit_By_Page]
	@ReqCallID int = NULL,
	@ReqMode int = NULL,
	@SortBy int = NULL,
	@SortOrder int = NULL,
	@CurrentPage int = NULL,
	@PageSize int = NULL,
	@TotalRecords int = NULL OUTPUT
AS
BEGIN
	SET NOCOUNT ON
	SELECT @TotalRecords = COUNT(*) FROM tbl_CallAudit A WHERE (A.CallID = @ReqCallID) AND (ISNULL(@ReqMode, 0) = 0 OR (@ReqMode = 1 AND A.MailFrom IS NOT NULL) OR (@ReqMode = 2 AND A.MailFrom IS NULL))
	SELECT * FROM (SELECT ROW_NUMBER() OVER (ORDER BY CASE WHEN @SortBy = 1 AND @SortOrder = 0 THEN A.ActionDate END, CASE WHEN @SortBy = 1 AND @SortOrder <> 0 THEN A.ActionDate END DESC, CASE WHEN @SortBy = 2 AND @SortOrder = 0 THEN A.ActionID END, CASE WHEN @SortBy = 2 AND @SortOrder <> 0 THEN A.ActionID END DESC, CASE WHEN @SortBy = 3 AND @SortOrder = 0 THEN A.Subject END, CASE WHEN @SortBy = 3 AND @SortOrder <> 0 THEN A.Subject END DESC, CASE WHEN @SortOrder <> 0 THEN A.ActionCount END DESC, A.ActionCount) AS RowNum, A.CallID, A.ActionCount, A.ActionDate, A.ActionID, A.Subject, A.Description, A.Flag, A.IsUnRead, 0 AS IsForReview, A.UserID, A.MailFrom, A.MailTo, (SELECT COUNT(*) FROM tbl_CallAuditAttach X WHERE X.CallID = A.CallID AND X.ActionCount = A.ActionCount) AS NumAtt
		FROM tbl_CallAudit A WHERE (A.CallID = @ReqCallID) AND (ISNULL(@ReqMode, 0) = 0 OR (@ReqMode = 1 AND A.MailFrom IS NOT NULL) OR (@ReqMode = 2 AND A.MailFrom IS NULL))) AS PagedRows
	WHERE PagedRows.RowNum > (@CurrentPage - 1) * @PageSize AND PagedRows.RowNum <= @CurrentPage * @PageSize
	ORDER BY PagedRows.RowNum
END
GO

-- Audit entries of one problem; @ReqMode 1 shows e-mails only, 2 everything else.
CREATE PROCEDURE [dbo].[sp_Get_Problem_Audit_By_Page]
	@ReqProblemID int = NULL,
	@ReqMode int = NULL,
	@SortBy int = NULL,
	@SortOrder int = NULL,
	@CurrentPage int = NULL,
	@PageSize int = NULL,
	@TotalRecords int = NULL OUTPUT
AS
BEGIN
	SET NOCOUNT ON
	SELECT @TotalRecords = COUNT(*) FROM tbl_ProblemAudit A WHERE (A.ProblemID = @ReqProblemID) AND (ISNULL(@ReqMode, 0) = 0 OR (@ReqMode = 1 AND A.MailFrom IS NOT NULL) OR (@ReqMode = 2 AND A.MailFrom IS NULL))
	SELECT * FROM (SELECT ROW_NUMBER() OVER (ORDER BY CASE WHEN @SortBy = 1 AND @SortOrder = 0 THEN A.ActionDate END, CASE WHEN @SortBy = 1 AND @SortOrder <> 0 THEN A.ActionDate END DESC, CASE WHEN @SortBy = 2 AND @SortOrder = 0 THEN A.ActionID END, CASE WHEN @SortBy = 2 AND @SortOrder <> 0 THEN A.ActionID END DESC, CASE WHEN @SortBy = 3 AND @SortOrder = 0 THEN A.Subject END, CASE WHEN @SortBy = 3 AND @SortOrder <> 0 THEN A.Subject END DESC, CASE WHEN @SortOrder <> 0 THEN A.ActionCount END DESC, A.ActionCount) AS RowNum, A.ProblemID, A.ActionCount, A.ActionDate, A.ActionID, A.Subject, A.Description, A.Flag, A.IsUnRead, 0 AS IsForReview, A.UserID, A.MailFrom, A.MailTo, (SELECT COUNT(*) FROM tbl_ProblemAuditAttach X WHERE X.ProblemID = A.ProblemID AND X.ActionCount = A.ActionCount) AS NumAtt
		FROM tbl_ProblemAudit A WHERE (A.ProblemID = @ReqProblemID) AND (ISNULL(@ReqMode, 0) = 0 OR (@ReqMode = 1 AND A.MailFrom IS NOT NULL) OR (@ReqMode = 2 AND A.MailFrom IS NULL))) AS PagedRows
	WHERE PagedRows.RowNum > (@CurrentPage - 1) * @PageSize AND PagedRows.RowNum <= @CurrentPage * @PageSize
	ORDER BY PagedRows.RowNum
END
GO

-- Audit entries of one change request; @ReqMode 1 shows e-mails only, 2 everything else.
CREATE PROCEDURE [dbo].[sp_Get_ChangeRequest_Audit_By_Page]
	@ReqChangeRequestID int = NULL,
	@ReqMode int = NULL,
	@SortBy int = NULL,
	@SortOrder int = NULL,
	@CurrentPage int = NULL,
	@PageSize int = NULL,
	@TotalRecords int = NULL OUTPUT
AS
BEGIN
	SET NOCOUNT ON
	SELECT @TotalRecords = COUNT(*) FROM tbl_ChangeRequestAudit A WHERE (A.ChangeRequestID = @ReqChangeRequestID) AND (ISNULL(@ReqMode, 0) = 0 OR (@ReqMode = 1 AND A.MailFrom IS NOT NULL) OR (@ReqMode = 2 AND A.MailFrom IS NULL))
	SELECT * FROM (SELECT ROW_NUMBER() OVER (ORDER BY CASE WHEN @SortBy = 1 AND @SortOrder = 0 THEN A.ActionDate END, CASE WHEN @SortBy = 1 AND @SortOrder <> 0 THEN A.ActionDate END DESC, CASE WHEN @SortBy = 2 AND @SortOrder = 0 THEN A.ActionID END, CASE WHEN @SortBy = 2 AND @SortOrder <> 0 THEN A.ActionID END DESC, CASE WHEN @SortBy = 3 AND @SortOrder = 0 THEN A.Subject END, CASE WHEN @SortBy = 3 AND @SortOrder <> 0 THEN A.Subject END DESC, CASE WHEN @SortOrder <> 0 THEN A.ActionCount END DESC, A.ActionCount) AS RowNum, A.ChangeRequestID, A.ActionCount, A.ActionDate, A.ActionID, A.Subject, A.Description, A.Flag, A.IsUnRead, 0 AS IsForReview, A.UserID, A.MailFrom, A.MailTo, (SELECT COUNT(*) FROM tbl_ChangeRequestAuditAttach X WHERE X.ChangeRequestID = A.ChangeRequestID AND X.ActionCount = A.ActionCount) AS NumAtt
		FROM tbl_ChangeRequestAudit A WHERE (A.ChangeRequestID = @ReqChangeRequestID) AND (ISNULL(@ReqMode, 0) = 0 OR (@ReqMode = 1 AND A.MailFrom IS NOT NULL) OR (@ReqMode = 2 AND A.MailFrom IS NULL))) AS PagedRows
	WHERE PagedRows.RowNum > (@CurrentPage - 1) * @PageSize AND PagedRows.RowNum <= @CurrentPage * @PageSize
	ORDER BY PagedRows.RowNum
END
GO

-- Audit entries of one task; @ReqMode 1 shows e-mails only, 2 everything else.
CREATE PROCEDURE [dbo].[sp_Get_Task_Audit_By_Page]
	@ReqTaskID int = NULL,
	@ReqMode int = NULL,
	@SortBy int = NULL,
	@SortOrder int = NULL,
	@CurrentPage int = NULL,
	@PageSize int = NULL,
	@TotalRecords int = NULL OUTPUT
AS
BEGIN
	SET NOCOUNT ON
	SELECT @TotalRecords = COUNT(*) FROM tbl_ActionAudit A WHERE (A.TaskID = @ReqTaskID) AND (ISNULL(@ReqMode, 0) = 0 OR (@ReqMode = 1 AND A.MailFrom IS NOT NULL) OR (@ReqMode = 2 AND A.MailFrom IS NULL))
	SELECT * FROM (SELECT ROW_NUMBER() OVER (ORDER BY CASE WHEN @SortBy = 1 AND @SortOrder = 0 THEN A.ActionDate END, CASE WHEN @SortBy = 1 AND @SortOrder <> 0 THEN A.ActionDate END DESC, CASE WHEN @SortBy = 2 AND @SortOrder = 0 THEN A.ActionID END, CASE WHEN @SortBy = 2 AND @SortOrder <> 0 THEN A.ActionID END DESC, CASE WHEN @SortBy = 3 AND @SortOrder = 0 THEN A.Subject END, CASE WHEN @SortBy = 3 AND @SortOrder <> 0 THEN A.Subject END DESC, CASE WHEN @SortOrder <> 0 THEN A.ActionCount END DESC, A.ActionCount) AS RowNum, A.TaskID, A.ActionCount, A.ActionDate, A.ActionID, A.Subject, A.Description, A.Flag, A.IsUnRead, 0 AS IsForReview, A.UserID, A.MailFrom, A.MailTo, (SELECT COUNT(*) FROM tbl_ActionAuditAttach X WHERE X.TaskID = A.TaskID AND X.ActionCount = A.ActionCount) AS NumAtt
		FROM tbl_ActionAudit A WHERE (A.TaskID = @ReqTaskID) AND (ISNULL(@ReqMode, 0) = 0 OR (@ReqMode = 1 AND A.MailFrom IS NOT NULL) OR (@ReqMode = 2 AND A.MailFrom IS NULL))) AS PagedRows
	WHERE PagedRows.RowNum > (@CurrentPage - 1) * @PageSize AND PagedRows.RowNum <= @CurrentPage * @PageSize
	ORDER BY PagedRows.RowNum
END
GO

-- Call audit entries for the calls of one CRM organisation or contact.
CREATE PROCEDURE [dbo].[sp_Get_VelveRex_ActionLog_By_Page]
	@ReqUserID int = NULL,
	@ReqCompanyIDGUID varchar(4000) = NULL,
	@ReqContactIDGUID varchar(4000) = NULL,
	@ReqQueueID int = NULL,
	@ReqActionID int = NULL,
	@ReqKey1ID int = NULL,
	@ReqKey2ID int = NULL,
	@ReqKey3ID int = NULL,
	@ReqStatusID int = NULL,
	@SortBy int = NULL,
	@SortOrder int = NULL,
	@CurrentPage int = NULL,
	@PageSize int = NULL,
	@TotalRecords int = NULL OUTPUT
AS
BEGIN
	SET NOCOUNT ON
	SELECT @TotalRecords = COUNT(*) FROM tbl_CallAudit A INNER JOIN tbl_Calls R ON R.CallID = A.CallID WHERE (ISNULL(@ReqCompanyIDGUID, '') IN ('', 'NA') OR R.CompanyIDGUID = @ReqCompanyIDGUID) AND (ISNULL(@ReqContactIDGUID, '') IN ('', 'NA') OR R.ContactIDGUID = @ReqContactIDGUID) AND (ISNULL(@ReqQueueID, 0) <= 0 OR R.QueueID = @ReqQueueID) AND (ISNULL(@ReqUserID, 0) = 0 OR R.QueueID IN (SELECT QueueID FROM tbl_QueueUsers WHERE UserID = @ReqUserID)) AND (ISNULL(@ReqActionID, 0) = 0 OR A.ActionID = @ReqActionID) AND (ISNULL(@ReqStatusID, 0) = 0 OR (@ReqStatusID = 100 AND R.CallStatusID IN (1, 2, 4, 5, 7)) OR R.CallStatusID = @ReqStatusID) AND (ISNULL(@ReqKey1ID, 0) = 0 OR R.Key1 = @ReqKey1ID) AND (ISNULL(@ReqKey2ID, 0) = 0 OR R.Key2 = @ReqKey2ID) AND (ISNULL(@ReqKey3ID, 0) = 0 OR R.Key3 = @ReqKey3ID)
	SELECT * FROM (SELECT ROW_NUMBER() OVER (ORDER BY CASE WHEN @SortBy = 1 AND @SortOrder = 0 THEN A.ActionDate END, CASE WHEN @SortBy = 1 AND @SortOrder <> 0 THEN A.ActionDate END DESC, CASE WHEN @SortBy = 2 AND @SortOrder = 0 THEN A.CallID END, CASE WHEN @SortBy = 2 AND @SortOrder <> 0 THEN A.CallID END DESC, CASE WHEN @SortBy = 3 AND @SortOrder = 0 THEN A.Subject END, CASE WHEN @SortBy = 3 AND @SortOrder <> 0 THEN A.Subject END DESC, CASE WHEN @SortOrder <> 0 THEN A.ActionDate END DESC, A.ActionDate) AS RowNum, A.CallID, A.ActionCount, A.ActionDate, A.ActionID, A.Subject, A.Flag, A.IsUnRead, 0 AS IsForReview, A.LinkID, (SELECT COUNT(*) FROM tbl_CallAuditAttach X WHERE X.CallID = A.CallID AND X.ActionCount = A.ActionCount) AS NumAtt
		FROM tbl_CallAudit A INNER JOIN tbl_Calls R ON R.CallID = A.CallID WHERE (ISNULL(@ReqCompanyIDGUID, '') IN ('', 'NA') OR R.CompanyIDGUID = @ReqCompanyIDGUID) AND (ISNULL(@ReqContactIDGUID, '') IN ('', 'NA') OR R.ContactIDGUID = @ReqContactIDGUID) AND (ISNULL(@ReqQueueID, 0) <= 0 OR R.QueueID = @ReqQueueID) AND (ISNULL(@ReqUserID, 0) = 0 OR R.QueueID IN (SELECT QueueID FROM tbl_QueueUsers WHERE UserID = @ReqUserID)) AND (ISNULL(@ReqActionID, 0) = 0 OR A.ActionID = @ReqActionID) AND (ISNULL(@ReqStatusID, 0) = 0 OR (@ReqStatusID = 100 AND R.CallStatusID IN (1, 2, 4, 5, 7)) OR R.CallStatusID = @ReqStatusID) AND (ISNULL(@ReqKey1ID, 0) = 0 OR R.Key1 = @ReqKey1ID) AND (ISNULL(@ReqKey2ID, 0) = 0 OR R.Key2 = @ReqKey2ID) AND (ISNULL(@ReqKey3ID, 0) = 0 OR R.Key3 = @ReqKey3ID)) AS PagedRows
	WHERE PagedRows.RowNum > (@CurrentPage - 1) * @PageSize AND PagedRows.RowNum <= @CurrentPage * @PageSize
	ORDER BY PagedRows.RowNum
END
GO

-- Tasks for one page: by queue, group, assignee or assignee e-mail, status list and keyword.
CREATE PROCEDURE [dbo].[sp_Get_Actions_By_Page]
	@Keywords nvarchar(4000) = NULL,
	@SearchUsing int = NULL,
	@ReqUserEmail nvarchar(4000) = NULL,
	@ReqQueueID int = NULL,
	@ReqGroupID int = NULL,
	@ReqUserID int = NULL,
	@ReqStatusIDs nvarchar(4000) = NULL,
	@SortBy int = NULL,
	@SortOrder int = NULL,
	@CurrentPage int = NULL,
	@PageSize int = NULL,
	@TotalRecords int = NULL OUTPUT
AS
BEGIN
	SET NOCOUNT ON
	SELECT @TotalRecords = COUNT(*) FROM tbl_Actions T LEFT OUTER JOIN tbl_ActionStatus AST ON AST.ActionStatusID = T.ActionStatusID LEFT OUTER JOIN tbl_Calls C ON T.RecordTypeID = 1 AND C.CallID = T.RecordID LEFT OUTER JOIN tbl_Problems PR ON T.RecordTypeID = 4 AND PR.ProblemID = T.RecordID LEFT OUTER JOIN tbl_ChangeRequests CR ON T.RecordTypeID = 8 AND CR.ChangeRequestID = T.RecordID WHERE (ISNULL(@ReqUserEmail, N'') = N'' OR T.AssignedToEmail = @ReqUserEmail) AND (ISNULL(@ReqQueueID, 0) = 0 OR COALESCE(C.QueueID, PR.QueueID, CR.QueueID) = @ReqQueueID) AND (ISNULL(@ReqGroupID, 0) = 0 OR COALESCE(C.GroupID, PR.GroupID, CR.GroupID) = @ReqGroupID) AND (ISNULL(@ReqUserID, 0) = 0 OR T.AssignedToEmail = (SELECT U.Email FROM tbl_Users U WHERE U.UserID = @ReqUserID)) AND (ISNULL(@ReqStatusIDs, N'') = N'' OR (@ReqStatusIDs = '100' AND T.ActionStatusID NOT IN (1, 6, 7, 8)) OR @ReqStatusIDs = '101' OR (',' + @ReqStatusIDs + ',') LIKE ('%,' + CAST(T.ActionStatusID AS varchar(10)) + ',%')) AND (ISNULL(@Keywords, N'') = N'' OR T.ActionTitle LIKE (N'%' + @Keywords + N'%') OR T.ActionDescription LIKE (N'%' + @Keywords + N'%'))
	SELECT * FROM (SELECT ROW_NUMBER() OVER (ORDER BY CASE WHEN @SortBy = 1 AND @SortOrder = 0 THEN T.ActionTitle END, CASE WHEN @SortBy = 1 AND @SortOrder <> 0 THEN T.ActionTitle END DESC, CASE WHEN @SortBy = 2 AND @SortOrder = 0 THEN AST.ActionStatus END, CASE WHEN @SortBy = 2 AND @SortOrder <> 0 THEN AST.ActionStatus END DESC, CASE WHEN @SortBy = 3 AND @SortOrder = 0 THEN T.DueDate END, CASE WHEN @SortBy = 3 AND @SortOrder <> 0 THEN T.DueDate END DESC, CASE WHEN @SortBy = 4 AND @SortOrder = 0 THEN T.RecordID END, CASE WHEN @SortBy = 4 AND @SortOrder <> 0 THEN T.RecordID END DESC, CASE WHEN @SortOrder <> 0 THEN T.TaskID END DESC, T.TaskID) AS RowNum, T.TaskID, T.RecordID, T.RecordTypeID, T.ActionTitle, T.ActionStatusID, AST.ActionStatus AS RecordStatus, T.DueDate AS ActionDueDate, COALESCE(C.Subject, PR.Subject, CR.Subject) AS RecordSubject, COALESCE(C.DueDate, PR.DueDate, CR.DueDate) AS RecordDueDate, T.AssignedToFirstName AS CFN, T.AssignedToLastName AS CLN, (SELECT COUNT(*) FROM tbl_ActionAuditAttach X WHERE X.TaskID = T.TaskID) AS NumAtt, (SELECT COUNT(*) FROM tbl_ActionAudit X WHERE X.TaskID = T.TaskID AND X.MailFrom IS NOT NULL) AS NumEmails
		FROM tbl_Actions T LEFT OUTER JOIN tbl_ActionStatus AST ON AST.ActionStatusID = T.ActionStatusID LEFT OUTER JOIN tbl_Calls C ON T.RecordTypeID = 1 AND C.CallID = T.RecordID LEFT OUTER JOIN tbl_Problems PR ON T.RecordTypeID = 4 AND PR.ProblemID = T.RecordID LEFT OUTER JOIN tbl_ChangeRequests CR ON T.RecordTypeID = 8 AND CR.ChangeRequestID = T.RecordID WHERE (ISNULL(@ReqUserEmail, N'') = N'' OR T.AssignedToEmail = @ReqUserEmail) AND (ISNULL(@ReqQueueID, 0) = 0 OR COALESCE(C.QueueID, PR.QueueID, CR.QueueID) = @ReqQueueID) AND (ISNULL(@ReqGroupID, 0) = 0 OR COALESCE(C.GroupID, PR.GroupID, CR.GroupID) = @ReqGroupID) AND (ISNULL(@ReqUserID, 0) = 0 OR T.AssignedToEmail = (SELECT U.Email FROM tbl_Users U WHERE U.UserID = @ReqUserID)) AND (ISNULL(@ReqStatusIDs, N'') = N'' OR (@ReqStatusIDs = '100' AND T.ActionStatusID NOT IN (1, 6, 7, 8)) OR @ReqStatusIDs = '101' OR (',' + @ReqStatusIDs + ',') LIKE ('%,' + CAST(T.ActionStatusID AS varchar(10)) + ',%')) AND (ISNULL(@Keywords, N'') = N'' OR T.ActionTitle LIKE (N'%' + @Keywords + N'%') OR T.ActionDescription LIKE (N'%' + @Keywords + N'%'))) AS PagedRows
	WHERE PagedRows.RowNum > (@CurrentPage - 1) * @PageSize AND PagedRows.RowNum <= @CurrentPage * @PageSize
	ORDER BY PagedRows.RowNum
END
GO

-- Copies one attachment (record, audit entry, sequence number) to another record of any type; @RetVal is its new sequence number, 0 when the source was not found.
CREATE PROCEDURE [dbo].[sp_CopyAttachment]
	@SourceRecordID int = NULL,
	@SourceRecordTypeID int = NULL,
	@SourceActionCount int = NULL,
	@SourceSeqNum int = NULL,
	@TargetRecordID int = NULL,
	@TargetRecordTypeID int = NULL,
	@TargetActionCount int = NULL,
	@TargetUpdateGUID nvarchar(4000) = NULL,
	@TargetSysReplication int = NULL,
	@RetVal int = NULL OUTPUT,
	@SourceCallID int = NULL,
	@TargetCallID int = NULL
AS
BEGIN
	SET NOCOUNT ON
	DECLARE @FileName nvarchar(255)
	DECLARE @FileSize int
	DECLARE @FileObject varbinary(max)
	DECLARE @SeqNum int
	DECLARE @SiteID int
	SET @RetVal = 0
	IF @SourceRecordID IS NULL SET @SourceRecordID = @SourceCallID
	IF @TargetRecordID IS NULL SET @TargetRecordID = @TargetCallID
	IF @SourceRecordTypeID IS NULL SET @SourceRecordTypeID = 1
	IF @TargetRecordTypeID IS NULL SET @TargetRecordTypeID = 1
	IF @SourceRecordTypeID = 1
		SELECT @FileName = FileName, @FileSize = FileSize, @FileObject = FileObject, @SiteID = SiteID FROM tbl_CallAuditAttach WHERE CallID = @SourceRecordID AND ActionCount = @SourceActionCount AND SeqNum = @SourceSeqNum
	IF @SourceRecordTypeID = 2
		SELECT @FileName = FileName, @FileSize = FileSize, @FileObject = FileObject, @SiteID = SiteID FROM tbl_ActionAuditAttach WHERE TaskID = @SourceRecordID AND ActionCount = @SourceActionCount AND SeqNum = @SourceSeqNum
	IF @SourceRecordTypeID = 4
		SELECT @FileName = FileName, @FileSize = FileSize, @FileObject = FileObject, @SiteID = SiteID FROM tbl_ProblemAuditAttach WHERE ProblemID = @SourceRecordID AND ActionCount = @SourceActionCount AND SeqNum = @SourceSeqNum
	IF @SourceRecordTypeID = 8
		SELECT @FileName = FileName, @FileSize = FileSize, @FileObject = FileObject, @SiteID = SiteID FROM tbl_ChangeRequestAuditAttach WHERE ChangeRequestID = @SourceRecordID AND ActionCount = @SourceActionCount AND SeqNum = @SourceSeqNum
	-- 13: an update template's file (updatetemplate.asmx stages it for the update being written)
	IF @SourceRecordTypeID = 13
		SELECT @FileName = FileName, @FileSize = FileSize, @FileObject = FileObject, @SiteID = SiteID FROM tbl_TemplateAttachments WHERE TemplateID = @SourceRecordID AND TemplateTypeID = 13 AND ActionCount = @SourceActionCount AND SeqNum = @SourceSeqNum
	IF @FileName IS NULL RETURN 0
	IF @TargetRecordTypeID = 1
	BEGIN
		SELECT @SeqNum = MAX(SeqNum) FROM tbl_CallAuditAttach WHERE CallID = @TargetRecordID AND ActionCount = @TargetActionCount
		SET @SeqNum = ISNULL(@SeqNum, 0) + 1
		INSERT INTO tbl_CallAuditAttach (CallID, ActionCount, SeqNum, FileName, FileSize, FileObject, UpdateGUID, SiteID, SysReplication) VALUES (@TargetRecordID, @TargetActionCount, @SeqNum, @FileName, @FileSize, @FileObject, @TargetUpdateGUID, @SiteID, @TargetSysReplication)
	END
	IF @TargetRecordTypeID = 2
	BEGIN
		SELECT @SeqNum = MAX(SeqNum) FROM tbl_ActionAuditAttach WHERE TaskID = @TargetRecordID AND ActionCount = @TargetActionCount
		SET @SeqNum = ISNULL(@SeqNum, 0) + 1
		INSERT INTO tbl_ActionAuditAttach (TaskID, ActionCount, SeqNum, FileName, FileSize, FileObject, UpdateGUID, SiteID, SysReplication) VALUES (@TargetRecordID, @TargetActionCount, @SeqNum, @FileName, @FileSize, @FileObject, @TargetUpdateGUID, @SiteID, @TargetSysReplication)
	END
	IF @TargetRecordTypeID = 4
	BEGIN
		SELECT @SeqNum = MAX(SeqNum) FROM tbl_ProblemAuditAttach WHERE ProblemID = @TargetRecordID AND ActionCount = @TargetActionCount
		SET @SeqNum = ISNULL(@SeqNum, 0) + 1
		INSERT INTO tbl_ProblemAuditAttach (ProblemID, ActionCount, SeqNum, FileName, FileSize, FileObject, UpdateGUID, SiteID, SysReplication) VALUES (@TargetRecordID, @TargetActionCount, @SeqNum, @FileName, @FileSize, @FileObject, @TargetUpdateGUID, @SiteID, @TargetSysReplication)
	END
	IF @TargetRecordTypeID = 8
	BEGIN
		SELECT @SeqNum = MAX(SeqNum) FROM tbl_ChangeRequestAuditAttach WHERE ChangeRequestID = @TargetRecordID AND ActionCount = @TargetActionCount
		SET @SeqNum = ISNULL(@SeqNum, 0) + 1
		INSERT INTO tbl_ChangeRequestAuditAttach (ChangeRequestID, ActionCount, SeqNum, FileName, FileSize, FileObject, UpdateGUID, SiteID, SysReplication) VALUES (@TargetRecordID, @TargetActionCount, @SeqNum, @FileName, @FileSize, @FileObject, @TargetUpdateGUID, @SiteID, @TargetSysReplication)
	END
	SET @RetVal = @SeqNum
	RETURN 0
END
GO

-- Attaches a document of the library to a record; @RetVal is the new sequence number, 0 when the document was not found.
CREATE PROCEDURE [dbo].[sp_CopyDocumentFromLibrary]
	@DocumentID int = NULL,
	@TargetRecordID int = NULL,
	@TargetRecordTypeID int = NULL,
	@TargetActionCount int = NULL,
	@TargetUpdateGUID nvarchar(4000) = NULL,
	@TargetSysReplication int = NULL,
	@RetVal int = NULL OUTPUT
AS
BEGIN
	SET NOCOUNT ON
	DECLARE @FileName nvarchar(255)
	DECLARE @FileSize int
	DECLARE @FileObject varbinary(max)
	DECLARE @SeqNum int
	SET @RetVal = 0
	SELECT @FileName = Filename, @FileSize = FileSize, @FileObject = FileObject FROM tbl_Documents WHERE DocumentID = @DocumentID
	IF @FileName IS NULL RETURN 0
	IF @TargetRecordTypeID = 1
	BEGIN
		SELECT @SeqNum = MAX(SeqNum) FROM tbl_CallAuditAttach WHERE CallID = @TargetRecordID AND ActionCount = @TargetActionCount
		SET @SeqNum = ISNULL(@SeqNum, 0) + 1
		INSERT INTO tbl_CallAuditAttach (CallID, ActionCount, SeqNum, FileName, FileSize, FileObject, UpdateGUID, SysReplication) VALUES (@TargetRecordID, @TargetActionCount, @SeqNum, @FileName, @FileSize, @FileObject, @TargetUpdateGUID, @TargetSysReplication)
	END
	IF @TargetRecordTypeID = 2
	BEGIN
		SELECT @SeqNum = MAX(SeqNum) FROM tbl_ActionAuditAttach WHERE TaskID = @TargetRecordID AND ActionCount = @TargetActionCount
		SET @SeqNum = ISNULL(@SeqNum, 0) + 1
		INSERT INTO tbl_ActionAuditAttach (TaskID, ActionCount, SeqNum, FileName, FileSize, FileObject, UpdateGUID, SysReplication) VALUES (@TargetRecordID, @TargetActionCount, @SeqNum, @FileName, @FileSize, @FileObject, @TargetUpdateGUID, @TargetSysReplication)
	END
	IF @TargetRecordTypeID = 4
	BEGIN
		SELECT @SeqNum = MAX(SeqNum) FROM tbl_ProblemAuditAttach WHERE ProblemID = @TargetRecordID AND ActionCount = @TargetActionCount
		SET @SeqNum = ISNULL(@SeqNum, 0) + 1
		INSERT INTO tbl_ProblemAuditAttach (ProblemID, ActionCount, SeqNum, FileName, FileSize, FileObject, UpdateGUID, SysReplication) VALUES (@TargetRecordID, @TargetActionCount, @SeqNum, @FileName, @FileSize, @FileObject, @TargetUpdateGUID, @TargetSysReplication)
	END
	IF @TargetRecordTypeID = 8
	BEGIN
		SELECT @SeqNum = MAX(SeqNum) FROM tbl_ChangeRequestAuditAttach WHERE ChangeRequestID = @TargetRecordID AND ActionCount = @TargetActionCount
		SET @SeqNum = ISNULL(@SeqNum, 0) + 1
		INSERT INTO tbl_ChangeRequestAuditAttach (ChangeRequestID, ActionCount, SeqNum, FileName, FileSize, FileObject, UpdateGUID, SysReplication) VALUES (@TargetRecordID, @TargetActionCount, @SeqNum, @FileName, @FileSize, @FileObject, @TargetUpdateGUID, @TargetSysReplication)
	END
	SET @RetVal = @SeqNum
	RETURN 0
END
GO

-- Copies the key sets (classification keys and their templates) of one queue to another.
CREATE PROCEDURE [dbo].[sp_CopyQueueKeys]
	@SourceQueueID int = NULL,
	@TargetQueueID int = NULL
AS
BEGIN
	SET NOCOUNT ON
	INSERT INTO tbl_QueueKeySets (QueueID, PrimaryKeyID, SecondaryKeyID, TertiaryKeyID, TemplateID, UpdateTemplateID, Priority, Message)
	SELECT @TargetQueueID, PrimaryKeyID, SecondaryKeyID, TertiaryKeyID, TemplateID, UpdateTemplateID, Priority, Message FROM tbl_QueueKeySets WHERE QueueID = @SourceQueueID
END
GO

-- Links a CRM contact to an organisation (once).
CREATE PROCEDURE [dbo].[sp_AddContactToOrganization]
	@ContactID uniqueidentifier = NULL,
	@OrganizationID uniqueidentifier = NULL,
	@SessionUserID int = NULL
AS
BEGIN
	SET NOCOUNT ON
	IF NOT EXISTS (SELECT ContactID FROM tbl_VCRMContactOrganization WHERE ContactID = @ContactID AND OrganizationID = @OrganizationID)
		INSERT INTO tbl_VCRMContactOrganization (ContactID, OrganizationID, IsPrimaryOrganization, CreatedBy, DateEntered, LastUpdatedBy, LastUpdated)
		VALUES (@ContactID, @OrganizationID, 0, @SessionUserID, GETDATE(), @SessionUserID, GETDATE())
END
GO

-- Removes the link between a CRM contact and an organisation.
CREATE PROCEDURE [dbo].[sp_DeleteContactFromOrganization]
	@ContactID uniqueidentifier = NULL,
	@OrganizationID uniqueidentifier = NULL
AS
BEGIN
	SET NOCOUNT ON
	DELETE FROM tbl_VCRMContactOrganization WHERE ContactID = @ContactID AND OrganizationID = @OrganizationID
END
GO

-- Deletes the CRM contacts marked to be deleted, with their links, addresses and notes.
CREATE PROCEDURE [dbo].[sp_DeleteArchivedContacts]
AS
BEGIN
	SET NOCOUNT ON
	DELETE FROM tbl_VCRMContactOrganization WHERE ContactID IN (SELECT ContactID FROM tbl_VCRMContact WHERE ToBeDeleted = 1)
	DELETE FROM tbl_VCRMAddresses WHERE ParentTypeID = 2 AND ParentID IN (SELECT ContactID FROM tbl_VCRMContact WHERE ToBeDeleted = 1)
	DELETE FROM tbl_VCRMNotes WHERE ParentTypeID = 2 AND ParentID IN (SELECT ContactID FROM tbl_VCRMContact WHERE ToBeDeleted = 1)
	SET NOCOUNT OFF
	DELETE FROM tbl_VCRMContact WHERE ToBeDeleted = 1
END
GO

-- Deletes the CRM organisations marked to be deleted, with their links, addresses and notes.
CREATE PROCEDURE [dbo].[sp_DeleteArchivedOrganizations]
AS
BEGIN
	SET NOCOUNT ON
	DELETE FROM tbl_VCRMContactOrganization WHERE OrganizationID IN (SELECT OrganizationID FROM tbl_VCRMOrganization WHERE ToBeDeleted = 1)
	DELETE FROM tbl_VCRMAddresses WHERE ParentTypeID = 1 AND ParentID IN (SELECT OrganizationID FROM tbl_VCRMOrganization WHERE ToBeDeleted = 1)
	DELETE FROM tbl_VCRMNotes WHERE ParentTypeID = 1 AND ParentID IN (SELECT OrganizationID FROM tbl_VCRMOrganization WHERE ToBeDeleted = 1)
	SET NOCOUNT OFF
	DELETE FROM tbl_VCRMOrganization WHERE ToBeDeleted = 1
END
GO

-- Points the contact links of an organisation that have no address at its primary (first) address.
CREATE PROCEDURE [dbo].[sp_UpdateContactOrganizationAddress]
	@OrganizationID uniqueidentifier = NULL
AS
BEGIN
	SET NOCOUNT ON
	DECLARE @AddressID uniqueidentifier
	SELECT TOP 1 @AddressID = AddressID FROM tbl_VCRMAddresses WHERE ParentID = @OrganizationID AND ParentTypeID = 1 ORDER BY AddressNumber
	IF @AddressID IS NOT NULL
		UPDATE tbl_VCRMContactOrganization SET AddressID = @AddressID WHERE OrganizationID = @OrganizationID AND AddressID IS NULL
END
GO

-- Returns a new GUID.
CREATE PROCEDURE [dbo].[sp_guidgen1]
	@myid uniqueidentifier = NULL OUTPUT
AS
BEGIN
	SET NOCOUNT ON
	SET @myid = NEWID()
END
GO

-- Writes one entry of the user access audit; @Id is its number.
CREATE PROCEDURE [dbo].[sp_Set_UserAccessAudit]
	@DateEntered datetime = NULL,
	@UserID int = NULL,
	@RecordID int = NULL,
	@RecordTypeID int = NULL,
	@SeqNum int = NULL,
	@ActionID int = NULL,
	@Notes nvarchar(4000) = NULL,
	@UserIPAddress nvarchar(4000) = NULL,
	@Id int = NULL OUTPUT
AS
BEGIN
	SET NOCOUNT ON
	INSERT INTO tbl_UserAccessAudit (DateEntered, UserID, RecordID, RecordTypeID, SeqNum, ActionID, Notes, UserIPAddress)
	VALUES (ISNULL(@DateEntered, GETDATE()), @UserID, @RecordID, @RecordTypeID, @SeqNum, @ActionID, @Notes, @UserIPAddress)
	SET @Id = SCOPE_IDENTITY()
END
GO

-- Hands out the next asset number (one above the highest in use).
CREATE PROCEDURE [dbo].[sp_GetNextVersaAssetID]
	@AssetID int = NULL OUTPUT
AS
BEGIN
	SET NOCOUNT ON
	SELECT @AssetID = MAX(AssetID) FROM tbl_VersaAssets
	SET @AssetID = ISNULL(@AssetID, 0) + 1
END
GO

-- Hands out the next asset audit entry number (one above the highest in use).
CREATE PROCEDURE [dbo].[sp_GetNextVersaAssetActionCount]
	@AssetActionCount int = NULL OUTPUT
AS
BEGIN
	SET NOCOUNT ON
	SELECT @AssetActionCount = MAX(AssetActionCount) FROM tbl_VersaAssetAuditLog
	SET @AssetActionCount = ISNULL(@AssetActionCount, 0) + 1
END
GO

-- Open calls of a queue, optionally of one group (@ReqMode 1) or one assignee (@ReqMode 2).
CREATE PROCEDURE [dbo].[sp_Get_Number_Of_Current_Calls]
	@ReqQueueID int = NULL,
	@ReqGroupID int = NULL,
	@ReqUserID int = NULL,
	@ReqMode int = NULL,
	@CurrentCalls int = NULL OUTPUT
AS
BEGIN
	SET NOCOUNT ON
	SELECT @CurrentCalls = COUNT(*) FROM tbl_Calls WHERE CallStatusID IN (1, 2, 4, 5, 7) AND (ISNULL(@ReqQueueID, 0) = 0 OR QueueID = @ReqQueueID)
		AND (ISNULL(@ReqMode, 0) <> 1 OR GroupID = @ReqGroupID) AND (ISNULL(@ReqMode, 0) <> 2 OR UserID = @ReqUserID)
END
GO

-- Unread e-mail updates on the calls of a queue.
CREATE PROCEDURE [dbo].[sp_Get_Number_Of_Unread_Email_Updates]
	@ReqQueueID int = NULL,
	@NumUpdates int = NULL OUTPUT
AS
BEGIN
	SET NOCOUNT ON
	SELECT @NumUpdates = COUNT(*) FROM tbl_CallAudit A INNER JOIN tbl_Calls C ON C.CallID = A.CallID
	WHERE A.IsUnRead = 1 AND A.MailFrom IS NOT NULL AND (ISNULL(@ReqQueueID, 0) = 0 OR C.QueueID = @ReqQueueID)
END
GO

-- E-mails still waiting to be sent (call audit entries marked to send).
CREATE PROCEDURE [dbo].[sp_Get_Number_Of_WaitingEmail]
	@WaitingEmail int = NULL OUTPUT
AS
BEGIN
	SET NOCOUNT ON
	SELECT @WaitingEmail = COUNT(*) FROM tbl_CallAudit WHERE SendMail = 1
END
GO

-- CRM correspondence still waiting to be sent.
CREATE PROCEDURE [dbo].[sp_Get_Number_Of_VCRMWaitingEmail]
	@WaitingEmail int = NULL OUTPUT
AS
BEGIN
	SET NOCOUNT ON
	SELECT @WaitingEmail = COUNT(*) FROM tbl_VCRMCorrespondence WHERE SendMail = 1
END
GO

-- The dashboard's call counters (api/SummaryCounters), one row: the user's open calls by assignee, watch list, originator, team (queues), queues watched, as requestor.
CREATE PROCEDURE [dbo].[sp_Get_Dashboard_Call_Count_Summary]
	@ReqPageMode int = NULL,
	@ReqUserID int = NULL
AS
BEGIN
	SET NOCOUNT ON
	DECLARE @Email nvarchar(255)
	SELECT @Email = Email FROM tbl_Users WHERE UserID = @ReqUserID
	SELECT (SELECT COUNT(*) FROM tbl_Calls R WHERE R.CallStatusID IN (1, 2, 4, 5, 7) AND R.UserID = @ReqUserID) AS [All Assigned To],
		(SELECT COUNT(*) FROM tbl_Calls R WHERE R.CallStatusID IN (1, 2, 4, 5, 7) AND R.CallID IN (SELECT W.CallID FROM tbl_CallWatchers W WHERE W.Email = @Email)) AS [My Watch List],
		(SELECT COUNT(*) FROM tbl_Calls R WHERE R.CallStatusID IN (1, 2, 4, 5, 7) AND R.HDUserID = @ReqUserID) AS [As Originator],
		(SELECT COUNT(*) FROM tbl_Calls R WHERE R.CallStatusID IN (1, 2, 4, 5, 7) AND R.QueueID IN (SELECT QueueID FROM tbl_QueueUsers WHERE UserID = @ReqUserID)) AS [My Team],
		(SELECT COUNT(*) FROM tbl_Calls R WHERE R.CallStatusID IN (1, 2, 4, 5, 7) AND R.QueueID IN (SELECT QueueID FROM tbl_QueueWatchers WHERE Email = @Email)) AS [Team Watch List],
		(SELECT COUNT(*) FROM tbl_Calls R WHERE R.CallStatusID IN (1, 2, 4, 5, 7) AND (R.Email = @Email OR R.ReqEmail = @Email)) AS [All Personal],
		(SELECT COUNT(*) FROM tbl_Calls R WHERE R.CallStatusID IN (1, 2, 4, 5, 7) AND (R.Email = @Email OR R.ReqEmail = @Email) AND R.CallID IN (SELECT W.CallID FROM tbl_CallWatchers W WHERE W.Email = @Email)) AS [Personal Watch List]
END
GO

-- The dashboard's problem counters, one row, as the call summary.
CREATE PROCEDURE [dbo].[sp_Get_Dashboard_Problem_Count_Summary]
	@ReqPageMode int = NULL,
	@ReqUserID int = NULL
AS
BEGIN
	SET NOCOUNT ON
	DECLARE @Email nvarchar(255)
	SELECT @Email = Email FROM tbl_Users WHERE UserID = @ReqUserID
	SELECT (SELECT COUNT(*) FROM tbl_Problems R WHERE R.ProblemStatusID IN (1, 2, 4, 5, 7) AND R.UserID = @ReqUserID) AS [All Assigned To],
		(SELECT COUNT(*) FROM tbl_Problems R WHERE R.ProblemStatusID IN (1, 2, 4, 5, 7) AND R.ProblemID IN (SELECT W.ProblemID FROM tbl_ProblemWatchers W WHERE W.Email = @Email)) AS [My Watch List],
		(SELECT COUNT(*) FROM tbl_Problems R WHERE R.ProblemStatusID IN (1, 2, 4, 5, 7) AND R.HDUserID = @ReqUserID) AS [As Originator],
		(SELECT COUNT(*) FROM tbl_Problems R WHERE R.ProblemStatusID IN (1, 2, 4, 5, 7) AND R.QueueID IN (SELECT QueueID FROM tbl_QueueUsers WHERE UserID = @ReqUserID)) AS [My Team],
		(SELECT COUNT(*) FROM tbl_Problems R WHERE R.ProblemStatusID IN (1, 2, 4, 5, 7) AND R.QueueID IN (SELECT QueueID FROM tbl_QueueWatchers WHERE Email = @Email)) AS [Team Watch List],
		(SELECT COUNT(*) FROM tbl_Problems R WHERE R.ProblemStatusID IN (1, 2, 4, 5, 7) AND (R.Email = @Email OR R.ReqEmail = @Email)) AS [All Personal],
		(SELECT COUNT(*) FROM tbl_Problems R WHERE R.ProblemStatusID IN (1, 2, 4, 5, 7) AND (R.Email = @Email OR R.ReqEmail = @Email) AND R.ProblemID IN (SELECT W.ProblemID FROM tbl_ProblemWatchers W WHERE W.Email = @Email)) AS [Personal Watch List]
END
GO

-- The dashboard's change request counters, one row, as the call summary; @NumRec is the number of open ones.
CREATE PROCEDURE [dbo].[sp_Get_Dashboard_ChangeRequest_Count_Summary]
	@ReqPageMode int = NULL,
	@ReqUserID int = NULL,
	@ReqQueueID int = NULL,
	@ReqModeID int = NULL,
	@NumRec int = NULL OUTPUT
AS
BEGIN
	SET NOCOUNT ON
	DECLARE @Email nvarchar(255)
	SELECT @Email = Email FROM tbl_Users WHERE UserID = @ReqUserID
	SELECT (SELECT COUNT(*) FROM tbl_ChangeRequests R WHERE R.ChangeRequestStatusID IN (1, 2, 4, 5, 7) AND R.UserID = @ReqUserID) AS [All Assigned To],
		(SELECT COUNT(*) FROM tbl_ChangeRequests R WHERE R.ChangeRequestStatusID IN (1, 2, 4, 5, 7) AND R.ChangeRequestID IN (SELECT W.ChangeRequestID FROM tbl_ChangeRequestWatchers W WHERE W.Email = @Email)) AS [My Watch List],
		(SELECT COUNT(*) FROM tbl_ChangeRequests R WHERE R.ChangeRequestStatusID IN (1, 2, 4, 5, 7) AND R.HDUserID = @ReqUserID) AS [As Originator],
		(SELECT COUNT(*) FROM tbl_ChangeRequests R WHERE R.ChangeRequestStatusID IN (1, 2, 4, 5, 7) AND R.QueueID IN (SELECT QueueID FROM tbl_QueueUsers WHERE UserID = @ReqUserID)) AS [My Team],
		(SELECT COUNT(*) FROM tbl_ChangeRequests R WHERE R.ChangeRequestStatusID IN (1, 2, 4, 5, 7) AND R.QueueID IN (SELECT QueueID FROM tbl_QueueWatchers WHERE Email = @Email)) AS [Team Watch List],
		(SELECT COUNT(*) FROM tbl_ChangeRequests R WHERE R.ChangeRequestStatusID IN (1, 2, 4, 5, 7) AND (R.Email = @Email OR R.ReqEmail = @Email)) AS [All Personal],
		(SELECT COUNT(*) FROM tbl_ChangeRequests R WHERE R.ChangeRequestStatusID IN (1, 2, 4, 5, 7) AND (R.Email = @Email OR R.ReqEmail = @Email) AND R.ChangeRequestID IN (SELECT W.ChangeRequestID FROM tbl_ChangeRequestWatchers W WHERE W.Email = @Email)) AS [Personal Watch List]
	SELECT @NumRec = COUNT(*) FROM tbl_ChangeRequests WHERE ChangeRequestStatusID IN (1, 2, 4, 5, 7)
		AND (ISNULL(@ReqQueueID, 0) = 0 OR QueueID = @ReqQueueID)
END
GO

-- The dashboard's task counters, one row: open tasks, the user's (by e-mail), of watched calls, of the team's queues, logged by the user.
CREATE PROCEDURE [dbo].[sp_Get_Dashboard_Task_Count_Summary]
	@ReqPageMode int = NULL,
	@ReqUserID int = NULL,
	@ReqUserEmail nvarchar(4000) = NULL
AS
BEGIN
	SET NOCOUNT ON
	DECLARE @Email nvarchar(255)
	SELECT @Email = ISNULL(@ReqUserEmail, Email) FROM tbl_Users WHERE UserID = @ReqUserID
	SELECT (SELECT COUNT(*) FROM tbl_Actions T WHERE T.ActionStatusID NOT IN (1, 6, 7, 8)) AS [All Open Tasks],
		(SELECT COUNT(*) FROM tbl_Actions T WHERE T.ActionStatusID NOT IN (1, 6, 7, 8) AND T.AssignedToEmail = @Email) AS [Assigned To Me],
		(SELECT COUNT(*) FROM tbl_Actions T WHERE T.ActionStatusID NOT IN (1, 6, 7, 8) AND T.CallID IN (SELECT CallID FROM tbl_CallWatchers WHERE Email = @Email)) AS [Watch List],
		(SELECT COUNT(*) FROM tbl_Actions T WHERE T.ActionStatusID NOT IN (1, 6, 7, 8) AND T.CallID IN (SELECT CallID FROM tbl_Calls WHERE QueueID IN (SELECT QueueID FROM tbl_QueueUsers WHERE UserID = @ReqUserID))) AS [My Team],
		(SELECT COUNT(*) FROM tbl_Actions T WHERE T.ActionStatusID NOT IN (1, 6, 7, 8) AND T.CallID IN (SELECT CallID FROM tbl_Calls WHERE QueueID IN (SELECT QueueID FROM tbl_QueueWatchers WHERE Email = @Email))) AS [Team Watch List],
		(SELECT COUNT(*) FROM tbl_Actions T WHERE T.ActionStatusID NOT IN (1, 6, 7, 8) AND T.HDUserID = @ReqUserID) AS [All Personal],
		(SELECT COUNT(*) FROM tbl_Actions T WHERE T.ActionStatusID NOT IN (1, 6, 7, 8) AND T.HDUserID = @ReqUserID AND T.CallID IN (SELECT CallID FROM tbl_CallWatchers WHERE Email = @Email)) AS [Personal Watch List]
END
GO

-- Open records of a queue counted per assignee (label, value) for the dashboard charts.
CREATE PROCEDURE [dbo].[sp_Chart_GetCurrentAssignee_By_Queue]
	@QueueID int = NULL,
	@RecordTypeID int = NULL
AS
BEGIN
	SET NOCOUNT ON
	IF ISNULL(@RecordTypeID, 1) = 4
		SELECT ISNULL(U.FirstName + ' ' + U.LastName, 'Unassigned') AS Label, COUNT(R.ProblemID) AS Value FROM tbl_Problems R LEFT OUTER JOIN tbl_Users U ON U.UserID = R.UserID
		WHERE R.QueueID = @QueueID AND R.ProblemStatusID IN (1, 2, 4, 5, 7) GROUP BY U.FirstName, U.LastName ORDER BY U.FirstName, U.LastName
	ELSE IF @RecordTypeID = 8
		SELECT ISNULL(U.FirstName + ' ' + U.LastName, 'Unassigned') AS Label, COUNT(R.ChangeRequestID) AS Value FROM tbl_ChangeRequests R LEFT OUTER JOIN tbl_Users U ON U.UserID = R.UserID
		WHERE R.QueueID = @QueueID AND R.ChangeRequestStatusID IN (1, 2, 4, 5, 7) GROUP BY U.FirstName, U.LastName ORDER BY U.FirstName, U.LastName
	ELSE
		SELECT ISNULL(U.FirstName + ' ' + U.LastName, 'Unassigned') AS Label, COUNT(R.CallID) AS Value FROM tbl_Calls R LEFT OUTER JOIN tbl_Users U ON U.UserID = R.UserID
		WHERE R.QueueID = @QueueID AND R.CallStatusID IN (1, 2, 4, 5, 7) GROUP BY U.FirstName, U.LastName ORDER BY U.FirstName, U.LastName
END
GO

-- Calls of a queue logged, updated and closed per day between two dates (@DateType 1 per month, else per day).
CREATE PROCEDURE [dbo].[sp_Chart_RecordHistoryCount]
	@QueueID int = NULL,
	@RecordTypeID int = NULL,
	@DateType int = NULL,
	@StartDate nvarchar(4000) = NULL,
	@EndDate nvarchar(4000) = NULL
AS
BEGIN
	SET NOCOUNT ON
	SELECT 1 AS RecordTypeID, TheDate, SUM(NewCalls) AS NewCalls, SUM(UpdatedCalls) AS UpdatedCalls, SUM(ClosedCalls) AS ClosedCalls FROM (
		SELECT CASE WHEN @DateType = 1 THEN CONVERT(varchar(7), DateEntered, 120) ELSE CONVERT(varchar(10), DateEntered, 120) END AS TheDate, 1 AS NewCalls, 0 AS UpdatedCalls, 0 AS ClosedCalls
		FROM tbl_Calls WHERE (ISNULL(@QueueID, 0) = 0 OR QueueID = @QueueID) AND DateEntered >= CAST(@StartDate AS datetime) AND DateEntered < DATEADD(day, 1, CAST(@EndDate AS datetime))
		UNION ALL
		SELECT CASE WHEN @DateType = 1 THEN CONVERT(varchar(7), LastUpdated, 120) ELSE CONVERT(varchar(10), LastUpdated, 120) END, 0, 1, 0
		FROM tbl_Calls WHERE (ISNULL(@QueueID, 0) = 0 OR QueueID = @QueueID) AND LastUpdated >= CAST(@StartDate AS datetime) AND LastUpdated < DATEADD(day, 1, CAST(@EndDate AS datetime))
		UNION ALL
		SELECT CASE WHEN @DateType = 1 THEN CONVERT(varchar(7), Closed, 120) ELSE CONVERT(varchar(10), Closed, 120) END, 0, 0, 1
		FROM tbl_Calls WHERE (ISNULL(@QueueID, 0) = 0 OR QueueID = @QueueID) AND Closed >= CAST(@StartDate AS datetime) AND Closed < DATEADD(day, 1, CAST(@EndDate AS datetime))
	) AS History GROUP BY TheDate ORDER BY TheDate
END
GO

-- Addresses for one page; @ReqCriteria (WHERE ...) picks the parent record.
CREATE PROCEDURE [dbo].[sp_Get_Addresses_By_Page]
	@ReqCriteria nvarchar(4000) = NULL,
	@SortBy int = NULL,
	@SortOrder int = NULL,
	@CurrentPage int = NULL,
	@PageSize int = NULL,
	@TotalRecords int = NULL OUTPUT
AS
BEGIN
	SET NOCOUNT ON
	DECLARE @SQL nvarchar(max)
	DECLARE @Params nvarchar(max)
	DECLARE @Total int
	SET @Params = N'@ReqCriteria nvarchar(4000), @SortBy int, @SortOrder int, @CurrentPage int, @PageSize int, @Total int OUTPUT'
	SET @SQL = N'SELECT @Total = COUNT(*) FROM tbl_VCRMAddresses' + N' ' + ISNULL(@ReqCriteria, N'')
	EXEC sp_executesql @SQL, @Params, @ReqCriteria, @SortBy, @SortOrder, @CurrentPage, @PageSize, @Total = @Total OUTPUT
	SET @TotalRecords = @Total
	SET @SQL = N'SELECT * FROM (SELECT ROW_NUMBER() OVER (ORDER BY CASE WHEN @SortBy = 1 AND @SortOrder = 0 THEN AddressNumber END, CASE WHEN @SortBy = 1 AND @SortOrder <> 0 THEN AddressNumber END DESC, CASE WHEN @SortBy = 2 AND @SortOrder = 0 THEN AddressName END, CASE WHEN @SortBy = 2 AND @SortOrder <> 0 THEN AddressName END DESC, CASE WHEN @SortBy = 3 AND @SortOrder = 0 THEN Address1 END, CASE WHEN @SortBy = 3 AND @SortOrder <> 0 THEN Address1 END DESC, CASE WHEN @SortBy = 4 AND @SortOrder = 0 THEN Telephone1 END, CASE WHEN @SortBy = 4 AND @SortOrder <> 0 THEN Telephone1 END DESC, CASE WHEN @SortBy = 5 AND @SortOrder = 0 THEN EmailAddress1 END, CASE WHEN @SortBy = 5 AND @SortOrder <> 0 THEN EmailAddress1 END DESC, CASE WHEN @SortOrder <> 0 THEN AddressNumber END DESC, AddressNumber) AS RowNum, AddressID, ParentID, ParentTypeID, AddressNumber, AddressName, AddressTypeID, Address1, City, EmailAddress1, Telephone1, IsPrivate FROM tbl_VCRMAddresses' + N' ' + ISNULL(@ReqCriteria, N'') + N') AS PagedRows WHERE PagedRows.RowNum > (@CurrentPage - 1) * @PageSize AND PagedRows.RowNum <= @CurrentPage * @PageSize ORDER BY PagedRows.RowNum'
	EXEC sp_executesql @SQL, @Params, @ReqCriteria, @SortBy, @SortOrder, @CurrentPage, @PageSize, @Total = @Total OUTPUT
END
GO

-- CRM contacts for one page with their primary organisation and address; @ReqCriteria (WHERE ...) is the search.
CREATE PROCEDURE [dbo].[sp_Get_Contacts_By_Page]
	@UserID int = NULL,
	@Search bit = NULL,
	@AllowDistGroup bit = NULL,
	@ReqCriteria nvarchar(4000) = NULL,
	@SortBy int = NULL,
	@SortOrder int = NULL,
	@CurrentPage int = NULL,
	@PageSize int = NULL,
	@TotalRecords int = NULL OUTPUT
AS
BEGIN
	SET NOCOUNT ON
	DECLARE @SQL nvarchar(max)
	DECLARE @Params nvarchar(max)
	DECLARE @Total int
	SET @Params = N'@UserID int, @Search bit, @AllowDistGroup bit, @ReqCriteria nvarchar(4000), @SortBy int, @SortOrder int, @CurrentPage int, @PageSize int, @Total int OUTPUT'
	SET @SQL = N'SELECT @Total = COUNT(*) FROM tbl_VCRMContact LEFT OUTER JOIN tbl_VCRMContactOrganization ON tbl_VCRMContactOrganization.ContactID = tbl_VCRMContact.ContactID AND tbl_VCRMContactOrganization.IsPrimaryOrganization = 1 LEFT OUTER JOIN tbl_VCRMOrganization ON tbl_VCRMOrganization.OrganizationID = tbl_VCRMContactOrganization.OrganizationID LEFT OUTER JOIN tbl_VCRMAddresses ON tbl_VCRMAddresses.ParentID = tbl_VCRMContact.ContactID AND tbl_VCRMAddresses.AddressNumber = 1' + N' ' + ISNULL(@ReqCriteria, N'')
	EXEC sp_executesql @SQL, @Params, @UserID, @Search, @AllowDistGroup, @ReqCriteria, @SortBy, @SortOrder, @CurrentPage, @PageSize, @Total = @Total OUTPUT
	SET @TotalRecords = @Total
	SET @SQL = N'SELECT * FROM (SELECT ROW_NUMBER() OVER (ORDER BY CASE WHEN @SortBy = 1 AND @SortOrder = 0 THEN tbl_VCRMContact.LastName END, CASE WHEN @SortBy = 1 AND @SortOrder <> 0 THEN tbl_VCRMContact.LastName END DESC, CASE WHEN @SortBy = 2 AND @SortOrder = 0 THEN tbl_VCRMContact.FirstName END, CASE WHEN @SortBy = 2 AND @SortOrder <> 0 THEN tbl_VCRMContact.FirstName END DESC, CASE WHEN @SortBy = 3 AND @SortOrder = 0 THEN tbl_VCRMOrganization.Name1 END, CASE WHEN @SortBy = 3 AND @SortOrder <> 0 THEN tbl_VCRMOrganization.Name1 END DESC, CASE WHEN @SortBy = 4 AND @SortOrder = 0 THEN tbl_VCRMAddresses.Telephone1 END, CASE WHEN @SortBy = 4 AND @SortOrder <> 0 THEN tbl_VCRMAddresses.Telephone1 END DESC, CASE WHEN @SortBy = 5 AND @SortOrder = 0 THEN tbl_VCRMAddresses.EmailAddress1 END, CASE WHEN @SortBy = 5 AND @SortOrder <> 0 THEN tbl_VCRMAddresses.EmailAddress1 END DESC, CASE WHEN @SortOrder <> 0 THEN tbl_VCRMContact.LastName END DESC, tbl_VCRMContact.LastName) AS RowNum, tbl_VCRMContact.ContactID, tbl_VCRMContact.FirstName + '' '' + tbl_VCRMContact.LastName AS FullName, tbl_VCRMContact.RecordLockedBy, tbl_VCRMContact.ToBeDeleted, (SELECT L.FirstName FROM tbl_Users L WHERE L.UserID = tbl_VCRMContact.RecordLockedBy) AS LOCKFN, (SELECT L.LastName FROM tbl_Users L WHERE L.UserID = tbl_VCRMContact.RecordLockedBy) AS LOCKLN, tbl_VCRMContactOrganization.OrganizationID, tbl_VCRMOrganization.Name1 AS PName1, tbl_VCRMOrganization.Name1, tbl_VCRMAddresses.AddressNumber, tbl_VCRMAddresses.EmailAddress1, tbl_VCRMAddresses.Telephone1, -1 AS DistributionGroupID, (SELECT COUNT(*) FROM tbl_VCRMNotes N WHERE N.ParentID = tbl_VCRMContact.ContactID) AS NoteCount, (SELECT COUNT(*) FROM tbl_VCRMCorrespondence X WHERE X.ContactID = tbl_VCRMContact.ContactID AND X.ActionID = 1) AS UnreadEmail FROM tbl_VCRMContact LEFT OUTER JOIN tbl_VCRMContactOrganization ON tbl_VCRMContactOrganization.ContactID = tbl_VCRMContact.ContactID AND tbl_VCRMContactOrganization.IsPrimaryOrganization = 1 LEFT OUTER JOIN tbl_VCRMOrganization ON tbl_VCRMOrganization.OrganizationID = tbl_VCRMContactOrganization.OrganizationID LEFT OUTER JOIN tbl_VCRMAddresses ON tbl_VCRMAddresses.ParentID = tbl_VCRMContact.ContactID AND tbl_VCRMAddresses.AddressNumber = 1' + N' ' + ISNULL(@ReqCriteria, N'') + N') AS PagedRows WHERE PagedRows.RowNum > (@CurrentPage - 1) * @PageSize AND PagedRows.RowNum <= @CurrentPage * @PageSize ORDER BY PagedRows.RowNum'
	EXEC sp_executesql @SQL, @Params, @UserID, @Search, @AllowDistGroup, @ReqCriteria, @SortBy, @SortOrder, @CurrentPage, @PageSize, @Total = @Total OUTPUT
END
GO

-- CRM organisations for one page with their first address and primary contact; @ReqCriteria (WHERE ...) is the search.
CREATE PROCEDURE [dbo].[sp_Get_ManagedOrganizations_By_Page]
	@ReqCriteria nvarchar(4000) = NULL,
	@UserID int = NULL,
	@SortBy int = NULL,
	@SortOrder int = NULL,
	@CurrentPage int = NULL,
	@PageSize int = NULL,
	@TotalRecords int = NULL OUTPUT
AS
BEGIN
	SET NOCOUNT ON
	DECLARE @SQL nvarchar(max)
	DECLARE @Params nvarchar(max)
	DECLARE @Total int
	SET @Params = N'@ReqCriteria nvarchar(4000), @UserID int, @SortBy int, @SortOrder int, @CurrentPage int, @PageSize int, @Total int OUTPUT'
	SET @SQL = N'SELECT @Total = COUNT(*) FROM tbl_VCRMOrganization LEFT OUTER JOIN tbl_Users L ON L.UserID = tbl_VCRMOrganization.RecordLockedBy LEFT OUTER JOIN tbl_VCRMAddresses ON tbl_VCRMAddresses.ParentID = tbl_VCRMOrganization.OrganizationID AND tbl_VCRMAddresses.AddressNumber = 1' + N' ' + ISNULL(@ReqCriteria, N'')
	EXEC sp_executesql @SQL, @Params, @ReqCriteria, @UserID, @SortBy, @SortOrder, @CurrentPage, @PageSize, @Total = @Total OUTPUT
	SET @TotalRecords = @Total
	SET @SQL = N'SELECT * FROM (SELECT ROW_NUMBER() OVER (ORDER BY CASE WHEN @SortBy = 1 AND @SortOrder = 0 THEN tbl_VCRMOrganization.Name1 END, CASE WHEN @SortBy = 1 AND @SortOrder <> 0 THEN tbl_VCRMOrganization.Name1 END DESC, CASE WHEN @SortBy = 2 AND @SortOrder = 0 THEN tbl_VCRMAddresses.Telephone1 END, CASE WHEN @SortBy = 2 AND @SortOrder <> 0 THEN tbl_VCRMAddresses.Telephone1 END DESC, CASE WHEN @SortBy = 3 AND @SortOrder = 0 THEN tbl_VCRMAddresses.EmailAddress1 END, CASE WHEN @SortBy = 3 AND @SortOrder <> 0 THEN tbl_VCRMAddresses.EmailAddress1 END DESC, CASE WHEN @SortOrder <> 0 THEN tbl_VCRMOrganization.Name1 END DESC, tbl_VCRMOrganization.Name1) AS RowNum, tbl_VCRMOrganization.OrganizationID, tbl_VCRMOrganization.Name1, tbl_VCRMOrganization.RecordLockedBy, tbl_VCRMOrganization.ToBeDeleted, L.FirstName AS LOCKFN, L.LastName AS LOCKLN, tbl_VCRMOrganization.PrimaryContactID, (SELECT PC.FirstName + '' '' + PC.LastName FROM tbl_VCRMContact PC WHERE PC.ContactID = tbl_VCRMOrganization.PrimaryContactID) AS PrimaryContact, tbl_VCRMAddresses.AddressNumber, tbl_VCRMAddresses.EmailAddress1, tbl_VCRMAddresses.Telephone1, tbl_VCRMAddresses.Fax1, tbl_VCRMAddresses.IsPrivate, tbl_VCRMAddresses.WebsiteURL AS WebSiteURL, (SELECT COUNT(*) FROM tbl_VCRMNotes N WHERE N.ParentID = tbl_VCRMOrganization.OrganizationID) AS NoteCount, (SELECT COUNT(*) FROM tbl_VCRMCorrespondence X WHERE X.OrganizationID = tbl_VCRMOrganization.OrganizationID AND X.ActionID = 1) AS UnreadEmail FROM tbl_VCRMOrganization LEFT OUTER JOIN tbl_Users L ON L.UserID = tbl_VCRMOrganization.RecordLockedBy LEFT OUTER JOIN tbl_VCRMAddresses ON tbl_VCRMAddresses.ParentID = tbl_VCRMOrganization.OrganizationID AND tbl_VCRMAddresses.AddressNumber = 1' + N' ' + ISNULL(@ReqCriteria, N'') + N') AS PagedRows WHERE PagedRows.RowNum > (@CurrentPage - 1) * @PageSize AND PagedRows.RowNum <= @CurrentPage * @PageSize ORDER BY PagedRows.RowNum'
	EXEC sp_executesql @SQL, @Params, @ReqCriteria, @UserID, @SortBy, @SortOrder, @CurrentPage, @PageSize, @Total = @Total OUTPUT
END
GO

-- CRM notes for one page; @ReqCriteria (WHERE ...) picks the parent record.
CREATE PROCEDURE [dbo].[sp_Get_Notes_By_Page]
	@ReqCriteria nvarchar(4000) = NULL,
	@SortBy int = NULL,
	@SortOrder int = NULL,
	@CurrentPage int = NULL,
	@PageSize int = NULL,
	@TotalRecords int = NULL OUTPUT
AS
BEGIN
	SET NOCOUNT ON
	DECLARE @SQL nvarchar(max)
	DECLARE @Params nvarchar(max)
	DECLARE @Total int
	SET @Params = N'@ReqCriteria nvarchar(4000), @SortBy int, @SortOrder int, @CurrentPage int, @PageSize int, @Total int OUTPUT'
	SET @SQL = N'SELECT @Total = COUNT(*) FROM tbl_VCRMNotes' + N' ' + ISNULL(@ReqCriteria, N'')
	EXEC sp_executesql @SQL, @Params, @ReqCriteria, @SortBy, @SortOrder, @CurrentPage, @PageSize, @Total = @Total OUTPUT
	SET @TotalRecords = @Total
	SET @SQL = N'SELECT * FROM (SELECT ROW_NUMBER() OVER (ORDER BY CASE WHEN @SortBy = 1 AND @SortOrder = 0 THEN Subject END, CASE WHEN @SortBy = 1 AND @SortOrder <> 0 THEN Subject END DESC, CASE WHEN @SortBy = 2 AND @SortOrder = 0 THEN DateEntered END, CASE WHEN @SortBy = 2 AND @SortOrder <> 0 THEN DateEntered END DESC, CASE WHEN @SortBy = 3 AND @SortOrder = 0 THEN LastUpdated END, CASE WHEN @SortBy = 3 AND @SortOrder <> 0 THEN LastUpdated END DESC, CASE WHEN @SortOrder <> 0 THEN DateEntered END DESC, DateEntered) AS RowNum, NoteID, ParentID, ParentTypeID, Subject, DateEntered, LastUpdated FROM tbl_VCRMNotes' + N' ' + ISNULL(@ReqCriteria, N'') + N') AS PagedRows WHERE PagedRows.RowNum > (@CurrentPage - 1) * @PageSize AND PagedRows.RowNum <= @CurrentPage * @PageSize ORDER BY PagedRows.RowNum'
	EXEC sp_executesql @SQL, @Params, @ReqCriteria, @SortBy, @SortOrder, @CurrentPage, @PageSize, @Total = @Total OUTPUT
END
GO

-- Forms for one page; @ReqCriteria (WHERE ...) is the search.
CREATE PROCEDURE [dbo].[sp_Get_Forms_By_Page]
	@ReqCriteria nvarchar(4000) = NULL,
	@SortBy int = NULL,
	@SortOrder int = NULL,
	@CurrentPage int = NULL,
	@PageSize int = NULL,
	@TotalRecords int = NULL OUTPUT
AS
BEGIN
	SET NOCOUNT ON
	DECLARE @SQL nvarchar(max)
	DECLARE @Params nvarchar(max)
	DECLARE @Total int
	SET @Params = N'@ReqCriteria nvarchar(4000), @SortBy int, @SortOrder int, @CurrentPage int, @PageSize int, @Total int OUTPUT'
	SET @SQL = N'SELECT @Total = COUNT(*) FROM tbl_VFCTForms' + N' ' + ISNULL(@ReqCriteria, N'')
	EXEC sp_executesql @SQL, @Params, @ReqCriteria, @SortBy, @SortOrder, @CurrentPage, @PageSize, @Total = @Total OUTPUT
	SET @TotalRecords = @Total
	SET @SQL = N'SELECT * FROM (SELECT ROW_NUMBER() OVER (ORDER BY CASE WHEN @SortBy = 1 AND @SortOrder = 0 THEN FormName END, CASE WHEN @SortBy = 1 AND @SortOrder <> 0 THEN FormName END DESC, CASE WHEN @SortBy = 2 AND @SortOrder = 0 THEN DateEntered END, CASE WHEN @SortBy = 2 AND @SortOrder <> 0 THEN DateEntered END DESC, CASE WHEN @SortBy = 3 AND @SortOrder = 0 THEN LastUpdated END, CASE WHEN @SortBy = 3 AND @SortOrder <> 0 THEN LastUpdated END DESC, CASE WHEN @SortOrder <> 0 THEN FormName END DESC, FormName) AS RowNum, FormID, FormName, FormDescription, Publish, DateEntered, LastUpdated FROM tbl_VFCTForms' + N' ' + ISNULL(@ReqCriteria, N'') + N') AS PagedRows WHERE PagedRows.RowNum > (@CurrentPage - 1) * @PageSize AND PagedRows.RowNum <= @CurrentPage * @PageSize ORDER BY PagedRows.RowNum'
	EXEC sp_executesql @SQL, @Params, @ReqCriteria, @SortBy, @SortOrder, @CurrentPage, @PageSize, @Total = @Total OUTPUT
END
GO

-- CRM functions (events) for one page with their venue; @ReqCriteria (WHERE ...) is the search.
CREATE PROCEDURE [dbo].[sp_Get_Functions_By_Page]
	@ReqCriteria nvarchar(4000) = NULL,
	@SortBy int = NULL,
	@SortOrder int = NULL,
	@CurrentPage int = NULL,
	@PageSize int = NULL,
	@TotalRecords int = NULL OUTPUT
AS
BEGIN
	SET NOCOUNT ON
	DECLARE @SQL nvarchar(max)
	DECLARE @Params nvarchar(max)
	DECLARE @Total int
	SET @Params = N'@ReqCriteria nvarchar(4000), @SortBy int, @SortOrder int, @CurrentPage int, @PageSize int, @Total int OUTPUT'
	SET @SQL = N'SELECT @Total = COUNT(*) FROM tbl_VCRMFunction LEFT OUTER JOIN tbl_VCRMVenue ON tbl_VCRMVenue.VenueID = tbl_VCRMFunction.VenueID LEFT OUTER JOIN tbl_VCRMAddresses ON tbl_VCRMAddresses.ParentTypeID = 3 AND tbl_VCRMAddresses.ParentID = tbl_VCRMVenue.VenueID' + N' ' + ISNULL(@ReqCriteria, N'')
	EXEC sp_executesql @SQL, @Params, @ReqCriteria, @SortBy, @SortOrder, @CurrentPage, @PageSize, @Total = @Total OUTPUT
	SET @TotalRecords = @Total
	SET @SQL = N'SELECT * FROM (SELECT ROW_NUMBER() OVER (ORDER BY CASE WHEN @SortBy = 1 AND @SortOrder = 0 THEN tbl_VCRMFunction.FunctionName END, CASE WHEN @SortBy = 1 AND @SortOrder <> 0 THEN tbl_VCRMFunction.FunctionName END DESC, CASE WHEN @SortBy = 2 AND @SortOrder = 0 THEN tbl_VCRMFunction.FunctionDate END, CASE WHEN @SortBy = 2 AND @SortOrder <> 0 THEN tbl_VCRMFunction.FunctionDate END DESC, CASE WHEN @SortBy = 3 AND @SortOrder = 0 THEN tbl_VCRMVenue.VenueName1 END, CASE WHEN @SortBy = 3 AND @SortOrder <> 0 THEN tbl_VCRMVenue.VenueName1 END DESC, CASE WHEN @SortOrder <> 0 THEN tbl_VCRMFunction.FunctionDate END DESC, tbl_VCRMFunction.FunctionDate) AS RowNum, tbl_VCRMFunction.FunctionID, tbl_VCRMFunction.FunctionName, tbl_VCRMFunction.FunctionDate, tbl_VCRMFunction.ToBeDeleted, tbl_VCRMFunction.DateEntered, tbl_VCRMFunction.LastUpdated, tbl_VCRMVenue.VenueName1 AS VenueName FROM tbl_VCRMFunction LEFT OUTER JOIN tbl_VCRMVenue ON tbl_VCRMVenue.VenueID = tbl_VCRMFunction.VenueID LEFT OUTER JOIN tbl_VCRMAddresses ON tbl_VCRMAddresses.ParentTypeID = 3 AND tbl_VCRMAddresses.ParentID = tbl_VCRMVenue.VenueID' + N' ' + ISNULL(@ReqCriteria, N'') + N') AS PagedRows WHERE PagedRows.RowNum > (@CurrentPage - 1) * @PageSize AND PagedRows.RowNum <= @CurrentPage * @PageSize ORDER BY PagedRows.RowNum'
	EXEC sp_executesql @SQL, @Params, @ReqCriteria, @SortBy, @SortOrder, @CurrentPage, @PageSize, @Total = @Total OUTPUT
END
GO

-- CRM venues for one page; @ReqCriteria (WHERE ...) is the search.
CREATE PROCEDURE [dbo].[sp_Get_Venues_By_Page]
	@ReqCriteria nvarchar(4000) = NULL,
	@SortBy int = NULL,
	@SortOrder int = NULL,
	@CurrentPage int = NULL,
	@PageSize int = NULL,
	@TotalRecords int = NULL OUTPUT
AS
BEGIN
	SET NOCOUNT ON
	DECLARE @SQL nvarchar(max)
	DECLARE @Params nvarchar(max)
	DECLARE @Total int
	SET @Params = N'@ReqCriteria nvarchar(4000), @SortBy int, @SortOrder int, @CurrentPage int, @PageSize int, @Total int OUTPUT'
	SET @SQL = N'SELECT @Total = COUNT(*) FROM tbl_VCRMVenue' + N' ' + ISNULL(@ReqCriteria, N'')
	EXEC sp_executesql @SQL, @Params, @ReqCriteria, @SortBy, @SortOrder, @CurrentPage, @PageSize, @Total = @Total OUTPUT
	SET @TotalRecords = @Total
	SET @SQL = N'SELECT * FROM (SELECT ROW_NUMBER() OVER (ORDER BY CASE WHEN @SortBy = 1 AND @SortOrder = 0 THEN VenueName1 END, CASE WHEN @SortBy = 1 AND @SortOrder <> 0 THEN VenueName1 END DESC, CASE WHEN @SortBy = 2 AND @SortOrder = 0 THEN VenueLocation1 END, CASE WHEN @SortBy = 2 AND @SortOrder <> 0 THEN VenueLocation1 END DESC, CASE WHEN @SortBy = 3 AND @SortOrder = 0 THEN LastUpdated END, CASE WHEN @SortBy = 3 AND @SortOrder <> 0 THEN LastUpdated END DESC, CASE WHEN @SortOrder <> 0 THEN VenueName1 END DESC, VenueName1) AS RowNum, VenueID, VenueName1, VenueName2, VenueLocation1, LastUpdated FROM tbl_VCRMVenue' + N' ' + ISNULL(@ReqCriteria, N'') + N') AS PagedRows WHERE PagedRows.RowNum > (@CurrentPage - 1) * @PageSize AND PagedRows.RowNum <= @CurrentPage * @PageSize ORDER BY PagedRows.RowNum'
	EXEC sp_executesql @SQL, @Params, @ReqCriteria, @SortBy, @SortOrder, @CurrentPage, @PageSize, @Total = @Total OUTPUT
END
GO

-- CRM contracts for one page; @StatusIDs lists the statuses shown, @ReqCriteria (WHERE ...) is the search.
CREATE PROCEDURE [dbo].[sp_Get_Contracts_By_Page]
	@StatusIDs varchar(4000) = NULL,
	@UserID int = NULL,
	@ReqCriteria nvarchar(4000) = NULL,
	@SortBy int = NULL,
	@SortOrder int = NULL,
	@CurrentPage int = NULL,
	@PageSize int = NULL,
	@TotalRecords int = NULL OUTPUT
AS
BEGIN
	SET NOCOUNT ON
	DECLARE @SQL nvarchar(max)
	DECLARE @Params nvarchar(max)
	DECLARE @Total int
	SET @Params = N'@StatusIDs varchar(4000), @UserID int, @ReqCriteria nvarchar(4000), @SortBy int, @SortOrder int, @CurrentPage int, @PageSize int, @Total int OUTPUT'
	SET @SQL = N'SELECT @Total = COUNT(*) FROM tbl_VCRMContracts LEFT OUTER JOIN tbl_VCRMContractStatus ON tbl_VCRMContractStatus.ContractStatusID = tbl_VCRMContracts.ContractStatusID' + N' ' + ISNULL(@ReqCriteria, N'')
	EXEC sp_executesql @SQL, @Params, @StatusIDs, @UserID, @ReqCriteria, @SortBy, @SortOrder, @CurrentPage, @PageSize, @Total = @Total OUTPUT
	SET @TotalRecords = @Total
	SET @SQL = N'SELECT * FROM (SELECT ROW_NUMBER() OVER (ORDER BY CASE WHEN @SortBy = 1 AND @SortOrder = 0 THEN tbl_VCRMContracts.ContractNum END, CASE WHEN @SortBy = 1 AND @SortOrder <> 0 THEN tbl_VCRMContracts.ContractNum END DESC, CASE WHEN @SortBy = 2 AND @SortOrder = 0 THEN tbl_VCRMContracts.ContractTitle END, CASE WHEN @SortBy = 2 AND @SortOrder <> 0 THEN tbl_VCRMContracts.ContractTitle END DESC, CASE WHEN @SortBy = 3 AND @SortOrder = 0 THEN tbl_VCRMContractStatus.ContractStatus END, CASE WHEN @SortBy = 3 AND @SortOrder <> 0 THEN tbl_VCRMContractStatus.ContractStatus END DESC, CASE WHEN @SortBy = 4 AND @SortOrder = 0 THEN tbl_VCRMContracts.StartDate END, CASE WHEN @SortBy = 4 AND @SortOrder <> 0 THEN tbl_VCRMContracts.StartDate END DESC, CASE WHEN @SortBy = 5 AND @SortOrder = 0 THEN tbl_VCRMContracts.EndDate END, CASE WHEN @SortBy = 5 AND @SortOrder <> 0 THEN tbl_VCRMContracts.EndDate END DESC, CASE WHEN @SortOrder <> 0 THEN tbl_VCRMContracts.ContractNum END DESC, tbl_VCRMContracts.ContractNum) AS RowNum, tbl_VCRMContracts.ContractID, tbl_VCRMContracts.ContractNum, tbl_VCRMContracts.ContractTitle, tbl_VCRMContractStatus.ContractStatus, tbl_VCRMContracts.StartDate, tbl_VCRMContracts.EndDate, tbl_VCRMContracts.LastUpdated FROM tbl_VCRMContracts LEFT OUTER JOIN tbl_VCRMContractStatus ON tbl_VCRMContractStatus.ContractStatusID = tbl_VCRMContracts.ContractStatusID' + N' ' + ISNULL(@ReqCriteria, N'') + N') AS PagedRows WHERE PagedRows.RowNum > (@CurrentPage - 1) * @PageSize AND PagedRows.RowNum <= @CurrentPage * @PageSize ORDER BY PagedRows.RowNum'
	EXEC sp_executesql @SQL, @Params, @StatusIDs, @UserID, @ReqCriteria, @SortBy, @SortOrder, @CurrentPage, @PageSize, @Total = @Total OUTPUT
END
GO

-- Transactions of a contract for one page; @ReqCriteria (WHERE ...) picks the contract.
CREATE PROCEDURE [dbo].[sp_Get_ContractFinancials_By_Page]
	@ReqCriteria nvarchar(4000) = NULL,
	@SortBy int = NULL,
	@SortOrder int = NULL,
	@CurrentPage int = NULL,
	@PageSize int = NULL,
	@TotalRecords int = NULL OUTPUT
AS
BEGIN
	SET NOCOUNT ON
	DECLARE @SQL nvarchar(max)
	DECLARE @Params nvarchar(max)
	DECLARE @Total int
	SET @Params = N'@ReqCriteria nvarchar(4000), @SortBy int, @SortOrder int, @CurrentPage int, @PageSize int, @Total int OUTPUT'
	SET @SQL = N'SELECT @Total = COUNT(*) FROM tbl_VCRMContractFinancials' + N' ' + ISNULL(@ReqCriteria, N'')
	EXEC sp_executesql @SQL, @Params, @ReqCriteria, @SortBy, @SortOrder, @CurrentPage, @PageSize, @Total = @Total OUTPUT
	SET @TotalRecords = @Total
	SET @SQL = N'SELECT * FROM (SELECT ROW_NUMBER() OVER (ORDER BY CASE WHEN @SortBy = 1 AND @SortOrder = 0 THEN TransactionDate END, CASE WHEN @SortBy = 1 AND @SortOrder <> 0 THEN TransactionDate END DESC, CASE WHEN @SortBy = 2 AND @SortOrder = 0 THEN TransactionName END, CASE WHEN @SortBy = 2 AND @SortOrder <> 0 THEN TransactionName END DESC, CASE WHEN @SortBy = 3 AND @SortOrder = 0 THEN AccountCode END, CASE WHEN @SortBy = 3 AND @SortOrder <> 0 THEN AccountCode END DESC, CASE WHEN @SortBy = 4 AND @SortOrder = 0 THEN Debit END, CASE WHEN @SortBy = 4 AND @SortOrder <> 0 THEN Debit END DESC, CASE WHEN @SortBy = 5 AND @SortOrder = 0 THEN Credit END, CASE WHEN @SortBy = 5 AND @SortOrder <> 0 THEN Credit END DESC, CASE WHEN @SortOrder <> 0 THEN TransactionDate END DESC, TransactionDate) AS RowNum, TransactionID, ContractID, TransactionDate, TransactionName, AccountCode, Debit, Credit FROM tbl_VCRMContractFinancials' + N' ' + ISNULL(@ReqCriteria, N'') + N') AS PagedRows WHERE PagedRows.RowNum > (@CurrentPage - 1) * @PageSize AND PagedRows.RowNum <= @CurrentPage * @PageSize ORDER BY PagedRows.RowNum'
	EXEC sp_executesql @SQL, @Params, @ReqCriteria, @SortBy, @SortOrder, @CurrentPage, @PageSize, @Total = @Total OUTPUT
END
GO

-- CRM correspondence for one page with contact and organisation names; @ReqCriteria (WHERE ...) is the search.
CREATE PROCEDURE [dbo].[sp_Get_Correspondences_By_Page]
	@ReqCriteria nvarchar(4000) = NULL,
	@UserID int = NULL,
	@SortBy int = NULL,
	@SortOrder int = NULL,
	@CurrentPage int = NULL,
	@PageSize int = NULL,
	@TotalRecords int = NULL OUTPUT
AS
BEGIN
	SET NOCOUNT ON
	DECLARE @SQL nvarchar(max)
	DECLARE @Params nvarchar(max)
	DECLARE @Total int
	SET @Params = N'@ReqCriteria nvarchar(4000), @UserID int, @SortBy int, @SortOrder int, @CurrentPage int, @PageSize int, @Total int OUTPUT'
	SET @SQL = N'SELECT @Total = COUNT(*) FROM tbl_VCRMCorrespondence LEFT OUTER JOIN tbl_VCRMContact ON tbl_VCRMContact.ContactID = tbl_VCRMCorrespondence.ContactID LEFT OUTER JOIN tbl_VCRMOrganization ON tbl_VCRMOrganization.OrganizationID = tbl_VCRMCorrespondence.OrganizationID LEFT OUTER JOIN tbl_VCRMCorrespondenceCategory ON tbl_VCRMCorrespondenceCategory.CategoryID = tbl_VCRMCorrespondence.CorrespondenceCategoryID' + N' ' + ISNULL(@ReqCriteria, N'')
	EXEC sp_executesql @SQL, @Params, @ReqCriteria, @UserID, @SortBy, @SortOrder, @CurrentPage, @PageSize, @Total = @Total OUTPUT
	SET @TotalRecords = @Total
	SET @SQL = N'SELECT * FROM (SELECT ROW_NUMBER() OVER (ORDER BY CASE WHEN @SortBy = 1 AND @SortOrder = 0 THEN tbl_VCRMCorrespondence.DateEntered END, CASE WHEN @SortBy = 1 AND @SortOrder <> 0 THEN tbl_VCRMCorrespondence.DateEntered END DESC, CASE WHEN @SortBy = 2 AND @SortOrder = 0 THEN tbl_VCRMCorrespondence.Subject END, CASE WHEN @SortBy = 2 AND @SortOrder <> 0 THEN tbl_VCRMCorrespondence.Subject END DESC, CASE WHEN @SortBy = 3 AND @SortOrder = 0 THEN tbl_VCRMCorrespondence.MailFrom END, CASE WHEN @SortBy = 3 AND @SortOrder <> 0 THEN tbl_VCRMCorrespondence.MailFrom END DESC, CASE WHEN @SortOrder <> 0 THEN tbl_VCRMCorrespondence.DateEntered END DESC, tbl_VCRMCorrespondence.DateEntered) AS RowNum, tbl_VCRMCorrespondence.CorrespondenceID, tbl_VCRMCorrespondence.ActionID, tbl_VCRMCorrespondence.Subject, tbl_VCRMCorrespondence.MailFrom, tbl_VCRMCorrespondence.MailTo, tbl_VCRMCorrespondence.SendMail, tbl_VCRMCorrespondence.DateEntered, ISNULL(tbl_VCRMCorrespondence.LastUpdated, tbl_VCRMCorrespondence.DateEntered) AS LastUpdated, ISNULL(tbl_VCRMCorrespondence.Flag, 0) AS Flag, ISNULL(tbl_VCRMCorrespondence.IsUnread, 0) AS IsUnread, '''' AS ActionName, tbl_VCRMCorrespondenceCategory.CategoryName AS CorrespondenceCategory, tbl_VCRMContact.FirstName + '' '' + tbl_VCRMContact.LastName AS FullName, tbl_VCRMOrganization.Name1 AS OrgName, (SELECT COUNT(*) FROM tbl_VCRMCorrespondenceAttachments X WHERE X.CorrespondenceID = tbl_VCRMCorrespondence.CorrespondenceID) AS NumAttachments FROM tbl_VCRMCorrespondence LEFT OUTER JOIN tbl_VCRMContact ON tbl_VCRMContact.ContactID = tbl_VCRMCorrespondence.ContactID LEFT OUTER JOIN tbl_VCRMOrganization ON tbl_VCRMOrganization.OrganizationID = tbl_VCRMCorrespondence.OrganizationID LEFT OUTER JOIN tbl_VCRMCorrespondenceCategory ON tbl_VCRMCorrespondenceCategory.CategoryID = tbl_VCRMCorrespondence.CorrespondenceCategoryID' + N' ' + ISNULL(@ReqCriteria, N'') + N') AS PagedRows WHERE PagedRows.RowNum > (@CurrentPage - 1) * @PageSize AND PagedRows.RowNum <= @CurrentPage * @PageSize ORDER BY PagedRows.RowNum'
	EXEC sp_executesql @SQL, @Params, @ReqCriteria, @UserID, @SortBy, @SortOrder, @CurrentPage, @PageSize, @Total = @Total OUTPUT
END
GO

-- Scheduled maintenance dates of CRM organisations and contacts for one page; @ReqCriteria (WHERE ...) is the date range.
CREATE PROCEDURE [dbo].[sp_Get_ScheduledMaintenance_By_Page]
	@ReqCriteria nvarchar(4000) = NULL,
	@CurrentPage int = NULL,
	@PageSize int = NULL,
	@SortBy int = NULL,
	@SortOrder int = NULL,
	@TotalRecords int = NULL OUTPUT
AS
BEGIN
	SET NOCOUNT ON
	DECLARE @SQL nvarchar(max)
	DECLARE @Params nvarchar(max)
	DECLARE @Total int
	SET @Params = N'@ReqCriteria nvarchar(4000), @CurrentPage int, @PageSize int, @SortBy int, @SortOrder int, @Total int OUTPUT'
	SET @SQL = N'SELECT @Total = COUNT(*) FROM (SELECT OrganizationID AS ParentID, 1 AS ParentTypeID, Name1 AS Title, ScheduledMaintenance AS ScheduledDate FROM tbl_VCRMOrganization WHERE ScheduledMaintenance IS NOT NULL UNION ALL SELECT ContactID, 2, FirstName + '' '' + LastName, ScheduledMaintenance FROM tbl_VCRMContact WHERE ScheduledMaintenance IS NOT NULL) AS Maintenance' + N' ' + ISNULL(@ReqCriteria, N'')
	EXEC sp_executesql @SQL, @Params, @ReqCriteria, @CurrentPage, @PageSize, @SortBy, @SortOrder, @Total = @Total OUTPUT
	SET @TotalRecords = @Total
	SET @SQL = N'SELECT * FROM (SELECT ROW_NUMBER() OVER (ORDER BY CASE WHEN @SortBy = 1 AND @SortOrder = 0 THEN ScheduledDate END, CASE WHEN @SortBy = 1 AND @SortOrder <> 0 THEN ScheduledDate END DESC, CASE WHEN @SortBy = 2 AND @SortOrder = 0 THEN Title END, CASE WHEN @SortBy = 2 AND @SortOrder <> 0 THEN Title END DESC, CASE WHEN @SortOrder <> 0 THEN ScheduledDate END DESC, ScheduledDate) AS RowNum, ParentID, ParentTypeID, Title, ScheduledDate FROM (SELECT OrganizationID AS ParentID, 1 AS ParentTypeID, Name1 AS Title, ScheduledMaintenance AS ScheduledDate FROM tbl_VCRMOrganization WHERE ScheduledMaintenance IS NOT NULL UNION ALL SELECT ContactID, 2, FirstName + '' '' + LastName, ScheduledMaintenance FROM tbl_VCRMContact WHERE ScheduledMaintenance IS NOT NULL) AS Maintenance' + N' ' + ISNULL(@ReqCriteria, N'') + N') AS PagedRows WHERE PagedRows.RowNum > (@CurrentPage - 1) * @PageSize AND PagedRows.RowNum <= @CurrentPage * @PageSize ORDER BY PagedRows.RowNum'
	EXEC sp_executesql @SQL, @Params, @ReqCriteria, @CurrentPage, @PageSize, @SortBy, @SortOrder, @Total = @Total OUTPUT
END
GO

-- Responses of a form for one page; @ReqCriterias (WHERE ...) picks the form.
CREATE PROCEDURE [dbo].[sp_Get_FormResponses_By_Page]
	@GUIDResponses bit = NULL,
	@ReqCriterias nvarchar(4000) = NULL,
	@SortBy int = NULL,
	@SortOrder int = NULL,
	@CurrentPage int = NULL,
	@PageSize int = NULL,
	@TotalRecords int = NULL OUTPUT
AS
BEGIN
	SET NOCOUNT ON
	DECLARE @SQL nvarchar(max)
	DECLARE @Params nvarchar(max)
	DECLARE @Total int
	SET @Params = N'@GUIDResponses bit, @ReqCriterias nvarchar(4000), @SortBy int, @SortOrder int, @CurrentPage int, @PageSize int, @Total int OUTPUT'
	SET @SQL = N'SELECT @Total = COUNT(*) FROM tbl_VFCTFormStatus' + N' ' + ISNULL(@ReqCriterias, N'')
	EXEC sp_executesql @SQL, @Params, @GUIDResponses, @ReqCriterias, @SortBy, @SortOrder, @CurrentPage, @PageSize, @Total = @Total OUTPUT
	SET @TotalRecords = @Total
	SET @SQL = N'SELECT * FROM (SELECT ROW_NUMBER() OVER (ORDER BY CASE WHEN @SortBy = 1 AND @SortOrder = 0 THEN DateEntered END, CASE WHEN @SortBy = 1 AND @SortOrder <> 0 THEN DateEntered END DESC, CASE WHEN @SortBy = 2 AND @SortOrder = 0 THEN LastUpdated END, CASE WHEN @SortBy = 2 AND @SortOrder <> 0 THEN LastUpdated END DESC, CASE WHEN @SortOrder <> 0 THEN DateEntered END DESC, DateEntered) AS RowNum, ResponseID, FormID, InstanceID, DateEntered, LastUpdated FROM tbl_VFCTFormStatus' + N' ' + ISNULL(@ReqCriterias, N'') + N') AS PagedRows WHERE PagedRows.RowNum > (@CurrentPage - 1) * @PageSize AND PagedRows.RowNum <= @CurrentPage * @PageSize ORDER BY PagedRows.RowNum'
	EXEC sp_executesql @SQL, @Params, @GUIDResponses, @ReqCriterias, @SortBy, @SortOrder, @CurrentPage, @PageSize, @Total = @Total OUTPUT
END
GO

-- Responses of a survey for one page; @ReqCriterias (WHERE ...) picks the survey.
CREATE PROCEDURE [dbo].[sp_VSCT_Get_FormResponses_By_Page]
	@ReqCriterias nvarchar(4000) = NULL,
	@SortBy int = NULL,
	@SortOrder int = NULL,
	@CurrentPage int = NULL,
	@PageSize int = NULL,
	@TotalRecords int = NULL OUTPUT
AS
BEGIN
	SET NOCOUNT ON
	DECLARE @SQL nvarchar(max)
	DECLARE @Params nvarchar(max)
	DECLARE @Total int
	SET @Params = N'@ReqCriterias nvarchar(4000), @SortBy int, @SortOrder int, @CurrentPage int, @PageSize int, @Total int OUTPUT'
	SET @SQL = N'SELECT @Total = COUNT(*) FROM tbl_VSCTFormStatus' + N' ' + ISNULL(@ReqCriterias, N'')
	EXEC sp_executesql @SQL, @Params, @ReqCriterias, @SortBy, @SortOrder, @CurrentPage, @PageSize, @Total = @Total OUTPUT
	SET @TotalRecords = @Total
	SET @SQL = N'SELECT * FROM (SELECT ROW_NUMBER() OVER (ORDER BY CASE WHEN @SortBy = 1 AND @SortOrder = 0 THEN DateEntered END, CASE WHEN @SortBy = 1 AND @SortOrder <> 0 THEN DateEntered END DESC, CASE WHEN @SortBy = 2 AND @SortOrder = 0 THEN LastUpdated END, CASE WHEN @SortBy = 2 AND @SortOrder <> 0 THEN LastUpdated END DESC, CASE WHEN @SortOrder <> 0 THEN DateEntered END DESC, DateEntered) AS RowNum, ResponseID, FormID, InstanceID, ResponseGUID, DateEntered, LastUpdated FROM tbl_VSCTFormStatus' + N' ' + ISNULL(@ReqCriterias, N'') + N') AS PagedRows WHERE PagedRows.RowNum > (@CurrentPage - 1) * @PageSize AND PagedRows.RowNum <= @CurrentPage * @PageSize ORDER BY PagedRows.RowNum'
	EXEC sp_executesql @SQL, @Params, @ReqCriterias, @SortBy, @SortOrder, @CurrentPage, @PageSize, @Total = @Total OUTPUT
END
GO

-- Asset number of the computer with this serial number; a computer not seen before is added first (no parent:
-- AssetPID 0, which 009's asset diagram reads as a number). Returns one row.
CREATE PROCEDURE [dbo].[sp_versaAssets_GetAssetIDBySerialNumber]
	@SerialNumber nvarchar(4000) = NULL
AS
BEGIN
	SET NOCOUNT ON
	DECLARE @AssetID int
	SELECT @AssetID = MIN(AssetID) FROM tbl_IxvadorAssets WHERE SerialNumber = @SerialNumber
	IF @AssetID IS NULL
	BEGIN
		INSERT INTO tbl_IxvadorAssets (SerialNumber, AssetDisplayID, AssetPID, AssetTypeID, AssetStatusID, LastUpdated) VALUES (@SerialNumber, @SerialNumber, 0, 1, 1, GETDATE())
		SET @AssetID = SCOPE_IDENTITY()
	END
	SELECT @AssetID AS AssetID
END
GO

-- Records that the agent has sent a full scan of the computer now.
CREATE PROCEDURE [dbo].[sp_versaAssets_SaveAgentScans]
	@AssetID int = NULL
AS
BEGIN
	SET NOCOUNT ON
	UPDATE tbl_IxvadorAssets SET LastUpdated = GETDATE() WHERE AssetID = @AssetID
END
GO

-- Saves the system details of a scanned computer (one row per computer).
CREATE PROCEDURE [dbo].[sp_versaAssets_SaveComputerSystem]
	@AssetID int = NULL,
	@Description nvarchar(4000) = NULL,
	@Domain nvarchar(4000) = NULL,
	@Model nvarchar(4000) = NULL,
	@Name nvarchar(4000) = NULL,
	@Roles nvarchar(4000) = NULL,
	@UserName nvarchar(4000) = NULL,
	@Manufacturer nvarchar(4000) = NULL,
	@NumberOfProcessors int = NULL,
	@SystemType nvarchar(4000) = NULL,
	@OSName nvarchar(4000) = NULL
AS
BEGIN
	SET NOCOUNT ON
	IF EXISTS (SELECT AssetID FROM tbl_IxvadorAssets_Computer_System_Data WHERE AssetID = @AssetID)
		UPDATE tbl_IxvadorAssets_Computer_System_Data SET Description = @Description, Domain = @Domain, Model = @Model, Name = @Name, Roles = @Roles, UserName = @UserName, Manufacturer = @Manufacturer, NumberOfProcessors = @NumberOfProcessors, SystemType = @SystemType, OSName = @OSName WHERE AssetID = @AssetID
	ELSE
		INSERT INTO tbl_IxvadorAssets_Computer_System_Data (AssetID, Description, Domain, Model, Name, Roles, UserName, Manufacturer, NumberOfProcessors, SystemType, OSName) VALUES (@AssetID, @Description, @Domain, @Model, @Name, @Roles, @UserName, @Manufacturer, @NumberOfProcessors, @SystemType, @OSName)
END
GO

-- Saves one disk of a scanned computer.
CREATE PROCEDURE [dbo].[sp_versaAssets_SaveDisk]
	@AssetID int = NULL,
	@SeqNum int = NULL,
	@Description nvarchar(4000) = NULL,
	@DeviceID nvarchar(4000) = NULL,
	@Index int = NULL,
	@InterfaceType nvarchar(4000) = NULL,
	@Manufacturer nvarchar(4000) = NULL,
	@MediaType nvarchar(4000) = NULL,
	@Partitions int = NULL,
	@Size nvarchar(4000) = NULL
AS
BEGIN
	SET NOCOUNT ON
	IF EXISTS (SELECT AssetID FROM tbl_IxvadorAssets_Computer_Disk_Data WHERE AssetID = @AssetID AND SeqNum = @SeqNum)
		UPDATE tbl_IxvadorAssets_Computer_Disk_Data SET Description = @Description, DeviceID = @DeviceID, InterfaceType = @InterfaceType, Manufacturer = @Manufacturer, MediaType = @MediaType, Partitions = @Partitions, Size = @Size, DiskIndex = @Index WHERE AssetID = @AssetID AND SeqNum = @SeqNum
	ELSE
		INSERT INTO tbl_IxvadorAssets_Computer_Disk_Data (AssetID, SeqNum, Description, DeviceID, InterfaceType, Manufacturer, MediaType, Partitions, Size, DiskIndex) VALUES (@AssetID, @SeqNum, @Description, @DeviceID, @InterfaceType, @Manufacturer, @MediaType, @Partitions, @Size, @Index)
END
GO

-- Saves the enclosure (maker, serial number) of a scanned computer.
CREATE PROCEDURE [dbo].[sp_versaAssets_SaveEnclosure]
	@AssetID int = NULL,
	@Manufacturer nvarchar(4000) = NULL,
	@SerialNumber nvarchar(4000) = NULL
AS
BEGIN
	SET NOCOUNT ON
	IF EXISTS (SELECT AssetID FROM tbl_IxvadorAssets_Computer_Enclosure_Data WHERE AssetID = @AssetID)
		UPDATE tbl_IxvadorAssets_Computer_Enclosure_Data SET Manufacturer = @Manufacturer, SerialNumber = @SerialNumber WHERE AssetID = @AssetID
	ELSE
		INSERT INTO tbl_IxvadorAssets_Computer_Enclosure_Data (AssetID, Manufacturer, SerialNumber) VALUES (@AssetID, @Manufacturer, @SerialNumber)
END
GO

-- Saves the memory sizes of a scanned computer.
CREATE PROCEDURE [dbo].[sp_versaAssets_SaveMemory]
	@AssetID int = NULL,
	@TotalPageFileSpace nvarchar(4000) = NULL,
	@TotalPhysicalMemory nvarchar(4000) = NULL,
	@TotalVirtualMemory nvarchar(4000) = NULL
AS
BEGIN
	SET NOCOUNT ON
	IF EXISTS (SELECT AssetID FROM tbl_IxvadorAssets_Computer_Memory_Data WHERE AssetID = @AssetID)
		UPDATE tbl_IxvadorAssets_Computer_Memory_Data SET TotalPageFileSpace = @TotalPageFileSpace, TotalPhysicalMemory = @TotalPhysicalMemory, TotalVirtualMemory = @TotalVirtualMemory WHERE AssetID = @AssetID
	ELSE
		INSERT INTO tbl_IxvadorAssets_Computer_Memory_Data (AssetID, TotalPageFileSpace, TotalPhysicalMemory, TotalVirtualMemory) VALUES (@AssetID, @TotalPageFileSpace, @TotalPhysicalMemory, @TotalVirtualMemory)
END
GO

-- Saves one network adapter of a scanned computer.
CREATE PROCEDURE [dbo].[sp_versaAssets_SaveNetwork]
	@AssetID int = NULL,
	@SeqNum int = NULL,
	@DefaultIPGateway nvarchar(4000) = NULL,
	@DHCPEnabled bit = NULL,
	@Index int = NULL,
	@IPAddress nvarchar(4000) = NULL,
	@IPSubnet nvarchar(4000) = NULL,
	@MACAddress nvarchar(4000) = NULL,
	@ServiceName nvarchar(4000) = NULL,
	@DHCPServer nvarchar(4000) = NULL
AS
BEGIN
	SET NOCOUNT ON
	IF EXISTS (SELECT AssetID FROM tbl_IxvadorAssets_Computer_Network_Data WHERE AssetID = @AssetID AND SeqNum = @SeqNum)
		UPDATE tbl_IxvadorAssets_Computer_Network_Data SET DefaultIPGateway = @DefaultIPGateway, DHCPEnabled = @DHCPEnabled, IPAddress = @IPAddress, IPSubnet = @IPSubnet, MACAddress = @MACAddress, ServiceName = @ServiceName, DHCPServer = @DHCPServer, AdapterIndex = @Index WHERE AssetID = @AssetID AND SeqNum = @SeqNum
	ELSE
		INSERT INTO tbl_IxvadorAssets_Computer_Network_Data (AssetID, SeqNum, DefaultIPGateway, DHCPEnabled, IPAddress, IPSubnet, MACAddress, ServiceName, DHCPServer, AdapterIndex) VALUES (@AssetID, @SeqNum, @DefaultIPGateway, @DHCPEnabled, @IPAddress, @IPSubnet, @MACAddress, @ServiceName, @DHCPServer, @Index)
END
GO

-- Saves one processor of a scanned computer.
CREATE PROCEDURE [dbo].[sp_versaAssets_SaveProcessor]
	@AssetID int = NULL,
	@SeqNum int = NULL,
	@CurrentClockSpeed int = NULL,
	@DeviceID nvarchar(4000) = NULL,
	@Family int = NULL,
	@Manufacturer nvarchar(4000) = NULL,
	@MaxClockSpeed int = NULL,
	@Name nvarchar(4000) = NULL,
	@Version nvarchar(4000) = NULL,
	@ProcessorID nvarchar(4000) = NULL,
	@ProcessorType int = NULL,
	@Revision int = NULL
AS
BEGIN
	SET NOCOUNT ON
	IF EXISTS (SELECT AssetID FROM tbl_IxvadorAssets_Computer_Processor_Data WHERE AssetID = @AssetID AND SeqNum = @SeqNum)
		UPDATE tbl_IxvadorAssets_Computer_Processor_Data SET CurrentClockSpeed = @CurrentClockSpeed, DeviceID = @DeviceID, Family = @Family, Manufacturer = @Manufacturer, MaxClockSpeed = @MaxClockSpeed, Name = @Name, Version = @Version, ProcessorID = @ProcessorID, ProcessorType = @ProcessorType, Revision = @Revision WHERE AssetID = @AssetID AND SeqNum = @SeqNum
	ELSE
		INSERT INTO tbl_IxvadorAssets_Computer_Processor_Data (AssetID, SeqNum, CurrentClockSpeed, DeviceID, Family, Manufacturer, MaxClockSpeed, Name, Version, ProcessorID, ProcessorType, Revision) VALUES (@AssetID, @SeqNum, @CurrentClockSpeed, @DeviceID, @Family, @Manufacturer, @MaxClockSpeed, @Name, @Version, @ProcessorID, @ProcessorType, @Revision)
END
GO

-- Saves one sound device of a scanned computer.
CREATE PROCEDURE [dbo].[sp_versaAssets_SaveSound]
	@AssetID int = NULL,
	@SeqNum int = NULL,
	@Availability nvarchar(4000) = NULL,
	@Description nvarchar(4000) = NULL,
	@DeviceID nvarchar(4000) = NULL,
	@InstallDate nvarchar(4000) = NULL,
	@Manufacturer nvarchar(4000) = NULL,
	@Name nvarchar(4000) = NULL,
	@PNPDeviceID nvarchar(4000) = NULL,
	@ProductName nvarchar(4000) = NULL,
	@Status nvarchar(4000) = NULL
AS
BEGIN
	SET NOCOUNT ON
	IF EXISTS (SELECT AssetID FROM tbl_IxvadorAssets_Computer_Sound_Data WHERE AssetID = @AssetID AND SeqNum = @SeqNum)
		UPDATE tbl_IxvadorAssets_Computer_Sound_Data SET Availability = @Availability, Description = @Description, DeviceID = @DeviceID, InstallDate = @InstallDate, Manufacturer = @Manufacturer, Name = @Name, PNPDeviceID = @PNPDeviceID, ProductName = @ProductName, Status = @Status WHERE AssetID = @AssetID AND SeqNum = @SeqNum
	ELSE
		INSERT INTO tbl_IxvadorAssets_Computer_Sound_Data (AssetID, SeqNum, Availability, Description, DeviceID, InstallDate, Manufacturer, Name, PNPDeviceID, ProductName, Status) VALUES (@AssetID, @SeqNum, @Availability, @Description, @DeviceID, @InstallDate, @Manufacturer, @Name, @PNPDeviceID, @ProductName, @Status)
END
GO

-- Saves one video controller of a scanned computer.
CREATE PROCEDURE [dbo].[sp_versaAssets_SaveVideo]
	@AssetID int = NULL,
	@SeqNum int = NULL,
	@VideoProcessor nvarchar(4000) = NULL,
	@AdapterRAM int = NULL,
	@Description nvarchar(4000) = NULL,
	@DeviceID nvarchar(4000) = NULL,
	@DriverDate nvarchar(4000) = NULL,
	@DriverVersion nvarchar(4000) = NULL,
	@InstalledDisplayDrivers nvarchar(4000) = NULL,
	@Name nvarchar(4000) = NULL,
	@VideoModeDescription nvarchar(4000) = NULL,
	@CurrentBitsPerPixel int = NULL,
	@CurrentHorizontalResolution int = NULL,
	@CurrentVerticalResolution int = NULL,
	@CurrentRefreshRate int = NULL
AS
BEGIN
	SET NOCOUNT ON
	IF EXISTS (SELECT AssetID FROM tbl_IxvadorAssets_Computer_Video_Controller_Data WHERE AssetID = @AssetID AND SeqNum = @SeqNum)
		UPDATE tbl_IxvadorAssets_Computer_Video_Controller_Data SET VideoProcessor = @VideoProcessor, AdapterRAM = @AdapterRAM, Description = @Description, DeviceID = @DeviceID, DriverDate = @DriverDate, DriverVersion = @DriverVersion, InstalledDisplayDrivers = @InstalledDisplayDrivers, Name = @Name, VideoModeDescription = @VideoModeDescription, CurrentBitsPerPixel = @CurrentBitsPerPixel, CurrentHorizontalResolution = @CurrentHorizontalResolution, CurrentVerticalResolution = @CurrentVerticalResolution, CurrentRefreshRate = @CurrentRefreshRate WHERE AssetID = @AssetID AND SeqNum = @SeqNum
	ELSE
		INSERT INTO tbl_IxvadorAssets_Computer_Video_Controller_Data (AssetID, SeqNum, VideoProcessor, AdapterRAM, Description, DeviceID, DriverDate, DriverVersion, InstalledDisplayDrivers, Name, VideoModeDescription, CurrentBitsPerPixel, CurrentHorizontalResolution, CurrentVerticalResolution, CurrentRefreshRate) VALUES (@AssetID, @SeqNum, @VideoProcessor, @AdapterRAM, @Description, @DeviceID, @DriverDate, @DriverVersion, @InstalledDisplayDrivers, @Name, @VideoModeDescription, @CurrentBitsPerPixel, @CurrentHorizontalResolution, @CurrentVerticalResolution, @CurrentRefreshRate)
END
GO

-- Number of a software product already known by maker, name, version and language (0 when unknown). Returns one row.
CREATE PROCEDURE [dbo].[sp_versaAssets_GetSoftwareAssetID]
	@CompanyName nvarchar(4000) = NULL,
	@ProductName nvarchar(4000) = NULL,
	@ProductVersion nvarchar(4000) = NULL,
	@Productlanguage nvarchar(4000) = NULL
AS
BEGIN
	SET NOCOUNT ON
	DECLARE @AssetID int
	SELECT @AssetID = MIN(AssetID) FROM tbl_IxvadorAssets_Agent_Software_Product WHERE CompanyName = @CompanyName AND ProductName = @ProductName AND ProductVersion = @ProductVersion AND ProductLanguage = @Productlanguage
	SELECT ISNULL(@AssetID, 0) AS AssetID
END
GO

-- Number of a software product, added when not known yet. Returns one row.
CREATE PROCEDURE [dbo].[sp_versaAssets_SaveSoftwareProduct]
	@CompanyName nvarchar(4000) = NULL,
	@ProductName nvarchar(4000) = NULL,
	@ProductVersion nvarchar(4000) = NULL,
	@ProductLanguage nvarchar(4000) = NULL
AS
BEGIN
	SET NOCOUNT ON
	DECLARE @AssetID int
	SELECT @AssetID = MIN(AssetID) FROM tbl_IxvadorAssets_Agent_Software_Product WHERE CompanyName = @CompanyName AND ProductName = @ProductName AND ProductVersion = @ProductVersion AND ProductLanguage = @ProductLanguage
	IF @AssetID IS NULL
	BEGIN
		SELECT @AssetID = MAX(AssetID) FROM tbl_IxvadorAssets_Agent_Software_Product
		SET @AssetID = ISNULL(@AssetID, 0) + 1
		INSERT INTO tbl_IxvadorAssets_Agent_Software_Product (AssetID, CompanyName, ProductName, ProductVersion, ProductLanguage) VALUES (@AssetID, @CompanyName, @ProductName, @ProductVersion, @ProductLanguage)
	END
	SELECT @AssetID AS AssetID
END
GO

-- Saves one file of a software product. Returns the product number.
CREATE PROCEDURE [dbo].[sp_versaAssets_SaveSoftwareFile]
	@FileID int = NULL,
	@AssetID int = NULL,
	@FileName nvarchar(4000) = NULL,
	@FileDescription nvarchar(4000) = NULL,
	@FileVersion nvarchar(4000) = NULL,
	@FileSize int = NULL
AS
BEGIN
	SET NOCOUNT ON
	IF EXISTS (SELECT AssetID FROM tbl_IxvadorAssets_Agent_Software_File WHERE FileID = @FileID AND AssetID = @AssetID)
		UPDATE tbl_IxvadorAssets_Agent_Software_File SET FileName = @FileName, FileDescription = @FileDescription, FileVersion = @FileVersion, FileSize = @FileSize WHERE FileID = @FileID AND AssetID = @AssetID
	ELSE
		INSERT INTO tbl_IxvadorAssets_Agent_Software_File (FileID, AssetID, FileName, FileDescription, FileVersion, FileSize) VALUES (@FileID, @AssetID, @FileName, @FileDescription, @FileVersion, @FileSize)
	SELECT @AssetID AS AssetID
END
GO

-- Records that a computer (@ClientID) has a file of a software product. Returns the product number.
CREATE PROCEDURE [dbo].[sp_versaAssets_SaveSoftwareInventory]
	@ClientID int = NULL,
	@AssetID int = NULL,
	@FileID int = NULL,
	@FileModifiedDate datetime = NULL
AS
BEGIN
	SET NOCOUNT ON
	IF EXISTS (SELECT AssetID FROM tbl_IxvadorAssets_Agent_Software_Inventory WHERE ClientID = @ClientID AND AssetID = @AssetID AND FileId = @FileID)
		UPDATE tbl_IxvadorAssets_Agent_Software_Inventory SET FileModifiedDate = @FileModifiedDate WHERE ClientID = @ClientID AND AssetID = @AssetID AND FileId = @FileID
	ELSE
		INSERT INTO tbl_IxvadorAssets_Agent_Software_Inventory (ClientID, AssetID, FileId, FileModifiedDate) VALUES (@ClientID, @AssetID, @FileID, @FileModifiedDate)
	SELECT @AssetID AS AssetID
END
GO

-- Adds a question to a form, or changes it when @QuestionID is one of the form's; a new question goes last.
CREATE PROCEDURE [dbo].[sp_AddQuestion_ToForm]
	@FormID int = NULL,
	@QuestionID int = NULL,
	@Question nvarchar(4000) = NULL,
	@ResponseTypeID int = NULL,
	@DateOnly bit = NULL,
	@MinValue decimal(18,4) = NULL,
	@MaxValue decimal(18,4) = NULL,
	@DecimalPlaces int = NULL,
	@ShowAsPercent bit = NULL,
	@CurrencyFormat int = NULL,
	@Choices nvarchar(4000) = NULL,
	@ChoiceFormat nvarchar(4000) = NULL,
	@AdditionalField bit = NULL,
	@ResponseStyle nvarchar(4000) = NULL,
	@RequiredResponse bit = NULL,
	@ErrorMessage nvarchar(4000) = NULL,
	@AllowHTML bit = NULL,
	@MaxCharacters int = NULL,
	@DefaultValue nvarchar(4000) = NULL,
	@CreatedBy int = NULL,
	@UpdatedBy int = NULL
AS
BEGIN
	SET NOCOUNT ON
	DECLARE @SeqOrder int
	IF ISNULL(@QuestionID, 0) > 0 AND EXISTS (SELECT QuestionID FROM tbl_VFCTQuestions WHERE QuestionID = @QuestionID AND FormID = @FormID)
		UPDATE tbl_VFCTQuestions SET Question = @Question, ResponseTypeID = @ResponseTypeID, DateOnly = @DateOnly, MinValue = @MinValue, MaxValue = @MaxValue,
			DecimalPlaces = @DecimalPlaces, ShowAsPercent = @ShowAsPercent, CurrencyFormat = @CurrencyFormat, Choices = @Choices, ChoiceFormat = @ChoiceFormat,
			AdditionalField = @AdditionalField, ResponseStyle = @ResponseStyle, RequiredResponse = @RequiredResponse, ErrorMessage = @ErrorMessage, AllowHTML = @AllowHTML,
			MaxCharacters = @MaxCharacters, DefaultValue = @DefaultValue, UpdatedBy = @UpdatedBy, LastUpdated = GETDATE() WHERE QuestionID = @QuestionID
	ELSE
	BEGIN
		SELECT @SeqOrder = MAX(SeqOrder) FROM tbl_VFCTQuestions WHERE FormID = @FormID
		INSERT INTO tbl_VFCTQuestions (FormID, SeqOrder, Question, ResponseTypeID, DateOnly, MinValue, MaxValue, DecimalPlaces, ShowAsPercent, CurrencyFormat, Choices, ChoiceFormat,
			AdditionalField, ResponseStyle, RequiredResponse, ErrorMessage, AllowHTML, MaxCharacters, DefaultValue, CreatedBy, UpdatedBy, DateEntered, LastUpdated)
		VALUES (@FormID, ISNULL(@SeqOrder, 0) + 1, @Question, @ResponseTypeID, @DateOnly, @MinValue, @MaxValue, @DecimalPlaces, @ShowAsPercent, @CurrencyFormat, @Choices, @ChoiceFormat,
			@AdditionalField, @ResponseStyle, @RequiredResponse, @ErrorMessage, @AllowHTML, @MaxCharacters, @DefaultValue, @CreatedBy, @UpdatedBy, GETDATE(), GETDATE())
	END
	UPDATE tbl_VFCTForms SET LastUpdated = GETDATE(), UpdatedBy = @UpdatedBy WHERE FormID = @FormID
END
GO

-- Adds a question to a survey, or changes it when @QuestionID is given; a new question goes last.
CREATE PROCEDURE [dbo].[sp_VSCT_AddQuestion_ToForm]
	@FormID int = NULL,
	@QuestionID int = NULL,
	@Question nvarchar(4000) = NULL,
	@ResponseTypeID int = NULL,
	@DateOnly bit = NULL,
	@MinValue float = NULL,
	@MaxValue float = NULL,
	@DecimalPlaces float = NULL,
	@ShowAsPercent bit = NULL,
	@CurrencyFormat int = NULL,
	@Choices nvarchar(4000) = NULL,
	@ChoiceFormat nvarchar(4000) = NULL,
	@AdditionalField bit = NULL,
	@AdditionalFieldMessage nvarchar(4000) = NULL,
	@ResponseStyle nvarchar(4000) = NULL,
	@RequiredResponse bit = NULL,
	@ErrorMessage nvarchar(4000) = NULL,
	@AllowHTML bit = NULL,
	@MaxCharacters int = NULL,
	@DefaultValue nvarchar(4000) = NULL,
	@CreatedBy int = NULL,
	@UpdatedBy int = NULL,
	@HorizontalDisplay bit = NULL
AS
BEGIN
	SET NOCOUNT ON
	DECLARE @SeqOrder int
	IF ISNULL(@QuestionID, 0) > 0 AND EXISTS (SELECT QuestionID FROM tbl_VSCTQuestions WHERE QuestionID = @QuestionID)
		UPDATE tbl_VSCTQuestions SET Question = @Question, ResponseTypeID = @ResponseTypeID, DateOnly = @DateOnly, MinValue = @MinValue, MaxValue = @MaxValue,
			DecimalPlaces = @DecimalPlaces, ShowAsPercent = @ShowAsPercent, CurrencyFormat = @CurrencyFormat, Choices = @Choices, ChoiceFormat = @ChoiceFormat,
			AdditionalField = @AdditionalField, AdditionalFieldMessage = @AdditionalFieldMessage, ResponseStyle = @ResponseStyle, RequiredResponse = @RequiredResponse,
			ErrorMessage = @ErrorMessage, AllowHTML = @AllowHTML, MaxCharacters = @MaxCharacters, DefaultValue = @DefaultValue, HorizontalDisplay = @HorizontalDisplay,
			UpdatedBy = @UpdatedBy, LastUpdated = GETDATE() WHERE QuestionID = @QuestionID
	ELSE
	BEGIN
		SELECT @SeqOrder = MAX(SeqOrder) FROM tbl_VSCTQuestions WHERE FormID = @FormID
		INSERT INTO tbl_VSCTQuestions (FormID, SeqOrder, Question, ResponseTypeID, DateOnly, MinValue, MaxValue, DecimalPlaces, ShowAsPercent, CurrencyFormat, Choices, ChoiceFormat,
			AdditionalField, AdditionalFieldMessage, ResponseStyle, RequiredResponse, ErrorMessage, AllowHTML, MaxCharacters, DefaultValue, HorizontalDisplay, CreatedBy, UpdatedBy, DateEntered, LastUpdated)
		VALUES (@FormID, ISNULL(@SeqOrder, 0) + 1, @Question, @ResponseTypeID, @DateOnly, @MinValue, @MaxValue, @DecimalPlaces, @ShowAsPercent, @CurrencyFormat, @Choices, @ChoiceFormat,
			@AdditionalField, @AdditionalFieldMessage, @ResponseStyle, @RequiredResponse, @ErrorMessage, @AllowHTML, @MaxCharacters, @DefaultValue, @HorizontalDisplay, @CreatedBy, @UpdatedBy, GETDATE(), GETDATE())
	END
	UPDATE tbl_VSCTForms SET LastUpdated = GETDATE(), UpdatedBy = @UpdatedBy WHERE FormID = @FormID
END
GO

-- Puts the questions of a form in the order given by @NewOrder, a comma-separated list of question numbers.
CREATE PROCEDURE [dbo].[sp_ChangeQuestionOrder]
	@FormID int = NULL,
	@NewOrder nvarchar(4000) = NULL
AS
BEGIN
	SET NOCOUNT ON
	DECLARE @List nvarchar(4000)
	DECLARE @Pos int
	DECLARE @Seq int
	DECLARE @QuestionID int
	SET @List = REPLACE(ISNULL(@NewOrder, N''), N' ', N'') + N','
	SET @Seq = 0
	WHILE LEN(@List) > 1
	BEGIN
		SET @Pos = CHARINDEX(N',', @List)
		IF @Pos > 1
		BEGIN
			SET @QuestionID = CAST(LEFT(@List, @Pos - 1) AS int)
			SET @Seq = @Seq + 1
			UPDATE tbl_VFCTQuestions SET SeqOrder = @Seq WHERE QuestionID = @QuestionID AND FormID = @FormID
		END
		SET @List = SUBSTRING(@List, @Pos + 1, 4000)
	END
END
GO

-- Puts the questions of a form in the order given by @NewOrder, a comma-separated list of question numbers.
CREATE PROCEDURE [dbo].[sp_VSCT_ChangeQuestionOrder]
	@FormID int = NULL,
	@NewOrder varchar(4000) = NULL
AS
BEGIN
	SET NOCOUNT ON
	DECLARE @List nvarchar(4000)
	DECLARE @Pos int
	DECLARE @Seq int
	DECLARE @QuestionID int
	SET @List = REPLACE(ISNULL(@NewOrder, N''), N' ', N'') + N','
	SET @Seq = 0
	WHILE LEN(@List) > 1
	BEGIN
		SET @Pos = CHARINDEX(N',', @List)
		IF @Pos > 1
		BEGIN
			SET @QuestionID = CAST(LEFT(@List, @Pos - 1) AS int)
			SET @Seq = @Seq + 1
			UPDATE tbl_VSCTQuestions SET SeqOrder = @Seq WHERE QuestionID = @QuestionID AND FormID = @FormID
		END
		SET @List = SUBSTRING(@List, @Pos + 1, 4000)
	END
END
GO

-- Questions of a form in their order (its number, then AddQuestionToForm's fields from QuestionID to UpdatedBy); without @Admin only the questions of a published form.
CREATE PROCEDURE [dbo].[sp_GetFormQuestions]
	@FormID int = NULL,
	@Admin bit = NULL
AS
BEGIN
	SET NOCOUNT ON
	SELECT Q.FormID, Q.QuestionID, Q.Question, Q.ResponseTypeID, Q.DateOnly, Q.MinValue, Q.MaxValue, Q.DecimalPlaces, Q.ShowAsPercent, Q.CurrencyFormat,
		Q.Choices, Q.ChoiceFormat, Q.AdditionalField, Q.ResponseStyle, Q.RequiredResponse, Q.ErrorMessage, Q.AllowHTML, Q.MaxCharacters, Q.DefaultValue,
		Q.CreatedBy, Q.UpdatedBy, Q.SeqOrder
	FROM tbl_VFCTQuestions Q INNER JOIN tbl_VFCTForms F ON F.FormID = Q.FormID
	WHERE Q.FormID = @FormID AND (@Admin = 1 OR F.Publish = 1) ORDER BY Q.SeqOrder
END
GO

-- Asset search; @Filter is a condition on tbl_Assets built by the search page; @ReqStatusID 100 and 101 (the
-- page's "Doesn't Matter") take every status.
CREATE PROCEDURE [dbo].[sp_Asset_Search_By_Page]
	@Filter varchar(4000) = NULL,
	@ReqStatusID int = NULL,
	@SortBy int = NULL,
	@SortOrder int = NULL,
	@CurrentPage int = NULL,
	@PageSize int = NULL,
	@TotalRecords int = NULL OUTPUT
AS
BEGIN
	SET NOCOUNT ON
	DECLARE @SQL nvarchar(max)
	DECLARE @Params nvarchar(max)
	DECLARE @Total int
	SET @Params = N'@Filter varchar(4000), @ReqStatusID int, @SortBy int, @SortOrder int, @CurrentPage int, @PageSize int, @Total int OUTPUT'
	SET @SQL = N'SELECT @Total = COUNT(*) FROM tbl_Assets' + N' WHERE (ISNULL(@ReqStatusID, 0) IN (0, 100, 101) OR tbl_Assets.AssetStatusID = @ReqStatusID)' + CASE WHEN ISNULL(@Filter, N'') = N'' THEN N'' ELSE N' AND (' + @Filter + N')' END
	EXEC sp_executesql @SQL, @Params, @Filter, @ReqStatusID, @SortBy, @SortOrder, @CurrentPage, @PageSize, @Total = @Total OUTPUT
	SET @TotalRecords = @Total
	SET @SQL = N'SELECT * FROM (SELECT ROW_NUMBER() OVER (ORDER BY CASE WHEN @SortBy = 1 AND @SortOrder = 0 THEN tbl_Assets.AssetDisplayID END, CASE WHEN @SortBy = 1 AND @SortOrder <> 0 THEN tbl_Assets.AssetDisplayID END DESC, CASE WHEN @SortBy = 2 AND @SortOrder = 0 THEN tbl_Assets.AssetTypeID END, CASE WHEN @SortBy = 2 AND @SortOrder <> 0 THEN tbl_Assets.AssetTypeID END DESC, CASE WHEN @SortBy = 3 AND @SortOrder = 0 THEN tbl_Assets.Model END, CASE WHEN @SortBy = 3 AND @SortOrder <> 0 THEN tbl_Assets.Model END DESC, CASE WHEN @SortBy = 4 AND @SortOrder = 0 THEN tbl_Assets.SerialNumber END, CASE WHEN @SortBy = 4 AND @SortOrder <> 0 THEN tbl_Assets.SerialNumber END DESC, CASE WHEN @SortOrder <> 0 THEN tbl_Assets.AssetID END DESC, tbl_Assets.AssetID) AS RowNum, tbl_Assets.AssetID, tbl_Assets.AssetDisplayID, tbl_Assets.AssetTypeID, tbl_Assets.AssetStatusID, tbl_Assets.Model, tbl_Assets.SerialNumber, tbl_Assets.LastUpdated, tbl_Assets.ComputerName, (tbl_Assets.FirstName + '' '' + tbl_Assets.Surname) AS AssignedTo, tbl_Assets.BDivision, tbl_Assets.BDepartment, tbl_Assets.BLocation, (SELECT AssetType FROM tbl_AssetTypes WHERE AssetTypeID = tbl_Assets.AssetTypeID) AS AssetType, (SELECT AssetStatus FROM tbl_AssetStatus WHERE AssetStatusID = tbl_Assets.AssetStatusID) AS AssetStatus FROM tbl_Assets' + N' WHERE (ISNULL(@ReqStatusID, 0) IN (0, 100, 101) OR tbl_Assets.AssetStatusID = @ReqStatusID)' + CASE WHEN ISNULL(@Filter, N'') = N'' THEN N'' ELSE N' AND (' + @Filter + N')' END + N') AS PagedRows WHERE PagedRows.RowNum > (@CurrentPage - 1) * @PageSize AND PagedRows.RowNum <= @CurrentPage * @PageSize ORDER BY PagedRows.RowNum'
	EXEC sp_executesql @SQL, @Params, @Filter, @ReqStatusID, @SortBy, @SortOrder, @CurrentPage, @PageSize, @Total = @Total OUTPUT
END
GO

-- Asset search; @Filter is a condition on tbl_VersaAssets built by the search page.
CREATE PROCEDURE [dbo].[sp_VersaAsset_Search_By_Page]
	@Filter nvarchar(4000) = NULL,
	@ReqStatusID int = NULL,
	@ReqAssetTypeID int = NULL,
	@SortBy int = NULL,
	@SortOrder int = NULL,
	@CurrentPage int = NULL,
	@PageSize int = NULL,
	@TotalRecords int = NULL OUTPUT
AS
BEGIN
	SET NOCOUNT ON
	DECLARE @SQL nvarchar(max)
	DECLARE @Params nvarchar(max)
	DECLARE @Total int
	SET @Params = N'@Filter nvarchar(4000), @ReqStatusID int, @ReqAssetTypeID int, @SortBy int, @SortOrder int, @CurrentPage int, @PageSize int, @Total int OUTPUT'
	SET @SQL = N'SELECT @Total = COUNT(*) FROM tbl_VersaAssets' + N' WHERE (ISNULL(@ReqStatusID, 0) = 0 OR tbl_VersaAssets.AssetStatusID = @ReqStatusID) AND (ISNULL(@ReqAssetTypeID, 0) = 0 OR tbl_VersaAssets.AssetTypeID = @ReqAssetTypeID)' + CASE WHEN ISNULL(@Filter, N'') = N'' THEN N'' ELSE N' AND (' + @Filter + N')' END
	EXEC sp_executesql @SQL, @Params, @Filter, @ReqStatusID, @ReqAssetTypeID, @SortBy, @SortOrder, @CurrentPage, @PageSize, @Total = @Total OUTPUT
	SET @TotalRecords = @Total
	SET @SQL = N'SELECT * FROM (SELECT ROW_NUMBER() OVER (ORDER BY CASE WHEN @SortBy = 1 AND @SortOrder = 0 THEN tbl_VersaAssets.AssetDisplayID END, CASE WHEN @SortBy = 1 AND @SortOrder <> 0 THEN tbl_VersaAssets.AssetDisplayID END DESC, CASE WHEN @SortBy = 2 AND @SortOrder = 0 THEN tbl_VersaAssets.AssetTypeID END, CASE WHEN @SortBy = 2 AND @SortOrder <> 0 THEN tbl_VersaAssets.AssetTypeID END DESC, CASE WHEN @SortBy = 3 AND @SortOrder = 0 THEN tbl_VersaAssets.Model END, CASE WHEN @SortBy = 3 AND @SortOrder <> 0 THEN tbl_VersaAssets.Model END DESC, CASE WHEN @SortBy = 4 AND @SortOrder = 0 THEN tbl_VersaAssets.SerialNumber END, CASE WHEN @SortBy = 4 AND @SortOrder <> 0 THEN tbl_VersaAssets.SerialNumber END DESC, CASE WHEN @SortOrder <> 0 THEN tbl_VersaAssets.AssetID END DESC, tbl_VersaAssets.AssetID) AS RowNum, tbl_VersaAssets.AssetID, tbl_VersaAssets.AssetPID, tbl_VersaAssets.AssetDisplayID, tbl_VersaAssets.AssetTypeID, tbl_VersaAssets.AssetStatusID, tbl_VersaAssets.Model, tbl_VersaAssets.SerialNumber, tbl_VersaAssets.LastUpdated, (SELECT COUNT(*) FROM tbl_VersaAssets X WHERE X.AssetPID = tbl_VersaAssets.AssetID) AS NumChildAssets FROM tbl_VersaAssets' + N' WHERE (ISNULL(@ReqStatusID, 0) = 0 OR tbl_VersaAssets.AssetStatusID = @ReqStatusID) AND (ISNULL(@ReqAssetTypeID, 0) = 0 OR tbl_VersaAssets.AssetTypeID = @ReqAssetTypeID)' + CASE WHEN ISNULL(@Filter, N'') = N'' THEN N'' ELSE N' AND (' + @Filter + N')' END + N') AS PagedRows WHERE PagedRows.RowNum > (@CurrentPage - 1) * @PageSize AND PagedRows.RowNum <= @CurrentPage * @PageSize ORDER BY PagedRows.RowNum'
	EXEC sp_executesql @SQL, @Params, @Filter, @ReqStatusID, @ReqAssetTypeID, @SortBy, @SortOrder, @CurrentPage, @PageSize, @Total = @Total OUTPUT
END
GO

-- SLA mapping search; @Filter is a condition on tbl_SLAMapping.
CREATE PROCEDURE [dbo].[sp_SLA_Search_By_Page]
	@Filter nvarchar(4000) = NULL,
	@SortBy int = NULL,
	@SortOrder int = NULL,
	@CurrentPage int = NULL,
	@PageSize int = NULL,
	@TotalRecords int = NULL OUTPUT
AS
BEGIN
	SET NOCOUNT ON
	DECLARE @SQL nvarchar(max)
	DECLARE @Params nvarchar(max)
	DECLARE @Total int
	SET @Params = N'@Filter nvarchar(4000), @SortBy int, @SortOrder int, @CurrentPage int, @PageSize int, @Total int OUTPUT'
	SET @SQL = N'SELECT @Total = COUNT(*) FROM tbl_SLAMapping' + N' WHERE 1 = 1' + CASE WHEN ISNULL(@Filter, N'') = N'' THEN N'' ELSE N' AND (' + @Filter + N')' END
	EXEC sp_executesql @SQL, @Params, @Filter, @SortBy, @SortOrder, @CurrentPage, @PageSize, @Total = @Total OUTPUT
	SET @TotalRecords = @Total
	SET @SQL = N'SELECT * FROM (SELECT ROW_NUMBER() OVER (ORDER BY CASE WHEN @SortBy = 1 AND @SortOrder = 0 THEN SLA END, CASE WHEN @SortBy = 1 AND @SortOrder <> 0 THEN SLA END DESC, CASE WHEN @SortBy = 2 AND @SortOrder = 0 THEN Company END, CASE WHEN @SortBy = 2 AND @SortOrder <> 0 THEN Company END DESC, CASE WHEN @SortBy = 3 AND @SortOrder = 0 THEN Site END, CASE WHEN @SortBy = 3 AND @SortOrder <> 0 THEN Site END DESC, CASE WHEN @SortOrder <> 0 THEN SLA END DESC, SLA) AS RowNum, UID, SLA, Company, Site, BDivision, BDepartment, CostCentre FROM tbl_SLAMapping' + N' WHERE 1 = 1' + CASE WHEN ISNULL(@Filter, N'') = N'' THEN N'' ELSE N' AND (' + @Filter + N')' END + N') AS PagedRows WHERE PagedRows.RowNum > (@CurrentPage - 1) * @PageSize AND PagedRows.RowNum <= @CurrentPage * @PageSize ORDER BY PagedRows.RowNum'
	EXEC sp_executesql @SQL, @Params, @Filter, @SortBy, @SortOrder, @CurrentPage, @PageSize, @Total = @Total OUTPUT
END
GO

-- Software assets with their noise filter (VersaAsset_SMS_Software_Noise_Filter); @Filter is the page's condition on
-- tbl_VersaAssets and tbl_VersaAsset_SMS_Software_Noise. Sorted by 1 asset number, 2 asset ID.
CREATE PROCEDURE [dbo].[sp_SMS_Software_Noise_Filter_Search_By_Page]
	@Filter nvarchar(4000) = NULL,
	@SortBy int = NULL,
	@SortOrder int = NULL,
	@CurrentPage int = NULL,
	@PageSize int = NULL,
	@TotalRecords int = NULL OUTPUT
AS
BEGIN
	SET NOCOUNT ON
	DECLARE @SQL nvarchar(max)
	DECLARE @Params nvarchar(max)
	DECLARE @Total int
	SET @Params = N'@Filter nvarchar(4000), @SortBy int, @SortOrder int, @CurrentPage int, @PageSize int, @Total int OUTPUT'
	SET @SQL = N'SELECT @Total = COUNT(*) FROM tbl_VersaAssets INNER JOIN tbl_VersaAsset_SMS_Software ON tbl_VersaAsset_SMS_Software.AssetID = tbl_VersaAssets.AssetID LEFT OUTER JOIN tbl_VersaAsset_SMS_Software_Noise ON tbl_VersaAsset_SMS_Software_Noise.AssetID = tbl_VersaAssets.AssetID' + N' WHERE 1 = 1' + CASE WHEN ISNULL(@Filter, N'') = N'' THEN N'' ELSE N' AND (' + @Filter + N')' END
	EXEC sp_executesql @SQL, @Params, @Filter, @SortBy, @SortOrder, @CurrentPage, @PageSize, @Total = @Total OUTPUT
	SET @TotalRecords = @Total
	SET @SQL = N'SELECT * FROM (SELECT ROW_NUMBER() OVER (ORDER BY CASE WHEN @SortBy = 2 AND @SortOrder = 0 THEN tbl_VersaAssets.AssetDisplayID END, CASE WHEN @SortBy = 2 AND @SortOrder <> 0 THEN tbl_VersaAssets.AssetDisplayID END DESC, CASE WHEN @SortOrder <> 0 THEN tbl_VersaAssets.AssetID END DESC, tbl_VersaAssets.AssetID) AS RowNum, tbl_VersaAssets.AssetID, tbl_VersaAssets.AssetDisplayID, tbl_VersaAsset_SMS_Software_Noise.NoiseFilterID FROM tbl_VersaAssets INNER JOIN tbl_VersaAsset_SMS_Software ON tbl_VersaAsset_SMS_Software.AssetID = tbl_VersaAssets.AssetID LEFT OUTER JOIN tbl_VersaAsset_SMS_Software_Noise ON tbl_VersaAsset_SMS_Software_Noise.AssetID = tbl_VersaAssets.AssetID' + N' WHERE 1 = 1' + CASE WHEN ISNULL(@Filter, N'') = N'' THEN N'' ELSE N' AND (' + @Filter + N')' END + N') AS PagedRows WHERE PagedRows.RowNum > (@CurrentPage - 1) * @PageSize AND PagedRows.RowNum <= @CurrentPage * @PageSize ORDER BY PagedRows.RowNum'
	EXEC sp_executesql @SQL, @Params, @Filter, @SortBy, @SortOrder, @CurrentPage, @PageSize, @Total = @Total OUTPUT
END
GO

-- Calls, problems and change requests linked to an asset.
CREATE PROCEDURE [dbo].[sp_Get_Records_For_VersaAsset_By_Page]
	@ReqAssetID int = NULL,
	@SortBy int = NULL,
	@SortOrder int = NULL,
	@CurrentPage int = NULL,
	@PageSize int = NULL,
	@TotalRecords int = NULL OUTPUT
AS
BEGIN
	SET NOCOUNT ON
	SELECT @TotalRecords = COUNT(*) FROM tbl_RecordAssets L LEFT OUTER JOIN tbl_VersaAssets A ON A.AssetID = L.AssetID LEFT OUTER JOIN tbl_Calls C ON L.RecordTypeID = 1 AND C.CallID = L.RecordID LEFT OUTER JOIN tbl_CallStatus CS ON CS.CallStatusID = C.CallStatusID LEFT OUTER JOIN tbl_Problems PR ON L.RecordTypeID = 4 AND PR.ProblemID = L.RecordID LEFT OUTER JOIN tbl_ProblemStatus PS ON PS.ProblemStatusID = PR.ProblemStatusID LEFT OUTER JOIN tbl_ChangeRequests CR ON L.RecordTypeID = 8 AND CR.ChangeRequestID = L.RecordID LEFT OUTER JOIN tbl_ChangeRequestStatus RS ON RS.ChangeRequestStatusID = CR.ChangeRequestStatusID WHERE L.AssetID = @ReqAssetID AND ISNULL(L.Removed, 0) = 0
	SELECT * FROM (SELECT ROW_NUMBER() OVER (ORDER BY CASE WHEN @SortBy = 1 AND @SortOrder = 0 THEN L.RecordID END, CASE WHEN @SortBy = 1 AND @SortOrder <> 0 THEN L.RecordID END DESC, CASE WHEN @SortBy = 2 AND @SortOrder = 0 THEN L.RecordTypeID END, CASE WHEN @SortBy = 2 AND @SortOrder <> 0 THEN L.RecordTypeID END DESC, CASE WHEN @SortOrder <> 0 THEN L.RecordID END DESC, L.RecordID) AS RowNum, L.AssetID, A.AssetDisplayID, L.RecordID, L.RecordTypeID, COALESCE(C.DateEntered, PR.DateEntered, CR.DateEntered) AS DateEntered, COALESCE(C.DueDate, PR.DueDate, CR.DueDate) AS DueDate, COALESCE(C.LastUpdated, PR.LastUpdated, CR.LastUpdated) AS LastUpdated, COALESCE(C.CallStatusID, PR.ProblemStatusID, CR.ChangeRequestStatusID) AS StatusID, COALESCE(CS.CallStatusTitle, PS.ProblemStatusTitle, RS.ChangeRequestStatusTitle) AS Status
		FROM tbl_RecordAssets L LEFT OUTER JOIN tbl_VersaAssets A ON A.AssetID = L.AssetID LEFT OUTER JOIN tbl_Calls C ON L.RecordTypeID = 1 AND C.CallID = L.RecordID LEFT OUTER JOIN tbl_CallStatus CS ON CS.CallStatusID = C.CallStatusID LEFT OUTER JOIN tbl_Problems PR ON L.RecordTypeID = 4 AND PR.ProblemID = L.RecordID LEFT OUTER JOIN tbl_ProblemStatus PS ON PS.ProblemStatusID = PR.ProblemStatusID LEFT OUTER JOIN tbl_ChangeRequests CR ON L.RecordTypeID = 8 AND CR.ChangeRequestID = L.RecordID LEFT OUTER JOIN tbl_ChangeRequestStatus RS ON RS.ChangeRequestStatusID = CR.ChangeRequestStatusID WHERE L.AssetID = @ReqAssetID AND ISNULL(L.Removed, 0) = 0) AS PagedRows
	WHERE PagedRows.RowNum > (@CurrentPage - 1) * @PageSize AND PagedRows.RowNum <= @CurrentPage * @PageSize
	ORDER BY PagedRows.RowNum
END
GO

-- Assets linked to one call, problem or change request.
CREATE PROCEDURE [dbo].[sp_Get_VersaAssets_For_Record_By_Page]
	@ReqRecordID int = NULL,
	@ReqRecordTypeID int = NULL,
	@SortBy int = NULL,
	@SortOrder int = NULL,
	@CurrentPage int = NULL,
	@PageSize int = NULL,
	@TotalRecords int = NULL OUTPUT
AS
BEGIN
	SET NOCOUNT ON
	SELECT @TotalRecords = COUNT(*) FROM tbl_RecordAssets L INNER JOIN tbl_VersaAssets A ON A.AssetID = L.AssetID LEFT OUTER JOIN tbl_VersaAssetStatus S ON S.AssetStatusID = A.AssetStatusID WHERE L.RecordID = @ReqRecordID AND L.RecordTypeID = @ReqRecordTypeID AND ISNULL(L.Removed, 0) = 0
	SELECT * FROM (SELECT ROW_NUMBER() OVER (ORDER BY CASE WHEN @SortBy = 1 AND @SortOrder = 0 THEN A.AssetDisplayID END, CASE WHEN @SortBy = 1 AND @SortOrder <> 0 THEN A.AssetDisplayID END DESC, CASE WHEN @SortBy = 2 AND @SortOrder = 0 THEN S.AssetStatus END, CASE WHEN @SortBy = 2 AND @SortOrder <> 0 THEN S.AssetStatus END DESC, CASE WHEN @SortOrder <> 0 THEN L.AssetID END DESC, L.AssetID) AS RowNum, L.AssetID, A.AssetDisplayID, L.RecordID, L.RecordTypeID, A.DateEntered, A.WarrantyExpiryDate AS DueDate, A.LastUpdated, A.AssetStatusID AS StatusID, S.AssetStatus AS Status
		FROM tbl_RecordAssets L INNER JOIN tbl_VersaAssets A ON A.AssetID = L.AssetID LEFT OUTER JOIN tbl_VersaAssetStatus S ON S.AssetStatusID = A.AssetStatusID WHERE L.RecordID = @ReqRecordID AND L.RecordTypeID = @ReqRecordTypeID AND ISNULL(L.Removed, 0) = 0) AS PagedRows
	WHERE PagedRows.RowNum > (@CurrentPage - 1) * @PageSize AND PagedRows.RowNum <= @CurrentPage * @PageSize
	ORDER BY PagedRows.RowNum
END
GO

-- Calls linked to a scanned computer (tbl_RecordAssets, record type 1, as Call_IxvadorAssets links them).
CREATE PROCEDURE [dbo].[sp_Get_Calls_For_IxvadorAsset_By_Page]
	@ReqAssetID int = NULL,
	@SortBy int = NULL,
	@SortOrder int = NULL,
	@CurrentPage int = NULL,
	@PageSize int = NULL,
	@TotalRecords int = NULL OUTPUT
AS
BEGIN
	SET NOCOUNT ON
	SELECT @TotalRecords = COUNT(*) FROM tbl_RecordAssets L INNER JOIN tbl_Calls C ON C.CallID = L.RecordID AND L.RecordTypeID = 1 LEFT OUTER JOIN tbl_IxvadorAssets A ON A.AssetID = L.AssetID LEFT OUTER JOIN tbl_CallStatus S ON S.CallStatusID = C.CallStatusID WHERE L.AssetID = @ReqAssetID AND ISNULL(L.Removed, 0) = 0
	SELECT * FROM (SELECT ROW_NUMBER() OVER (ORDER BY CASE WHEN @SortBy = 1 AND @SortOrder = 0 THEN C.CallID END, CASE WHEN @SortBy = 1 AND @SortOrder <> 0 THEN C.CallID END DESC, CASE WHEN @SortBy = 2 AND @SortOrder = 0 THEN S.CallStatusTitle END, CASE WHEN @SortBy = 2 AND @SortOrder <> 0 THEN S.CallStatusTitle END DESC, CASE WHEN @SortBy = 3 AND @SortOrder = 0 THEN C.DateEntered END, CASE WHEN @SortBy = 3 AND @SortOrder <> 0 THEN C.DateEntered END DESC, CASE WHEN @SortOrder <> 0 THEN C.CallID END DESC, C.CallID) AS RowNum, L.AssetID, A.AssetDisplayID, C.CallID, C.CallStatusID, S.CallStatusTitle, C.DateEntered, C.DueDate, C.LastUpdated
		FROM tbl_RecordAssets L INNER JOIN tbl_Calls C ON C.CallID = L.RecordID AND L.RecordTypeID = 1 LEFT OUTER JOIN tbl_IxvadorAssets A ON A.AssetID = L.AssetID LEFT OUTER JOIN tbl_CallStatus S ON S.CallStatusID = C.CallStatusID WHERE L.AssetID = @ReqAssetID AND ISNULL(L.Removed, 0) = 0) AS PagedRows
	WHERE PagedRows.RowNum > (@CurrentPage - 1) * @PageSize AND PagedRows.RowNum <= @CurrentPage * @PageSize
	ORDER BY PagedRows.RowNum
END
GO

-- Scanned computers linked to a call.
CREATE PROCEDURE [dbo].[sp_Get_IxvadorAssets_For_Call_By_Page]
	@ReqCallID int = NULL,
	@SortBy int = NULL,
	@SortOrder int = NULL,
	@CurrentPage int = NULL,
	@PageSize int = NULL,
	@TotalRecords int = NULL OUTPUT
AS
BEGIN
	SET NOCOUNT ON
	SELECT @TotalRecords = COUNT(*) FROM tbl_RecordAssets L INNER JOIN tbl_Calls C ON C.CallID = L.RecordID AND L.RecordTypeID = 1 LEFT OUTER JOIN tbl_IxvadorAssets A ON A.AssetID = L.AssetID LEFT OUTER JOIN tbl_CallStatus S ON S.CallStatusID = C.CallStatusID WHERE L.RecordID = @ReqCallID AND ISNULL(L.Removed, 0) = 0
	SELECT * FROM (SELECT ROW_NUMBER() OVER (ORDER BY CASE WHEN @SortBy = 1 AND @SortOrder = 0 THEN A.AssetDisplayID END, CASE WHEN @SortBy = 1 AND @SortOrder <> 0 THEN A.AssetDisplayID END DESC, CASE WHEN @SortBy = 2 AND @SortOrder = 0 THEN A.LastUpdated END, CASE WHEN @SortBy = 2 AND @SortOrder <> 0 THEN A.LastUpdated END DESC, CASE WHEN @SortOrder <> 0 THEN L.AssetID END DESC, L.AssetID) AS RowNum, L.AssetID, A.AssetDisplayID, C.CallID, C.CallStatusID, S.CallStatusTitle, C.DateEntered, C.DueDate, A.LastUpdated
		FROM tbl_RecordAssets L INNER JOIN tbl_Calls C ON C.CallID = L.RecordID AND L.RecordTypeID = 1 LEFT OUTER JOIN tbl_IxvadorAssets A ON A.AssetID = L.AssetID LEFT OUTER JOIN tbl_CallStatus S ON S.CallStatusID = C.CallStatusID WHERE L.RecordID = @ReqCallID AND ISNULL(L.Removed, 0) = 0) AS PagedRows
	WHERE PagedRows.RowNum > (@CurrentPage - 1) * @PageSize AND PagedRows.RowNum <= @CurrentPage * @PageSize
	ORDER BY PagedRows.RowNum
END
GO

-- Scanned computers of a CRM organisation or contact; @ReqStatusID 100 (velverex_assets' every status) or 0
-- takes all, a GUID of '' or 'NA' (the page's none) any organisation or contact.
CREATE PROCEDURE [dbo].[sp_Get_VelveRex_IxvadorAssets_By_Page]
	@ReqCompanyIDGUID varchar(4000) = NULL,
	@ReqContactIDGUID varchar(4000) = NULL,
	@ReqStatusID int = NULL,
	@SortBy int = NULL,
	@SortOrder int = NULL,
	@CurrentPage int = NULL,
	@PageSize int = NULL,
	@TotalRecords int = NULL OUTPUT
AS
BEGIN
	SET NOCOUNT ON
	SELECT @TotalRecords = COUNT(*) FROM tbl_IxvadorAssets A WHERE (ISNULL(@ReqCompanyIDGUID, '') IN ('', 'NA') OR A.CompanyIDGUID = @ReqCompanyIDGUID) AND (ISNULL(@ReqContactIDGUID, '') IN ('', 'NA') OR A.ContactIDGUID = @ReqContactIDGUID) AND (ISNULL(@ReqStatusID, 0) IN (0, 100) OR A.AssetStatusID = @ReqStatusID)
	SELECT * FROM (SELECT ROW_NUMBER() OVER (ORDER BY CASE WHEN @SortBy = 1 AND @SortOrder = 0 THEN A.AssetDisplayID END, CASE WHEN @SortBy = 1 AND @SortOrder <> 0 THEN A.AssetDisplayID END DESC, CASE WHEN @SortBy = 2 AND @SortOrder = 0 THEN A.ComputerName END, CASE WHEN @SortBy = 2 AND @SortOrder <> 0 THEN A.ComputerName END DESC, CASE WHEN @SortBy = 3 AND @SortOrder = 0 THEN A.Model END, CASE WHEN @SortBy = 3 AND @SortOrder <> 0 THEN A.Model END DESC, CASE WHEN @SortOrder <> 0 THEN A.AssetID END DESC, A.AssetID) AS RowNum, A.AssetID, A.AssetDisplayID, A.AssetTypeID, A.AssetStatusID, A.ComputerName, A.Model, A.SerialNumber, A.LastUpdated
		FROM tbl_IxvadorAssets A WHERE (ISNULL(@ReqCompanyIDGUID, '') IN ('', 'NA') OR A.CompanyIDGUID = @ReqCompanyIDGUID) AND (ISNULL(@ReqContactIDGUID, '') IN ('', 'NA') OR A.ContactIDGUID = @ReqContactIDGUID) AND (ISNULL(@ReqStatusID, 0) IN (0, 100) OR A.AssetStatusID = @ReqStatusID)) AS PagedRows
	WHERE PagedRows.RowNum > (@CurrentPage - 1) * @PageSize AND PagedRows.RowNum <= @CurrentPage * @PageSize
	ORDER BY PagedRows.RowNum
END
GO

-- Quotes of a CRM contact.
CREATE PROCEDURE [dbo].[sp_Get_VelveRex_Quotes_By_Page]
	@ReqContactIDGUID varchar(4000) = NULL,
	@SortBy int = NULL,
	@SortOrder int = NULL,
	@CurrentPage int = NULL,
	@PageSize int = NULL,
	@TotalRecords int = NULL OUTPUT
AS
BEGIN
	SET NOCOUNT ON
	SELECT @TotalRecords = COUNT(*) FROM tbl_VCRMQuotes WHERE (ISNULL(@ReqContactIDGUID, '') = '' OR ContactID = @ReqContactIDGUID)
	SELECT * FROM (SELECT ROW_NUMBER() OVER (ORDER BY CASE WHEN @SortBy = 1 AND @SortOrder = 0 THEN Name END, CASE WHEN @SortBy = 1 AND @SortOrder <> 0 THEN Name END DESC, CASE WHEN @SortBy = 2 AND @SortOrder = 0 THEN QuoteStatusID END, CASE WHEN @SortBy = 2 AND @SortOrder <> 0 THEN QuoteStatusID END DESC, CASE WHEN @SortBy = 3 AND @SortOrder = 0 THEN QuoteTotal END, CASE WHEN @SortBy = 3 AND @SortOrder <> 0 THEN QuoteTotal END DESC, CASE WHEN @SortBy = 4 AND @SortOrder = 0 THEN LastUpdated END, CASE WHEN @SortBy = 4 AND @SortOrder <> 0 THEN LastUpdated END DESC, CASE WHEN @SortOrder <> 0 THEN QuoteID END DESC, QuoteID) AS RowNum, QuoteID, Name, QuoteStatusID, QuoteTotal, LastUpdated
		FROM tbl_VCRMQuotes WHERE (ISNULL(@ReqContactIDGUID, '') = '' OR ContactID = @ReqContactIDGUID)) AS PagedRows
	WHERE PagedRows.RowNum > (@CurrentPage - 1) * @PageSize AND PagedRows.RowNum <= @CurrentPage * @PageSize
	ORDER BY PagedRows.RowNum
END
GO

-- Records linked to a record, with the dates of the linked calls, problems or change requests.
CREATE PROCEDURE [dbo].[sp_Get_RecordLinks_By_Page]
	@RecordID int = NULL,
	@RecordTypeID int = NULL,
	@SortBy int = NULL,
	@SortOrder int = NULL,
	@CurrentPage int = NULL,
	@PageSize int = NULL,
	@TotalRecords int = NULL OUTPUT
AS
BEGIN
	SET NOCOUNT ON
	SELECT @TotalRecords = COUNT(*) FROM tbl_RecordLinks L LEFT OUTER JOIN tbl_Calls C ON L.RecordLinkTypeID = 1 AND C.CallID = L.RecordLinkID LEFT OUTER JOIN tbl_Problems PR ON L.RecordLinkTypeID = 4 AND PR.ProblemID = L.RecordLinkID LEFT OUTER JOIN tbl_ChangeRequests CR ON L.RecordLinkTypeID = 8 AND CR.ChangeRequestID = L.RecordLinkID WHERE L.RecordID = @RecordID AND L.RecordTypeID = @RecordTypeID
	SELECT * FROM (SELECT ROW_NUMBER() OVER (ORDER BY CASE WHEN @SortBy = 1 AND @SortOrder = 0 THEN L.RecordLinkID END, CASE WHEN @SortBy = 1 AND @SortOrder <> 0 THEN L.RecordLinkID END DESC, CASE WHEN @SortBy = 2 AND @SortOrder = 0 THEN L.RecordLinkTypeID END, CASE WHEN @SortBy = 2 AND @SortOrder <> 0 THEN L.RecordLinkTypeID END DESC, CASE WHEN @SortOrder <> 0 THEN L.RecordLinkID END DESC, L.RecordLinkID) AS RowNum, L.RecordLinkID, L.RecordLinkTypeID, COALESCE(C.DateEntered, PR.DateEntered, CR.DateEntered) AS DateEntered, COALESCE(C.DueDate, PR.DueDate, CR.DueDate) AS DueDate
		FROM tbl_RecordLinks L LEFT OUTER JOIN tbl_Calls C ON L.RecordLinkTypeID = 1 AND C.CallID = L.RecordLinkID LEFT OUTER JOIN tbl_Problems PR ON L.RecordLinkTypeID = 4 AND PR.ProblemID = L.RecordLinkID LEFT OUTER JOIN tbl_ChangeRequests CR ON L.RecordLinkTypeID = 8 AND CR.ChangeRequestID = L.RecordLinkID WHERE L.RecordID = @RecordID AND L.RecordTypeID = @RecordTypeID) AS PagedRows
	WHERE PagedRows.RowNum > (@CurrentPage - 1) * @PageSize AND PagedRows.RowNum <= @CurrentPage * @PageSize
	ORDER BY PagedRows.RowNum
END
GO

-- Documents and folders of one folder of the document library.
CREATE PROCEDURE [dbo].[sp_Get_Documents_By_Page]
	@ReqParentID int = NULL,
	@SortBy int = NULL,
	@SortOrder int = NULL,
	@CurrentPage int = NULL,
	@PageSize int = NULL,
	@TotalRecords int = NULL OUTPUT
AS
BEGIN
	SET NOCOUNT ON
	SELECT @TotalRecords = COUNT(*) FROM tbl_Documents WHERE ISNULL(ParentID, 0) = ISNULL(@ReqParentID, 0)
	SELECT * FROM (SELECT ROW_NUMBER() OVER (ORDER BY CASE WHEN @SortBy = 1 AND @SortOrder = 0 THEN Filename END, CASE WHEN @SortBy = 1 AND @SortOrder <> 0 THEN Filename END DESC, CASE WHEN @SortBy = 2 AND @SortOrder = 0 THEN FileSize END, CASE WHEN @SortBy = 2 AND @SortOrder <> 0 THEN FileSize END DESC, CASE WHEN @SortBy = 3 AND @SortOrder = 0 THEN LastUpdated END, CASE WHEN @SortBy = 3 AND @SortOrder <> 0 THEN LastUpdated END DESC, CASE WHEN @SortOrder <> 0 THEN DocumentID END DESC, DocumentID) AS RowNum, DocumentID, ParentID, TypeID, Filename, FileSize, Version, DateEntered, LastUpdated
		FROM tbl_Documents WHERE ISNULL(ParentID, 0) = ISNULL(@ReqParentID, 0)) AS PagedRows
	WHERE PagedRows.RowNum > (@CurrentPage - 1) * @PageSize AND PagedRows.RowNum <= @CurrentPage * @PageSize
	ORDER BY PagedRows.RowNum
END
GO

-- Software products found on one computer of the SMS inventory.
CREATE PROCEDURE [dbo].[sp_Get_SMS_PC_Software_Inventory_By_Page]
	@ReqClientID int = NULL,
	@SortBy int = NULL,
	@SortOrder int = NULL,
	@CurrentPage int = NULL,
	@PageSize int = NULL,
	@TotalRecords int = NULL OUTPUT
AS
BEGIN
	SET NOCOUNT ON
	SELECT @TotalRecords = COUNT(*) FROM (SELECT DISTINCT P.ProductId, P.ProductName, P.ProductVersion FROM SoftwareInventory I INNER JOIN SoftwareProduct P ON P.ProductId = I.ProductId WHERE I.ClientId = @ReqClientID) AS DISTINCT_P 
	SELECT * FROM (SELECT ROW_NUMBER() OVER (ORDER BY CASE WHEN @SortBy = 1 AND @SortOrder = 0 THEN DISTINCT_P.ProductName END, CASE WHEN @SortBy = 1 AND @SortOrder <> 0 THEN DISTINCT_P.ProductName END DESC, CASE WHEN @SortBy = 2 AND @SortOrder = 0 THEN DISTINCT_P.ProductVersion END, CASE WHEN @SortBy = 2 AND @SortOrder <> 0 THEN DISTINCT_P.ProductVersion END DESC, CASE WHEN @SortOrder <> 0 THEN DISTINCT_P.ProductName END DESC, DISTINCT_P.ProductName) AS RowNum, DISTINCT_P.ProductId, DISTINCT_P.ProductName, DISTINCT_P.ProductVersion
		FROM (SELECT DISTINCT P.ProductId, P.ProductName, P.ProductVersion FROM SoftwareInventory I INNER JOIN SoftwareProduct P ON P.ProductId = I.ProductId WHERE I.ClientId = @ReqClientID) AS DISTINCT_P ) AS PagedRows
	WHERE PagedRows.RowNum > (@CurrentPage - 1) * @PageSize AND PagedRows.RowNum <= @CurrentPage * @PageSize
	ORDER BY PagedRows.RowNum
END
GO

-- Files of one software product found on one computer of the SMS inventory.
CREATE PROCEDURE [dbo].[sp_Get_SMS_PC_Software_Product_Components_By_Page]
	@ReqClientID int = NULL,
	@ReqProductID int = NULL,
	@SortBy int = NULL,
	@SortOrder int = NULL,
	@CurrentPage int = NULL,
	@PageSize int = NULL,
	@TotalRecords int = NULL OUTPUT
AS
BEGIN
	SET NOCOUNT ON
	SELECT @TotalRecords = COUNT(*) FROM SoftwareInventory I INNER JOIN SoftwareFile F ON F.FileId = I.FileId WHERE I.ClientId = @ReqClientID AND I.ProductId = @ReqProductID
	SELECT * FROM (SELECT ROW_NUMBER() OVER (ORDER BY CASE WHEN @SortBy = 1 AND @SortOrder = 0 THEN F.FileName END, CASE WHEN @SortBy = 1 AND @SortOrder <> 0 THEN F.FileName END DESC, CASE WHEN @SortOrder <> 0 THEN F.FileName END DESC, F.FileName) AS RowNum, F.FileId, F.FileName, F.ProductId
		FROM SoftwareInventory I INNER JOIN SoftwareFile F ON F.FileId = I.FileId WHERE I.ClientId = @ReqClientID AND I.ProductId = @ReqProductID) AS PagedRows
	WHERE PagedRows.RowNum > (@CurrentPage - 1) * @PageSize AND PagedRows.RowNum <= @CurrentPage * @PageSize
	ORDER BY PagedRows.RowNum
END
GO

-- Computers of the asset register among the SMS clients listed in @ReqClientIDs.
CREATE PROCEDURE [dbo].[sp_Get_SMS_PCs_For_Software_License_By_Page]
	@ReqClientIDs nvarchar(4000) = NULL,
	@SortBy int = NULL,
	@SortOrder int = NULL,
	@CurrentPage int = NULL,
	@PageSize int = NULL,
	@TotalRecords int = NULL OUTPUT
AS
BEGIN
	SET NOCOUNT ON
	SELECT @TotalRecords = COUNT(*) FROM tbl_VersaAssets A WHERE (',' + ISNULL(@ReqClientIDs, N'') + ',') LIKE ('%,' + CAST(A.SMSID AS varchar(10)) + ',%')
	SELECT * FROM (SELECT ROW_NUMBER() OVER (ORDER BY CASE WHEN @SortBy = 1 AND @SortOrder = 0 THEN A.AssetDisplayID END, CASE WHEN @SortBy = 1 AND @SortOrder <> 0 THEN A.AssetDisplayID END DESC, CASE WHEN @SortBy = 2 AND @SortOrder = 0 THEN A.ComputerName END, CASE WHEN @SortBy = 2 AND @SortOrder <> 0 THEN A.ComputerName END DESC, CASE WHEN @SortOrder <> 0 THEN A.AssetID END DESC, A.AssetID) AS RowNum, A.AssetID, A.SMSID AS ClientID, A.AssetDisplayID, A.ComputerName
		FROM tbl_VersaAssets A WHERE (',' + ISNULL(@ReqClientIDs, N'') + ',') LIKE ('%,' + CAST(A.SMSID AS varchar(10)) + ',%')) AS PagedRows
	WHERE PagedRows.RowNum > (@CurrentPage - 1) * @PageSize AND PagedRows.RowNum <= @CurrentPage * @PageSize
	ORDER BY PagedRows.RowNum
END
GO

-- Scanned computers that have a file of one software product.
CREATE PROCEDURE [dbo].[sp_ixvadorAssets_Get_PCs_For_Software_License_By_Page]
	@ReqAssetID int = NULL,
	@SortBy int = NULL,
	@SortOrder int = NULL,
	@CurrentPage int = NULL,
	@PageSize int = NULL,
	@TotalRecords int = NULL OUTPUT
AS
BEGIN
	SET NOCOUNT ON
	SELECT @TotalRecords = COUNT(*) FROM tbl_IxvadorAssets A WHERE A.AssetID IN (SELECT I.ClientID FROM tbl_IxvadorAssets_Agent_Software_Inventory I WHERE I.AssetID = @ReqAssetID)
	SELECT * FROM (SELECT ROW_NUMBER() OVER (ORDER BY CASE WHEN @SortBy = 1 AND @SortOrder = 0 THEN A.AssetDisplayID END, CASE WHEN @SortBy = 1 AND @SortOrder <> 0 THEN A.AssetDisplayID END DESC, CASE WHEN @SortBy = 2 AND @SortOrder = 0 THEN A.ComputerName END, CASE WHEN @SortBy = 2 AND @SortOrder <> 0 THEN A.ComputerName END DESC, CASE WHEN @SortOrder <> 0 THEN A.AssetID END DESC, A.AssetID) AS RowNum, A.AssetID, A.AssetDisplayID, A.ComputerName, A.LastUpdated
		FROM tbl_IxvadorAssets A WHERE A.AssetID IN (SELECT I.ClientID FROM tbl_IxvadorAssets_Agent_Software_Inventory I WHERE I.AssetID = @ReqAssetID)) AS PagedRows
	WHERE PagedRows.RowNum > (@CurrentPage - 1) * @PageSize AND PagedRows.RowNum <= @CurrentPage * @PageSize
	ORDER BY PagedRows.RowNum
END
GO

-- Software products found on one scanned computer.
CREATE PROCEDURE [dbo].[sp_versaAssets_Get_PC_Software_Inventory_By_Page]
	@ReqClientID int = NULL,
	@SortBy int = NULL,
	@SortOrder int = NULL,
	@CurrentPage int = NULL,
	@PageSize int = NULL,
	@TotalRecords int = NULL OUTPUT
AS
BEGIN
	SET NOCOUNT ON
	SELECT @TotalRecords = COUNT(*) FROM (SELECT DISTINCT P.AssetID AS ProductId, P.ProductName, P.ProductVersion FROM tbl_IxvadorAssets_Agent_Software_Inventory I INNER JOIN tbl_IxvadorAssets_Agent_Software_Product P ON P.AssetID = I.AssetID WHERE I.ClientID = @ReqClientID) AS DISTINCT_P 
	SELECT * FROM (SELECT ROW_NUMBER() OVER (ORDER BY CASE WHEN @SortBy = 1 AND @SortOrder = 0 THEN DISTINCT_P.ProductName END, CASE WHEN @SortBy = 1 AND @SortOrder <> 0 THEN DISTINCT_P.ProductName END DESC, CASE WHEN @SortBy = 2 AND @SortOrder = 0 THEN DISTINCT_P.ProductVersion END, CASE WHEN @SortBy = 2 AND @SortOrder <> 0 THEN DISTINCT_P.ProductVersion END DESC, CASE WHEN @SortOrder <> 0 THEN DISTINCT_P.ProductName END DESC, DISTINCT_P.ProductName) AS RowNum, DISTINCT_P.ProductId, DISTINCT_P.ProductName, DISTINCT_P.ProductVersion
		FROM (SELECT DISTINCT P.AssetID AS ProductId, P.ProductName, P.ProductVersion FROM tbl_IxvadorAssets_Agent_Software_Inventory I INNER JOIN tbl_IxvadorAssets_Agent_Software_Product P ON P.AssetID = I.AssetID WHERE I.ClientID = @ReqClientID) AS DISTINCT_P ) AS PagedRows
	WHERE PagedRows.RowNum > (@CurrentPage - 1) * @PageSize AND PagedRows.RowNum <= @CurrentPage * @PageSize
	ORDER BY PagedRows.RowNum
END
GO

-- Calls of a portal client: logged by the client (by e-mail), or as second requestor when allowed. @SortBy is the key of the portal's column headers (calls.aspx): 1 call no., 2 status, 3 priority, 4 due date, 10 logged.
CREATE PROCEDURE [dbo].[sp_Get_Client_Calls_By_Page]
	@PrimaryEmail nvarchar(4000) = NULL,
	@AliasEmail nvarchar(4000) = NULL,
	@AllowSecondaryRequestor int = NULL,
	@AllowedQueues nvarchar(4000) = NULL,
	@ReqStatusID int = NULL,
	@SortBy int = NULL,
	@SortOrder int = NULL,
	@CurrentPage int = NULL,
	@PageSize int = NULL,
	@TotalRecords int = NULL OUTPUT
AS
BEGIN
	SET NOCOUNT ON
	SELECT @TotalRecords = COUNT(*) FROM tbl_Calls R LEFT OUTER JOIN tbl_CallStatus S ON S.CallStatusID = R.CallStatusID WHERE (ISNULL(@AllowedQueues, N'') = N'' OR (',' + @AllowedQueues + ',') LIKE ('%,' + CAST(R.QueueID AS varchar(10)) + ',%')) AND (ISNULL(@ReqStatusID, 0) = 0 OR (@ReqStatusID = 100 AND R.CallStatusID IN (1, 2, 4, 5, 7)) OR R.CallStatusID = @ReqStatusID) AND (R.Email = @PrimaryEmail OR (ISNULL(@AliasEmail, N'') <> N'' AND R.Email = @AliasEmail) OR (ISNULL(@AllowSecondaryRequestor, 0) = 1 AND (R.ReqEmail = @PrimaryEmail OR R.ReqEmail = @AliasEmail)))
	SELECT * FROM (SELECT ROW_NUMBER() OVER (ORDER BY CASE WHEN @SortBy = 1 AND @SortOrder = 0 THEN R.CallID END, CASE WHEN @SortBy = 1 AND @SortOrder <> 0 THEN R.CallID END DESC, CASE WHEN @SortBy = 2 AND @SortOrder = 0 THEN S.CallStatusTitle END, CASE WHEN @SortBy = 2 AND @SortOrder <> 0 THEN S.CallStatusTitle END DESC, CASE WHEN @SortBy = 3 AND @SortOrder = 0 THEN R.PriorityID END, CASE WHEN @SortBy = 3 AND @SortOrder <> 0 THEN R.PriorityID END DESC, CASE WHEN @SortBy = 4 AND @SortOrder = 0 THEN R.DueDate END, CASE WHEN @SortBy = 4 AND @SortOrder <> 0 THEN R.DueDate END DESC, CASE WHEN @SortBy = 10 AND @SortOrder = 0 THEN R.DateEntered END, CASE WHEN @SortBy = 10 AND @SortOrder <> 0 THEN R.DateEntered END DESC, CASE WHEN @SortOrder <> 0 THEN R.CallID END DESC, R.CallID) AS RowNum, R.CallID, R.CallStatusID, S.CallStatusTitle, R.Subject, R.DateEntered, R.DueDate, R.QueueID, (SELECT COUNT(*) FROM tbl_CallAuditAttach X WHERE X.CallID = R.CallID) AS NumAtt
		FROM tbl_Calls R LEFT OUTER JOIN tbl_CallStatus S ON S.CallStatusID = R.CallStatusID WHERE (ISNULL(@AllowedQueues, N'') = N'' OR (',' + @AllowedQueues + ',') LIKE ('%,' + CAST(R.QueueID AS varchar(10)) + ',%')) AND (ISNULL(@ReqStatusID, 0) = 0 OR (@ReqStatusID = 100 AND R.CallStatusID IN (1, 2, 4, 5, 7)) OR R.CallStatusID = @ReqStatusID) AND (R.Email = @PrimaryEmail OR (ISNULL(@AliasEmail, N'') <> N'' AND R.Email = @AliasEmail) OR (ISNULL(@AllowSecondaryRequestor, 0) = 1 AND (R.ReqEmail = @PrimaryEmail OR R.ReqEmail = @AliasEmail)))) AS PagedRows
	WHERE PagedRows.RowNum > (@CurrentPage - 1) * @PageSize AND PagedRows.RowNum <= @CurrentPage * @PageSize
	ORDER BY PagedRows.RowNum
END
GO

-- Calls of a portal client matched on up to five requestor fields given by the portal's custom filter.
CREATE PROCEDURE [dbo].[sp_Get_Client_Calls_Custom_Filter_By_Page]
	@Filter1 nvarchar(4000) = NULL,
	@Filter2 nvarchar(4000) = NULL,
	@Filter3 nvarchar(4000) = NULL,
	@Filter4 nvarchar(4000) = NULL,
	@Filter5 nvarchar(4000) = NULL,
	@AllowedQueues nvarchar(4000) = NULL,
	@ReqStatusID int = NULL,
	@SortBy int = NULL,
	@SortOrder int = NULL,
	@CurrentPage int = NULL,
	@PageSize int = NULL,
	@TotalRecords int = NULL OUTPUT
AS
BEGIN
	SET NOCOUNT ON
	SELECT @TotalRecords = COUNT(*) FROM tbl_Calls R LEFT OUTER JOIN tbl_CallStatus S ON S.CallStatusID = R.CallStatusID WHERE (ISNULL(@AllowedQueues, N'') = N'' OR (',' + @AllowedQueues + ',') LIKE ('%,' + CAST(R.QueueID AS varchar(10)) + ',%')) AND (ISNULL(@ReqStatusID, 0) = 0 OR (@ReqStatusID = 100 AND R.CallStatusID IN (1, 2, 4, 5, 7)) OR R.CallStatusID = @ReqStatusID) AND (ISNULL(@Filter1, N'') <> N'' OR ISNULL(@Filter2, N'') <> N'' OR ISNULL(@Filter3, N'') <> N'' OR ISNULL(@Filter4, N'') <> N'' OR ISNULL(@Filter5, N'') <> N'') AND (ISNULL(@Filter1, N'') = N'' OR R.CompanyName = @Filter1) AND (ISNULL(@Filter2, N'') = N'' OR R.Division = @Filter2) AND (ISNULL(@Filter3, N'') = N'' OR R.Department = @Filter3) AND (ISNULL(@Filter4, N'') = N'' OR R.Location = @Filter4) AND (ISNULL(@Filter5, N'') = N'' OR R.Email = @Filter5)
	SELECT * FROM (SELECT ROW_NUMBER() OVER (ORDER BY CASE WHEN @SortBy = 1 AND @SortOrder = 0 THEN R.CallID END, CASE WHEN @SortBy = 1 AND @SortOrder <> 0 THEN R.CallID END DESC, CASE WHEN @SortBy = 2 AND @SortOrder = 0 THEN S.CallStatusTitle END, CASE WHEN @SortBy = 2 AND @SortOrder <> 0 THEN S.CallStatusTitle END DESC, CASE WHEN @SortBy = 3 AND @SortOrder = 0 THEN R.PriorityID END, CASE WHEN @SortBy = 3 AND @SortOrder <> 0 THEN R.PriorityID END DESC, CASE WHEN @SortBy = 4 AND @SortOrder = 0 THEN R.DueDate END, CASE WHEN @SortBy = 4 AND @SortOrder <> 0 THEN R.DueDate END DESC, CASE WHEN @SortBy = 10 AND @SortOrder = 0 THEN R.DateEntered END, CASE WHEN @SortBy = 10 AND @SortOrder <> 0 THEN R.DateEntered END DESC, CASE WHEN @SortOrder <> 0 THEN R.CallID END DESC, R.CallID) AS RowNum, R.CallID, R.CallStatusID, S.CallStatusTitle, R.Subject, R.DateEntered, R.DueDate, R.QueueID, (SELECT COUNT(*) FROM tbl_CallAuditAttach X WHERE X.CallID = R.CallID) AS NumAtt
		FROM tbl_Calls R LEFT OUTER JOIN tbl_CallStatus S ON S.CallStatusID = R.CallStatusID WHERE (ISNULL(@AllowedQueues, N'') = N'' OR (',' + @AllowedQueues + ',') LIKE ('%,' + CAST(R.QueueID AS varchar(10)) + ',%')) AND (ISNULL(@ReqStatusID, 0) = 0 OR (@ReqStatusID = 100 AND R.CallStatusID IN (1, 2, 4, 5, 7)) OR R.CallStatusID = @ReqStatusID) AND (ISNULL(@Filter1, N'') <> N'' OR ISNULL(@Filter2, N'') <> N'' OR ISNULL(@Filter3, N'') <> N'' OR ISNULL(@Filter4, N'') <> N'' OR ISNULL(@Filter5, N'') <> N'') AND (ISNULL(@Filter1, N'') = N'' OR R.CompanyName = @Filter1) AND (ISNULL(@Filter2, N'') = N'' OR R.Division = @Filter2) AND (ISNULL(@Filter3, N'') = N'' OR R.Department = @Filter3) AND (ISNULL(@Filter4, N'') = N'' OR R.Location = @Filter4) AND (ISNULL(@Filter5, N'') = N'' OR R.Email = @Filter5)) AS PagedRows
	WHERE PagedRows.RowNum > (@CurrentPage - 1) * @PageSize AND PagedRows.RowNum <= @CurrentPage * @PageSize
	ORDER BY PagedRows.RowNum
END
GO

-- Journey management records (calls with a journey record).
CREATE PROCEDURE [dbo].[sp_ST_Get_JMR_By_Page]
	@ReqStatusID int = NULL,
	@SortBy int = NULL,
	@SortOrder int = NULL,
	@CurrentPage int = NULL,
	@PageSize int = NULL,
	@TotalRecords int = NULL OUTPUT
AS
BEGIN
	SET NOCOUNT ON
	SELECT @TotalRecords = COUNT(*) FROM tbl_ST_JourneyManagementRecords J LEFT OUTER JOIN tbl_Calls C ON C.CallID = J.RecordID WHERE (ISNULL(@ReqStatusID, 0) = 0 OR @ReqStatusID = 101 OR (@ReqStatusID = 100 AND ISNULL(C.CallStatusID, 1) IN (1, 2, 4, 5, 7)) OR C.CallStatusID = @ReqStatusID)
	SELECT * FROM (SELECT ROW_NUMBER() OVER (ORDER BY CASE WHEN @SortBy = 1 AND @SortOrder = 0 THEN J.RecordID END, CASE WHEN @SortBy = 1 AND @SortOrder <> 0 THEN J.RecordID END DESC, CASE WHEN @SortBy = 2 AND @SortOrder = 0 THEN C.DateEntered END, CASE WHEN @SortBy = 2 AND @SortOrder <> 0 THEN C.DateEntered END DESC, CASE WHEN @SortBy = 3 AND @SortOrder = 0 THEN C.DueDate END, CASE WHEN @SortBy = 3 AND @SortOrder <> 0 THEN C.DueDate END DESC, CASE WHEN @SortOrder <> 0 THEN J.RecordID END DESC, J.RecordID) AS RowNum, J.RecordID, C.CallStatusID, C.DateEntered, C.DueDate, (SELECT COUNT(*) FROM tbl_ST_JourneyManagementRecordTrips T WHERE T.RecordID = J.RecordID) AS NumActions, J.Company, J.FirstName, J.LastName, J.State, J.VehicleRego, J.UnitNumber, S.CallStatusTitle
		FROM tbl_ST_JourneyManagementRecords J LEFT OUTER JOIN tbl_Calls C ON C.CallID = J.RecordID LEFT OUTER JOIN tbl_CallStatus S ON S.CallStatusID = C.CallStatusID WHERE (ISNULL(@ReqStatusID, 0) = 0 OR @ReqStatusID = 101 OR (@ReqStatusID = 100 AND ISNULL(C.CallStatusID, 1) IN (1, 2, 4, 5, 7)) OR C.CallStatusID = @ReqStatusID)) AS PagedRows
	WHERE PagedRows.RowNum > (@CurrentPage - 1) * @PageSize AND PagedRows.RowNum <= @CurrentPage * @PageSize
	ORDER BY PagedRows.RowNum
END
GO

-- Journey trips awaiting approval (by the status of their approval task).
CREATE PROCEDURE [dbo].[sp_ST_Get_JMT_By_Page]
	@ReqStatusID int = NULL,
	@SortBy int = NULL,
	@SortOrder int = NULL,
	@CurrentPage int = NULL,
	@PageSize int = NULL,
	@TotalRecords int = NULL OUTPUT
AS
BEGIN
	SET NOCOUNT ON
	SELECT @TotalRecords = COUNT(*) FROM tbl_ST_JourneyManagementRecordTrips T LEFT OUTER JOIN tbl_Calls C ON C.CallID = T.RecordID LEFT OUTER JOIN tbl_Actions A ON A.TaskID = T.TripID LEFT OUTER JOIN tbl_ST_Locations DL ON DL.LocationID = T.DepartureLocationID LEFT OUTER JOIN tbl_ST_Locations AL ON AL.LocationID = T.DestinationLocationID WHERE (ISNULL(@ReqStatusID, 0) = 0 OR @ReqStatusID = 101 OR (@ReqStatusID = 100 AND ISNULL(A.ActionStatusID, 0) NOT IN (1, 6, 7, 8, 9)) OR A.ActionStatusID = @ReqStatusID)
	SELECT * FROM (SELECT ROW_NUMBER() OVER (ORDER BY CASE WHEN @SortBy = 1 AND @SortOrder = 0 THEN T.DepartureTime END, CASE WHEN @SortBy = 1 AND @SortOrder <> 0 THEN T.DepartureTime END DESC, CASE WHEN @SortBy = 2 AND @SortOrder = 0 THEN T.RecordID END, CASE WHEN @SortBy = 2 AND @SortOrder <> 0 THEN T.RecordID END DESC, CASE WHEN @SortOrder <> 0 THEN T.TripID END DESC, T.TripID) AS RowNum, T.TripID, T.RecordID, T.DepartureTime, T.DestinationTime, DL.Location AS DepartureLocation, AL.Location AS DestinationLocation, A.ActionStatusID, C.DateEntered, C.DueDate, J.Company, J.FirstName, J.LastName, J.State, J.VehicleRego, J.UnitNumber, S.ActionStatus
		FROM tbl_ST_JourneyManagementRecordTrips T LEFT OUTER JOIN tbl_ST_JourneyManagementRecords J ON J.RecordID = T.RecordID LEFT OUTER JOIN tbl_Calls C ON C.CallID = T.RecordID LEFT OUTER JOIN tbl_Actions A ON A.TaskID = T.TripID LEFT OUTER JOIN tbl_ST_Locations DL ON DL.LocationID = T.DepartureLocationID LEFT OUTER JOIN tbl_ST_Locations AL ON AL.LocationID = T.DestinationLocationID LEFT OUTER JOIN tbl_ActionStatus S ON S.ActionStatusID = A.ActionStatusID WHERE (ISNULL(@ReqStatusID, 0) = 0 OR @ReqStatusID = 101 OR (@ReqStatusID = 100 AND ISNULL(A.ActionStatusID, 0) NOT IN (1, 6, 7, 8, 9)) OR A.ActionStatusID = @ReqStatusID)) AS PagedRows
	WHERE PagedRows.RowNum > (@CurrentPage - 1) * @PageSize AND PagedRows.RowNum <= @CurrentPage * @PageSize
	ORDER BY PagedRows.RowNum
END
GO

-- Journey trip search; @Filter is a condition built by the search page.
CREATE PROCEDURE [dbo].[sp_ST_Record_Search_By_Page]
	@Filter nvarchar(4000) = NULL,
	@ReqStatusID int = NULL,
	@SortBy int = NULL,
	@SortOrder int = NULL,
	@CurrentPage int = NULL,
	@PageSize int = NULL,
	@DateMode int = NULL,
	@StartDate varchar(4000) = NULL,
	@EndDate varchar(4000) = NULL,
	@TotalRecords int = NULL OUTPUT
AS
BEGIN
	SET NOCOUNT ON
	DECLARE @SQL nvarchar(max)
	DECLARE @Params nvarchar(max)
	DECLARE @Total int
	SET @Params = N'@Filter nvarchar(4000), @ReqStatusID int, @SortBy int, @SortOrder int, @CurrentPage int, @PageSize int, @DateMode int, @StartDate varchar(4000), @EndDate varchar(4000), @Total int OUTPUT'
	SET @SQL = N'SELECT @Total = COUNT(*) FROM tbl_ST_JourneyManagementRecordTrips T LEFT OUTER JOIN tbl_ST_JourneyManagementRecords J ON J.RecordID = T.RecordID LEFT OUTER JOIN tbl_Actions A ON A.TaskID = T.TripID LEFT OUTER JOIN tbl_ST_Locations DL ON DL.LocationID = T.DepartureLocationID LEFT OUTER JOIN tbl_ST_Locations AL ON AL.LocationID = T.DestinationLocationID' + N' WHERE (ISNULL(@ReqStatusID, 0) = 0 OR @ReqStatusID = 101 OR (@ReqStatusID = 100 AND ISNULL(A.ActionStatusID, 0) NOT IN (1, 6, 7, 8, 9)) OR A.ActionStatusID = @ReqStatusID) AND (ISNULL(@DateMode, 0) = 0 OR (CASE WHEN @DateMode = 2 THEN T.DestinationTime ELSE T.DepartureTime END >= CAST(NULLIF(@StartDate, '''') AS datetime) AND CASE WHEN @DateMode = 2 THEN T.DestinationTime ELSE T.DepartureTime END <= CAST(NULLIF(@EndDate, '''') AS datetime)))' + CASE WHEN ISNULL(@Filter, N'') = N'' THEN N'' ELSE N' AND (' + @Filter + N')' END
	EXEC sp_executesql @SQL, @Params, @Filter, @ReqStatusID, @SortBy, @SortOrder, @CurrentPage, @PageSize, @DateMode, @StartDate, @EndDate, @Total = @Total OUTPUT
	SET @TotalRecords = @Total
	SET @SQL = N'SELECT * FROM (SELECT ROW_NUMBER() OVER (ORDER BY CASE WHEN @SortBy = 1 AND @SortOrder = 0 THEN T.DepartureTime END, CASE WHEN @SortBy = 1 AND @SortOrder <> 0 THEN T.DepartureTime END DESC, CASE WHEN @SortBy = 2 AND @SortOrder = 0 THEN T.RecordID END, CASE WHEN @SortBy = 2 AND @SortOrder <> 0 THEN T.RecordID END DESC, CASE WHEN @SortOrder <> 0 THEN T.TripID END DESC, T.TripID) AS RowNum, T.TripID, T.RecordID, T.DepartureTime, T.DestinationTime, DL.Location AS DepartureLocation, AL.Location AS DestinationLocation, A.ActionStatusID, (SELECT C.DateEntered FROM tbl_Calls C WHERE C.CallID = T.RecordID) AS DateEntered, (SELECT C.DueDate FROM tbl_Calls C WHERE C.CallID = T.RecordID) AS DueDate, J.Company, J.FirstName, J.LastName, J.State, J.VehicleRego, J.UnitNumber, S.ActionStatus FROM tbl_ST_JourneyManagementRecordTrips T LEFT OUTER JOIN tbl_ST_JourneyManagementRecords J ON J.RecordID = T.RecordID LEFT OUTER JOIN tbl_Actions A ON A.TaskID = T.TripID LEFT OUTER JOIN tbl_ST_Locations DL ON DL.LocationID = T.DepartureLocationID LEFT OUTER JOIN tbl_ST_Locations AL ON AL.LocationID = T.DestinationLocationID LEFT OUTER JOIN tbl_ActionStatus S ON S.ActionStatusID = A.ActionStatusID' + N' WHERE (ISNULL(@ReqStatusID, 0) = 0 OR @ReqStatusID = 101 OR (@ReqStatusID = 100 AND ISNULL(A.ActionStatusID, 0) NOT IN (1, 6, 7, 8, 9)) OR A.ActionStatusID = @ReqStatusID) AND (ISNULL(@DateMode, 0) = 0 OR (CASE WHEN @DateMode = 2 THEN T.DestinationTime ELSE T.DepartureTime END >= CAST(NULLIF(@StartDate, '''') AS datetime) AND CASE WHEN @DateMode = 2 THEN T.DestinationTime ELSE T.DepartureTime END <= CAST(NULLIF(@EndDate, '''') AS datetime)))' + CASE WHEN ISNULL(@Filter, N'') = N'' THEN N'' ELSE N' AND (' + @Filter + N')' END + N') AS PagedRows WHERE PagedRows.RowNum > (@CurrentPage - 1) * @PageSize AND PagedRows.RowNum <= @CurrentPage * @PageSize ORDER BY PagedRows.RowNum'
	EXEC sp_executesql @SQL, @Params, @Filter, @ReqStatusID, @SortBy, @SortOrder, @CurrentPage, @PageSize, @DateMode, @StartDate, @EndDate, @Total = @Total OUTPUT
END
GO

-- Customisable copy of sp_Get_Contacts_By_Page. CRM contacts for one page with their primary organisation and address; @ReqCriteria (WHERE ...) is the search.
CREATE PROCEDURE [dbo].[sp_Get_Custom_Contacts_By_Page]
	@UserID int = NULL,
	@Search bit = NULL,
	@AllowDistGroup bit = NULL,
	@ReqCriteria nvarchar(4000) = NULL,
	@SortBy int = NULL,
	@SortOrder int = NULL,
	@CurrentPage int = NULL,
	@PageSize int = NULL,
	@TotalRecords int = NULL OUTPUT
AS
BEGIN
	SET NOCOUNT ON
	DECLARE @SQL nvarchar(max)
	DECLARE @Params nvarchar(max)
	DECLARE @Total int
	SET @Params = N'@UserID int, @Search bit, @AllowDistGroup bit, @ReqCriteria nvarchar(4000), @SortBy int, @SortOrder int, @CurrentPage int, @PageSize int, @Total int OUTPUT'
	SET @SQL = N'SELECT @Total = COUNT(*) FROM tbl_VCRMContact LEFT OUTER JOIN tbl_VCRMContactOrganization ON tbl_VCRMContactOrganization.ContactID = tbl_VCRMContact.ContactID AND tbl_VCRMContactOrganization.IsPrimaryOrganization = 1 LEFT OUTER JOIN tbl_VCRMOrganization ON tbl_VCRMOrganization.OrganizationID = tbl_VCRMContactOrganization.OrganizationID LEFT OUTER JOIN tbl_VCRMAddresses ON tbl_VCRMAddresses.ParentID = tbl_VCRMContact.ContactID AND tbl_VCRMAddresses.AddressNumber = 1' + N' ' + ISNULL(@ReqCriteria, N'')
	EXEC sp_executesql @SQL, @Params, @UserID, @Search, @AllowDistGroup, @ReqCriteria, @SortBy, @SortOrder, @CurrentPage, @PageSize, @Total = @Total OUTPUT
	SET @TotalRecords = @Total
	SET @SQL = N'SELECT * FROM (SELECT ROW_NUMBER() OVER (ORDER BY CASE WHEN @SortBy = 1 AND @SortOrder = 0 THEN tbl_VCRMContact.LastName END, CASE WHEN @SortBy = 1 AND @SortOrder <> 0 THEN tbl_VCRMContact.LastName END DESC, CASE WHEN @SortBy = 2 AND @SortOrder = 0 THEN tbl_VCRMContact.FirstName END, CASE WHEN @SortBy = 2 AND @SortOrder <> 0 THEN tbl_VCRMContact.FirstName END DESC, CASE WHEN @SortBy = 3 AND @SortOrder = 0 THEN tbl_VCRMOrganization.Name1 END, CASE WHEN @SortBy = 3 AND @SortOrder <> 0 THEN tbl_VCRMOrganization.Name1 END DESC, CASE WHEN @SortBy = 4 AND @SortOrder = 0 THEN tbl_VCRMAddresses.Telephone1 END, CASE WHEN @SortBy = 4 AND @SortOrder <> 0 THEN tbl_VCRMAddresses.Telephone1 END DESC, CASE WHEN @SortBy = 5 AND @SortOrder = 0 THEN tbl_VCRMAddresses.EmailAddress1 END, CASE WHEN @SortBy = 5 AND @SortOrder <> 0 THEN tbl_VCRMAddresses.EmailAddress1 END DESC, CASE WHEN @SortOrder <> 0 THEN tbl_VCRMContact.LastName END DESC, tbl_VCRMContact.LastName) AS RowNum, tbl_VCRMContact.ContactID, tbl_VCRMContact.FirstName + '' '' + tbl_VCRMContact.LastName AS FullName, tbl_VCRMContact.RecordLockedBy, tbl_VCRMContact.ToBeDeleted, (SELECT L.FirstName FROM tbl_Users L WHERE L.UserID = tbl_VCRMContact.RecordLockedBy) AS LOCKFN, (SELECT L.LastName FROM tbl_Users L WHERE L.UserID = tbl_VCRMContact.RecordLockedBy) AS LOCKLN, tbl_VCRMContactOrganization.OrganizationID, tbl_VCRMOrganization.Name1 AS PName1, tbl_VCRMOrganization.Name1, tbl_VCRMAddresses.AddressNumber, tbl_VCRMAddresses.EmailAddress1, tbl_VCRMAddresses.Telephone1, -1 AS DistributionGroupID, (SELECT COUNT(*) FROM tbl_VCRMNotes N WHERE N.ParentID = tbl_VCRMContact.ContactID) AS NoteCount, (SELECT COUNT(*) FROM tbl_VCRMCorrespondence X WHERE X.ContactID = tbl_VCRMContact.ContactID AND X.ActionID = 1) AS UnreadEmail FROM tbl_VCRMContact LEFT OUTER JOIN tbl_VCRMContactOrganization ON tbl_VCRMContactOrganization.ContactID = tbl_VCRMContact.ContactID AND tbl_VCRMContactOrganization.IsPrimaryOrganization = 1 LEFT OUTER JOIN tbl_VCRMOrganization ON tbl_VCRMOrganization.OrganizationID = tbl_VCRMContactOrganization.OrganizationID LEFT OUTER JOIN tbl_VCRMAddresses ON tbl_VCRMAddresses.ParentID = tbl_VCRMContact.ContactID AND tbl_VCRMAddresses.AddressNumber = 1' + N' ' + ISNULL(@ReqCriteria, N'') + N') AS PagedRows WHERE PagedRows.RowNum > (@CurrentPage - 1) * @PageSize AND PagedRows.RowNum <= @CurrentPage * @PageSize ORDER BY PagedRows.RowNum'
	EXEC sp_executesql @SQL, @Params, @UserID, @Search, @AllowDistGroup, @ReqCriteria, @SortBy, @SortOrder, @CurrentPage, @PageSize, @Total = @Total OUTPUT
END
GO

-- Customisable copy of sp_Get_ManagedOrganizations_By_Page. CRM organisations for one page with their first address and primary contact; @ReqCriteria (WHERE ...) is the search.
CREATE PROCEDURE [dbo].[sp_Get_Custom_ManagedOrganizations_By_Page]
	@ReqCriteria nvarchar(4000) = NULL,
	@UserID int = NULL,
	@SortBy int = NULL,
	@SortOrder int = NULL,
	@CurrentPage int = NULL,
	@PageSize int = NULL,
	@TotalRecords int = NULL OUTPUT
AS
BEGIN
	SET NOCOUNT ON
	DECLARE @SQL nvarchar(max)
	DECLARE @Params nvarchar(max)
	DECLARE @Total int
	SET @Params = N'@ReqCriteria nvarchar(4000), @UserID int, @SortBy int, @SortOrder int, @CurrentPage int, @PageSize int, @Total int OUTPUT'
	SET @SQL = N'SELECT @Total = COUNT(*) FROM tbl_VCRMOrganization LEFT OUTER JOIN tbl_Users L ON L.UserID = tbl_VCRMOrganization.RecordLockedBy LEFT OUTER JOIN tbl_VCRMContact PC ON PC.ContactID = tbl_VCRMOrganization.PrimaryContactID LEFT OUTER JOIN tbl_VCRMAddresses ON tbl_VCRMAddresses.ParentID = tbl_VCRMOrganization.OrganizationID AND tbl_VCRMAddresses.AddressNumber = 1' + N' ' + ISNULL(@ReqCriteria, N'')
	EXEC sp_executesql @SQL, @Params, @ReqCriteria, @UserID, @SortBy, @SortOrder, @CurrentPage, @PageSize, @Total = @Total OUTPUT
	SET @TotalRecords = @Total
	SET @SQL = N'SELECT * FROM (SELECT ROW_NUMBER() OVER (ORDER BY CASE WHEN @SortBy = 1 AND @SortOrder = 0 THEN tbl_VCRMOrganization.Name1 END, CASE WHEN @SortBy = 1 AND @SortOrder <> 0 THEN tbl_VCRMOrganization.Name1 END DESC, CASE WHEN @SortBy = 2 AND @SortOrder = 0 THEN tbl_VCRMAddresses.Telephone1 END, CASE WHEN @SortBy = 2 AND @SortOrder <> 0 THEN tbl_VCRMAddresses.Telephone1 END DESC, CASE WHEN @SortBy = 3 AND @SortOrder = 0 THEN tbl_VCRMAddresses.EmailAddress1 END, CASE WHEN @SortBy = 3 AND @SortOrder <> 0 THEN tbl_VCRMAddresses.EmailAddress1 END DESC, CASE WHEN @SortOrder <> 0 THEN tbl_VCRMOrganization.Name1 END DESC, tbl_VCRMOrganization.Name1) AS RowNum, tbl_VCRMOrganization.OrganizationID, tbl_VCRMOrganization.Name1, tbl_VCRMOrganization.RecordLockedBy, tbl_VCRMOrganization.ToBeDeleted, L.FirstName AS LOCKFN, L.LastName AS LOCKLN, tbl_VCRMOrganization.PrimaryContactID, PC.FirstName + '' '' + PC.LastName AS PrimaryContact, tbl_VCRMAddresses.AddressNumber, tbl_VCRMAddresses.EmailAddress1, tbl_VCRMAddresses.Telephone1, tbl_VCRMAddresses.Fax1, tbl_VCRMAddresses.IsPrivate, tbl_VCRMAddresses.WebsiteURL AS WebSiteURL, (SELECT COUNT(*) FROM tbl_VCRMNotes N WHERE N.ParentID = tbl_VCRMOrganization.OrganizationID) AS NoteCount, (SELECT COUNT(*) FROM tbl_VCRMCorrespondence X WHERE X.OrganizationID = tbl_VCRMOrganization.OrganizationID AND X.ActionID = 1) AS UnreadEmail FROM tbl_VCRMOrganization LEFT OUTER JOIN tbl_Users L ON L.UserID = tbl_VCRMOrganization.RecordLockedBy LEFT OUTER JOIN tbl_VCRMContact PC ON PC.ContactID = tbl_VCRMOrganization.PrimaryContactID LEFT OUTER JOIN tbl_VCRMAddresses ON tbl_VCRMAddresses.ParentID = tbl_VCRMOrganization.OrganizationID AND tbl_VCRMAddresses.AddressNumber = 1' + N' ' + ISNULL(@ReqCriteria, N'') + N') AS PagedRows WHERE PagedRows.RowNum > (@CurrentPage - 1) * @PageSize AND PagedRows.RowNum <= @CurrentPage * @PageSize ORDER BY PagedRows.RowNum'
	EXEC sp_executesql @SQL, @Params, @ReqCriteria, @UserID, @SortBy, @SortOrder, @CurrentPage, @PageSize, @Total = @Total OUTPUT
END
GO

-- Customisable copy of sp_Get_Actions_By_Page. Tasks for one page: by queue, group, assignee or assignee e-mail, status list and keyword.
CREATE PROCEDURE [dbo].[sp_Get_Custom_Actions_By_Page]
	@Keywords nvarchar(4000) = NULL,
	@SearchUsing int = NULL,
	@ReqUserEmail nvarchar(4000) = NULL,
	@ReqQueueID int = NULL,
	@ReqGroupID int = NULL,
	@ReqUserID int = NULL,
	@ReqStatusIDs nvarchar(4000) = NULL,
	@SortBy int = NULL,
	@SortOrder int = NULL,
	@CurrentPage int = NULL,
	@PageSize int = NULL,
	@TotalRecords int = NULL OUTPUT
AS
BEGIN
	SET NOCOUNT ON
	SELECT @TotalRecords = COUNT(*) FROM tbl_Actions T LEFT OUTER JOIN tbl_ActionStatus AST ON AST.ActionStatusID = T.ActionStatusID LEFT OUTER JOIN tbl_Calls C ON T.RecordTypeID = 1 AND C.CallID = T.RecordID LEFT OUTER JOIN tbl_Problems PR ON T.RecordTypeID = 4 AND PR.ProblemID = T.RecordID LEFT OUTER JOIN tbl_ChangeRequests CR ON T.RecordTypeID = 8 AND CR.ChangeRequestID = T.RecordID WHERE (ISNULL(@ReqUserEmail, N'') = N'' OR T.AssignedToEmail = @ReqUserEmail) AND (ISNULL(@ReqQueueID, 0) = 0 OR COALESCE(C.QueueID, PR.QueueID, CR.QueueID) = @ReqQueueID) AND (ISNULL(@ReqGroupID, 0) = 0 OR COALESCE(C.GroupID, PR.GroupID, CR.GroupID) = @ReqGroupID) AND (ISNULL(@ReqUserID, 0) = 0 OR T.AssignedToEmail = (SELECT U.Email FROM tbl_Users U WHERE U.UserID = @ReqUserID)) AND (ISNULL(@ReqStatusIDs, N'') = N'' OR (@ReqStatusIDs = '100' AND T.ActionStatusID NOT IN (1, 6, 7, 8)) OR @ReqStatusIDs = '101' OR (',' + @ReqStatusIDs + ',') LIKE ('%,' + CAST(T.ActionStatusID AS varchar(10)) + ',%')) AND (ISNULL(@Keywords, N'') = N'' OR T.ActionTitle LIKE (N'%' + @Keywords + N'%') OR T.ActionDescription LIKE (N'%' + @Keywords + N'%'))
	SELECT * FROM (SELECT ROW_NUMBER() OVER (ORDER BY CASE WHEN @SortBy = 1 AND @SortOrder = 0 THEN T.ActionTitle END, CASE WHEN @SortBy = 1 AND @SortOrder <> 0 THEN T.ActionTitle END DESC, CASE WHEN @SortBy = 2 AND @SortOrder = 0 THEN AST.ActionStatus END, CASE WHEN @SortBy = 2 AND @SortOrder <> 0 THEN AST.ActionStatus END DESC, CASE WHEN @SortBy = 3 AND @SortOrder = 0 THEN T.DueDate END, CASE WHEN @SortBy = 3 AND @SortOrder <> 0 THEN T.DueDate END DESC, CASE WHEN @SortBy = 4 AND @SortOrder = 0 THEN T.RecordID END, CASE WHEN @SortBy = 4 AND @SortOrder <> 0 THEN T.RecordID END DESC, CASE WHEN @SortOrder <> 0 THEN T.TaskID END DESC, T.TaskID) AS RowNum, T.TaskID, T.RecordID, T.RecordTypeID, T.ActionTitle, T.ActionStatusID, AST.ActionStatus AS RecordStatus, T.DueDate AS ActionDueDate, COALESCE(C.Subject, PR.Subject, CR.Subject) AS RecordSubject, COALESCE(C.DueDate, PR.DueDate, CR.DueDate) AS RecordDueDate, T.AssignedToFirstName AS CFN, T.AssignedToLastName AS CLN, (SELECT COUNT(*) FROM tbl_ActionAuditAttach X WHERE X.TaskID = T.TaskID) AS NumAtt, (SELECT COUNT(*) FROM tbl_ActionAudit X WHERE X.TaskID = T.TaskID AND X.MailFrom IS NOT NULL) AS NumEmails
		FROM tbl_Actions T LEFT OUTER JOIN tbl_ActionStatus AST ON AST.ActionStatusID = T.ActionStatusID LEFT OUTER JOIN tbl_Calls C ON T.RecordTypeID = 1 AND C.CallID = T.RecordID LEFT OUTER JOIN tbl_Problems PR ON T.RecordTypeID = 4 AND PR.ProblemID = T.RecordID LEFT OUTER JOIN tbl_ChangeRequests CR ON T.RecordTypeID = 8 AND CR.ChangeRequestID = T.RecordID WHERE (ISNULL(@ReqUserEmail, N'') = N'' OR T.AssignedToEmail = @ReqUserEmail) AND (ISNULL(@ReqQueueID, 0) = 0 OR COALESCE(C.QueueID, PR.QueueID, CR.QueueID) = @ReqQueueID) AND (ISNULL(@ReqGroupID, 0) = 0 OR COALESCE(C.GroupID, PR.GroupID, CR.GroupID) = @ReqGroupID) AND (ISNULL(@ReqUserID, 0) = 0 OR T.AssignedToEmail = (SELECT U.Email FROM tbl_Users U WHERE U.UserID = @ReqUserID)) AND (ISNULL(@ReqStatusIDs, N'') = N'' OR (@ReqStatusIDs = '100' AND T.ActionStatusID NOT IN (1, 6, 7, 8)) OR @ReqStatusIDs = '101' OR (',' + @ReqStatusIDs + ',') LIKE ('%,' + CAST(T.ActionStatusID AS varchar(10)) + ',%')) AND (ISNULL(@Keywords, N'') = N'' OR T.ActionTitle LIKE (N'%' + @Keywords + N'%') OR T.ActionDescription LIKE (N'%' + @Keywords + N'%'))) AS PagedRows
	WHERE PagedRows.RowNum > (@CurrentPage - 1) * @PageSize AND PagedRows.RowNum <= @CurrentPage * @PageSize
	ORDER BY PagedRows.RowNum
END
GO

-- Customisable copy of sp_Get_VelveRex_IxvadorAssets_By_Page. Scanned computers of a CRM organisation or contact.
CREATE PROCEDURE [dbo].[sp_Get_VelveRex_Assets_By_Page]
	@ReqCompanyIDGUID varchar(4000) = NULL,
	@ReqContactIDGUID varchar(4000) = NULL,
	@ReqStatusID int = NULL,
	@SortBy int = NULL,
	@SortOrder int = NULL,
	@CurrentPage int = NULL,
	@PageSize int = NULL,
	@TotalRecords int = NULL OUTPUT
AS
BEGIN
	SET NOCOUNT ON
	SELECT @TotalRecords = COUNT(*) FROM tbl_IxvadorAssets A WHERE (ISNULL(@ReqCompanyIDGUID, '') IN ('', 'NA') OR A.CompanyIDGUID = @ReqCompanyIDGUID) AND (ISNULL(@ReqContactIDGUID, '') IN ('', 'NA') OR A.ContactIDGUID = @ReqContactIDGUID) AND (ISNULL(@ReqStatusID, 0) IN (0, 100) OR A.AssetStatusID = @ReqStatusID)
	SELECT * FROM (SELECT ROW_NUMBER() OVER (ORDER BY CASE WHEN @SortBy = 1 AND @SortOrder = 0 THEN A.AssetDisplayID END, CASE WHEN @SortBy = 1 AND @SortOrder <> 0 THEN A.AssetDisplayID END DESC, CASE WHEN @SortBy = 2 AND @SortOrder = 0 THEN A.ComputerName END, CASE WHEN @SortBy = 2 AND @SortOrder <> 0 THEN A.ComputerName END DESC, CASE WHEN @SortBy = 3 AND @SortOrder = 0 THEN A.Model END, CASE WHEN @SortBy = 3 AND @SortOrder <> 0 THEN A.Model END DESC, CASE WHEN @SortOrder <> 0 THEN A.AssetID END DESC, A.AssetID) AS RowNum, A.AssetID, A.AssetDisplayID, A.AssetTypeID, A.AssetStatusID, A.ComputerName, A.Model, A.SerialNumber, A.LastUpdated
		FROM tbl_IxvadorAssets A WHERE (ISNULL(@ReqCompanyIDGUID, '') IN ('', 'NA') OR A.CompanyIDGUID = @ReqCompanyIDGUID) AND (ISNULL(@ReqContactIDGUID, '') IN ('', 'NA') OR A.ContactIDGUID = @ReqContactIDGUID) AND (ISNULL(@ReqStatusID, 0) IN (0, 100) OR A.AssetStatusID = @ReqStatusID)) AS PagedRows
	WHERE PagedRows.RowNum > (@CurrentPage - 1) * @PageSize AND PagedRows.RowNum <= @CurrentPage * @PageSize
	ORDER BY PagedRows.RowNum
END
GO

-- Customisable copy of sp_Get_Dashboard_Call_Count_Summary. The dashboard's call counters, one row.
CREATE PROCEDURE [dbo].[sp_Get_Custom_Dashboard_Call_Count_Summary]
	@ReqPageMode int = NULL,
	@ReqUserID int = NULL
AS
BEGIN
	SET NOCOUNT ON
	DECLARE @Email nvarchar(255)
	SELECT @Email = Email FROM tbl_Users WHERE UserID = @ReqUserID
	SELECT (SELECT COUNT(*) FROM tbl_Calls R WHERE R.CallStatusID IN (1, 2, 4, 5, 7) AND R.UserID = @ReqUserID) AS [All Assigned To],
		(SELECT COUNT(*) FROM tbl_Calls R WHERE R.CallStatusID IN (1, 2, 4, 5, 7) AND R.CallID IN (SELECT W.CallID FROM tbl_CallWatchers W WHERE W.Email = @Email)) AS [My Watch List],
		(SELECT COUNT(*) FROM tbl_Calls R WHERE R.CallStatusID IN (1, 2, 4, 5, 7) AND R.HDUserID = @ReqUserID) AS [As Originator],
		(SELECT COUNT(*) FROM tbl_Calls R WHERE R.CallStatusID IN (1, 2, 4, 5, 7) AND R.QueueID IN (SELECT QueueID FROM tbl_QueueUsers WHERE UserID = @ReqUserID)) AS [My Team],
		(SELECT COUNT(*) FROM tbl_Calls R WHERE R.CallStatusID IN (1, 2, 4, 5, 7) AND R.QueueID IN (SELECT QueueID FROM tbl_QueueWatchers WHERE Email = @Email)) AS [Team Watch List],
		(SELECT COUNT(*) FROM tbl_Calls R WHERE R.CallStatusID IN (1, 2, 4, 5, 7) AND (R.Email = @Email OR R.ReqEmail = @Email)) AS [All Personal],
		(SELECT COUNT(*) FROM tbl_Calls R WHERE R.CallStatusID IN (1, 2, 4, 5, 7) AND (R.Email = @Email OR R.ReqEmail = @Email) AND R.CallID IN (SELECT W.CallID FROM tbl_CallWatchers W WHERE W.Email = @Email)) AS [Personal Watch List]
END
GO

-- Customisable copy of sp_Get_Dashboard_Problem_Count_Summary. The dashboard's problem counters, one row, as the call summary.
CREATE PROCEDURE [dbo].[sp_Get_Custom_Dashboard_Problem_Count_Summary]
	@ReqPageMode int = NULL,
	@ReqUserID int = NULL
AS
BEGIN
	SET NOCOUNT ON
	DECLARE @Email nvarchar(255)
	SELECT @Email = Email FROM tbl_Users WHERE UserID = @ReqUserID
	SELECT (SELECT COUNT(*) FROM tbl_Problems R WHERE R.ProblemStatusID IN (1, 2, 4, 5, 7) AND R.UserID = @ReqUserID) AS [All Assigned To],
		(SELECT COUNT(*) FROM tbl_Problems R WHERE R.ProblemStatusID IN (1, 2, 4, 5, 7) AND R.ProblemID IN (SELECT W.ProblemID FROM tbl_ProblemWatchers W WHERE W.Email = @Email)) AS [My Watch List],
		(SELECT COUNT(*) FROM tbl_Problems R WHERE R.ProblemStatusID IN (1, 2, 4, 5, 7) AND R.HDUserID = @ReqUserID) AS [As Originator],
		(SELECT COUNT(*) FROM tbl_Problems R WHERE R.ProblemStatusID IN (1, 2, 4, 5, 7) AND R.QueueID IN (SELECT QueueID FROM tbl_QueueUsers WHERE UserID = @ReqUserID)) AS [My Team],
		(SELECT COUNT(*) FROM tbl_Problems R WHERE R.ProblemStatusID IN (1, 2, 4, 5, 7) AND R.QueueID IN (SELECT QueueID FROM tbl_QueueWatchers WHERE Email = @Email)) AS [Team Watch List],
		(SELECT COUNT(*) FROM tbl_Problems R WHERE R.ProblemStatusID IN (1, 2, 4, 5, 7) AND (R.Email = @Email OR R.ReqEmail = @Email)) AS [All Personal],
		(SELECT COUNT(*) FROM tbl_Problems R WHERE R.ProblemStatusID IN (1, 2, 4, 5, 7) AND (R.Email = @Email OR R.ReqEmail = @Email) AND R.ProblemID IN (SELECT W.ProblemID FROM tbl_ProblemWatchers W WHERE W.Email = @Email)) AS [Personal Watch List]
END
GO

-- Customisable copy of sp_Get_Dashboard_ChangeRequest_Count_Summary. The dashboard's change request counters, one row, as the call summary; @NumRec is the number of open ones.
CREATE PROCEDURE [dbo].[sp_Get_Custom_Dashboard_ChangeRequest_Count_Summary]
	@ReqPageMode int = NULL,
	@ReqUserID int = NULL,
	@ReqQueueID int = NULL,
	@ReqModeID int = NULL,
	@NumRec int = NULL OUTPUT
AS
BEGIN
	SET NOCOUNT ON
	DECLARE @Email nvarchar(255)
	SELECT @Email = Email FROM tbl_Users WHERE UserID = @ReqUserID
	SELECT (SELECT COUNT(*) FROM tbl_ChangeRequests R WHERE R.ChangeRequestStatusID IN (1, 2, 4, 5, 7) AND R.UserID = @ReqUserID) AS [All Assigned To],
		(SELECT COUNT(*) FROM tbl_ChangeRequests R WHERE R.ChangeRequestStatusID IN (1, 2, 4, 5, 7) AND R.ChangeRequestID IN (SELECT W.ChangeRequestID FROM tbl_ChangeRequestWatchers W WHERE W.Email = @Email)) AS [My Watch List],
		(SELECT COUNT(*) FROM tbl_ChangeRequests R WHERE R.ChangeRequestStatusID IN (1, 2, 4, 5, 7) AND R.HDUserID = @ReqUserID) AS [As Originator],
		(SELECT COUNT(*) FROM tbl_ChangeRequests R WHERE R.ChangeRequestStatusID IN (1, 2, 4, 5, 7) AND R.QueueID IN (SELECT QueueID FROM tbl_QueueUsers WHERE UserID = @ReqUserID)) AS [My Team],
		(SELECT COUNT(*) FROM tbl_ChangeRequests R WHERE R.ChangeRequestStatusID IN (1, 2, 4, 5, 7) AND R.QueueID IN (SELECT QueueID FROM tbl_QueueWatchers WHERE Email = @Email)) AS [Team Watch List],
		(SELECT COUNT(*) FROM tbl_ChangeRequests R WHERE R.ChangeRequestStatusID IN (1, 2, 4, 5, 7) AND (R.Email = @Email OR R.ReqEmail = @Email)) AS [All Personal],
		(SELECT COUNT(*) FROM tbl_ChangeRequests R WHERE R.ChangeRequestStatusID IN (1, 2, 4, 5, 7) AND (R.Email = @Email OR R.ReqEmail = @Email) AND R.ChangeRequestID IN (SELECT W.ChangeRequestID FROM tbl_ChangeRequestWatchers W WHERE W.Email = @Email)) AS [Personal Watch List]
	SELECT @NumRec = COUNT(*) FROM tbl_ChangeRequests WHERE ChangeRequestStatusID IN (1, 2, 4, 5, 7)
		AND (ISNULL(@ReqQueueID, 0) = 0 OR QueueID = @ReqQueueID)
END
GO

-- Customisable copy of sp_Get_Dashboard_Task_Count_Summary. The dashboard's task counters, one row: open tasks, the user's (by e-mail), of watched calls, of the team's queues, logged by the user.
CREATE PROCEDURE [dbo].[sp_Get_Custom_Dashboard_Task_Count_Summary]
	@ReqPageMode int = NULL,
	@ReqUserID int = NULL,
	@ReqUserEmail nvarchar(4000) = NULL
AS
BEGIN
	SET NOCOUNT ON
	DECLARE @Email nvarchar(255)
	SELECT @Email = ISNULL(@ReqUserEmail, Email) FROM tbl_Users WHERE UserID = @ReqUserID
	SELECT (SELECT COUNT(*) FROM tbl_Actions T WHERE T.ActionStatusID NOT IN (1, 6, 7, 8)) AS [All Open Tasks],
		(SELECT COUNT(*) FROM tbl_Actions T WHERE T.ActionStatusID NOT IN (1, 6, 7, 8) AND T.AssignedToEmail = @Email) AS [Assigned To Me],
		(SELECT COUNT(*) FROM tbl_Actions T WHERE T.ActionStatusID NOT IN (1, 6, 7, 8) AND T.CallID IN (SELECT CallID FROM tbl_CallWatchers WHERE Email = @Email)) AS [Watch List],
		(SELECT COUNT(*) FROM tbl_Actions T WHERE T.ActionStatusID NOT IN (1, 6, 7, 8) AND T.CallID IN (SELECT CallID FROM tbl_Calls WHERE QueueID IN (SELECT QueueID FROM tbl_QueueUsers WHERE UserID = @ReqUserID))) AS [My Team],
		(SELECT COUNT(*) FROM tbl_Actions T WHERE T.ActionStatusID NOT IN (1, 6, 7, 8) AND T.CallID IN (SELECT CallID FROM tbl_Calls WHERE QueueID IN (SELECT QueueID FROM tbl_QueueWatchers WHERE Email = @Email))) AS [Team Watch List],
		(SELECT COUNT(*) FROM tbl_Actions T WHERE T.ActionStatusID NOT IN (1, 6, 7, 8) AND T.HDUserID = @ReqUserID) AS [All Personal],
		(SELECT COUNT(*) FROM tbl_Actions T WHERE T.ActionStatusID NOT IN (1, 6, 7, 8) AND T.HDUserID = @ReqUserID AND T.CallID IN (SELECT CallID FROM tbl_CallWatchers WHERE Email = @Email)) AS [Personal Watch List]
END
GO
