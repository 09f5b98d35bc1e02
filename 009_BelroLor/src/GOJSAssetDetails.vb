''' <summary>
''' Plain public-field records with no behaviour: asset details including status and disk-usage
''' fields, which default to 0 and an empty string, plus an integer XYLoc position pair.
''' </summary>
Public Class GOJSAssetDetails
    Public ID As Integer
    Public PID As Integer
    Public Name As String
    Public loc As XYLoc
    Public Category As String
    Public PCComponents As Boolean
    Public IsDomainController As Boolean
    Public IconFile As String
    Public StatusID As Integer
    Public StatusText As String
    Public ClickFunc As String
    Public DiskUsedPercent As Integer = 0
    Public DiskUsedColor As String = ""
End Class

Public Class XYLoc
    Public XLoc As Integer
    Public YLoc As Integer
End Class
