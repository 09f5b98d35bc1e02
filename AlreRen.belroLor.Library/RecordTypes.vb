' Record types and other numbers the suite passes around. The record type ids are those the SQL and the
' pages use: 1 call, 2 task (action), 4 problem, 8 change request (0 when a mail or upload belongs to no
' record yet); the CRM lists use -101 organisations and -102 contacts.

''' <summary>Record types as the bulk, action and mail-in code switches on them.</summary>
Public Enum recordtypes
    [call] = 1
    Calls = 1
    ass_call = 1
    Tasks = 2
    ass_task = 2
    problem = 4
    Problems = 4
    ass_problem = 4
    changerequest = 8
    ChangeRequests = 8
    ass_change = 8
    ActionTemplates = 16
End Enum

''' <summary>Record types of the column, attachment and paging pages.</summary>
Public Enum RecordTypeEnum
    Requests = 0
    [Call] = 1
    Calls = 1
    Task = 2
    Tasks = 2
    Incident = 4
    Problems = 4
    ChangeRequest = 8
    ChangeRequests = 8
    Contact = -102
End Enum

''' <summary>Record types as 012 obnoTia switches on them.</summary>
Public Enum RecordType
    [Call] = 1
    Task = 2
    Problem = 4
    ChangeRequest = 8
End Enum

''' <summary>The parent record of a task, by the label the print page shows for it.</summary>
Public Enum RecordTypeList
    rtlTask = 1
    rtlProject = 4
    rtlFault = 8
End Enum

''' <summary>The record types as the detail classes are named.</summary>
Public Module modGlobal
    Public Enum enumRecordTypes
        clsCallDetails = 1
        clsTaskDetails = 2
        clsProblemDetails = 4
        clsChangeRequestDetails = 8
    End Enum
End Module

''' <summary>Record types whose audit attachments are copied.</summary>
Public Enum ActionTypes
    Calls = 1
    Tasks = 2
    Problems = 4
    ChangeRequests = 8
End Enum

''' <summary>RecordTypeID of tbl_UserAccessAudit rows that are not about a record.</summary>
Public Enum AuditType
    UserLogon = 101
    UserMaintenance = 102
End Enum

''' <summary>
''' Audit event ids the services write into the audit log for escalations: the ActionIDs 012's mail passes
''' send to the row's MailTo (a call's 29 beside 26, a task's 75 "Task Escalation Notification").
''' </summary>
Public Enum EventType
    CallEscalation = 29
End Enum

Public Enum AuditEvents
    TaskEscalation = 75
End Enum

''' <summary>State of a mail queued in the audit log (0 waits for the mail-out service).</summary>
Public Enum AlertStatusType
    Pending = 0
    Sent = 1
End Enum

''' <summary>Module ids as ApplicationLicense.CheckModule takes them.</summary>
Public Enum ModuleID
    Asset = 5
End Enum

''' <summary>View and state numbers passed to Update_AuditLog, ToggleForReview and MarkForReview.</summary>
Public Class types
    Public Enum eViewPage
        email = 1
    End Enum
    Public Enum eViewMode
        edit = 1
    End Enum
    Public Enum eOnOff
        Off = 0
        [On] = 1
    End Enum
End Class
