Option Strict On
Option Explicit On

Partial Public Class WijmoChart_GlobalSummary
End Class
