Option Strict On
Option Explicit On


Partial Public Class report_download
End Class
