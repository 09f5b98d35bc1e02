''' <summary>utils1 as the CRM pages and the client portal use it (contact passwords): the same functions.</summary>
Public Class CRMutils1
    Inherits utils1
End Class
