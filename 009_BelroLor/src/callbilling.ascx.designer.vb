Option Strict On
Option Explicit On


Partial Public Class ArchivedCallBilling
End Class
