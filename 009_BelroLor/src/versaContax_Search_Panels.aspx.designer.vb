Partial Public Class versaContax_Search_Panels
End Class
