Option Strict On
Option Explicit On

Partial Public Class [Global]
End Class
