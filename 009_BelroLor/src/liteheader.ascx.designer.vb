Option Strict On
Option Explicit On

Partial Public Class liteheader
End Class
