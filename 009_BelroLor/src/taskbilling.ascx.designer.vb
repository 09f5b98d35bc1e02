Option Strict On
Option Explicit On


Partial Public Class ArchivedTaskBilling
End Class
