Option Strict On
Option Explicit On

Partial Public Class main_panels
End Class
