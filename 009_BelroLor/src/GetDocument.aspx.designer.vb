Option Strict On
Option Explicit On

Partial Public Class GetDocument
End Class
