'------------------------------------------------------------------------------
' The page's declaration as its markup (CRM_Search_Panels.aspx) inherits it: a public class.
'------------------------------------------------------------------------------

Partial Public Class CRM_Search_Panels
End Class
