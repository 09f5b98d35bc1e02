''' <summary>
''' VersaCATContacts is the older name of IxvadorCATContacts (the portal's client accounts in
''' tbl_ClientAccess); it adds nothing.
''' </summary>
Public Class VersaCATContacts
    Inherits IxvadorCATContacts
End Class
