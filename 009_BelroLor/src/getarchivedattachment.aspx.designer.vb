Option Strict On
Option Explicit On


Partial Public Class getarchivedattachment
End Class
