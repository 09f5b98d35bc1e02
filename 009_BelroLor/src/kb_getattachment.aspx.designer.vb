Option Strict On
Option Explicit On

Partial Public Class kb_getattachment
End Class
