' The CRM's enums. Values follow the numbers the suite's code uses for the same things:
' regions -1/-2 are the 24-hour US/UK formats and 1/2 the 12-hour ones; parent type 1 is an
' organisation and 2 a contact (tbl_VCRMAddresses.ParentTypeID); CRM module 2 is velveRex.

''' <summary>Date display region, as in the Region setting.</summary>
Public Enum enumRegion
    US = -1
    UK = -2
    US_12 = 1
    UK_12 = 2
End Enum

''' <summary>Region of a rate or time line, the same numbers as enumRegion.</summary>
Public Enum RateRegion
    UnitedStates = -1
    UnitedKingdom = -2
    PST = 1
    CET = 2
End Enum

''' <summary>Whose name an address carries (tbl_VCRMAddresses.ParentTypeID).</summary>
Public Enum NameType
    Organization = 1
    Person = 2
End Enum

''' <summary>Which field finds an existing contact when contacts are imported.</summary>
Public Enum LookupDetailsVia
    Username = 1
    EmailAddress = 2
    EmployeeID = 3
    FirstNameLastName = 4
    FirstNameMiddleNameLastName = 5
    Multiple = 6
End Enum

''' <summary>The CRMModule setting: 2 is the full velveRex CRM.</summary>
Public Enum CRMModuleStatus
    Full = 2
End Enum

''' <summary>Activity sub-types of task audit entries (1 comments, 2 correspondence, 3 confidential comments).</summary>
Public Enum ActivitySubTypeList
    astTelMeetings = 4
    astResearch = 5
End Enum

Namespace CRMLibrary

    ''' <summary>CRM record types, as the ParentTypeID of addresses, notes and security records.</summary>
    Public Enum RecordTypeEnum
        Organizations = 1
        Contacts = 2
    End Enum

End Namespace
