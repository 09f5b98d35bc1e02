' The enums of calls, tasks and their audit trails.

''' <summary>
''' Audit event (ActionID) of a mail received by dalvaRia into a record's audit trail, per record
''' type: 19 on calls, 132 on problems, 241 on change requests (the values dalvaRia writes).
''' </summary>
Public Enum MailActionIDs
    Incoming_Email = 19
    ProblemIncoming_Email = 132
    ChangeRequestIncoming_Email = 241
End Enum

''' <summary>
''' Audit events of mails sent to the requestors of a change request.
''' </summary>
Public Enum ActionID
    EmailOpenRequestor = 243
    EmailResolveAndClose = 244
    EmailClosed = 245
    EmailFollowUp = 246
    EmailInWorkflow = 247
End Enum

''' <summary>
''' The follow-up flag of an audit entry (its Flag column).
''' </summary>
Public Enum NewEmailFlagID
    Red = 1
    Blue = 2
    Yellow = 3
    Green = 4
    Orange = 5
    Purple = 6
    Complete = 7
End Enum

''' <summary>
''' Task statuses (tbl_ActionStatus) the task pages test for: 1 completed, 5 reopened, 8 archived
''' (never offered in the status list), 9 logged for later (activated by BelroLorScheduler).
''' </summary>
Public Enum ActionStatususes
    Completed = 1
    ReOpen = 5
    Archived = 8
End Enum

''' <summary>
''' Task statuses that end a task's outstanding time (journey management): 1, 4, 6, 7 and 10.
''' </summary>
Public Enum enumActionStatus
    TaskCompleted = 1
    AwaitingInformation = 4
    Cancelled = 6
    RemovedFromService = 7
    JobSheetPrinted = 10
End Enum

''' <summary>
''' The kind of access to an audit entry recorded by SecurityCheck.SetUserAccessAudit.
''' </summary>
Public Enum ActionAccessType
    DetailsView = 1
End Enum

''' <summary>
''' The charge type of a billing row.
''' </summary>
Public Enum ChargeTypeList
    ctlNoCharge = 0
End Enum

''' <summary>
''' The task events a queue can mail its task watchers about (the update template of each).
''' </summary>
Public Enum TASKWATCHERTEMPLATES
    CREATE_TASK = 1
    COMPLETE_TASK = 2
    LATE_TASK = 3
    EDIT_IN_PROGRESS_TASK = 4
End Enum
