''' <summary>The requestor of a record (009's rich action page keeps one with the page's connection string).</summary>
Public Class RequestorDetails

    Public Property ConnectionString As String = ""

End Class
