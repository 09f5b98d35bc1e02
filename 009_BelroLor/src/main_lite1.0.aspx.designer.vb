Option Strict On
Option Explicit On


Partial Public Class mainlite10
End Class
