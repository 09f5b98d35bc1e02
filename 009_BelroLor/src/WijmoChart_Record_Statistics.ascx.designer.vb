Option Strict On
Option Explicit On

Partial Public Class WijmoChart_Record_Statistics
End Class
