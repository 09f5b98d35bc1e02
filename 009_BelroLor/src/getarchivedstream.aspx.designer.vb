Option Strict On
Option Explicit On


Partial Public Class getarchivedstream
End Class
