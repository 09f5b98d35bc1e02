Partial Public Class belroLorLiteFooter
End Class
