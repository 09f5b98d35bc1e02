' VersaAssetDetails (009's class, built here once; 009 also names it IxvadorAssetDetails): the call
' page's shorthands for linking an asset to a call (record type 1).
Partial Public Class VersaAssetDetails

    Public Function AddAssetToCall(ByVal intCallID As Integer, ByVal intAssetID As Integer, ByVal intSiteID As Integer) As Integer
        Return AddAssetToRecord(intCallID, 1, intAssetID, intSiteID)
    End Function

    Public Function RemoveAssetFromCall(ByVal intCallID As Integer, ByVal intAssetID As Integer, ByVal intSiteID As Integer) As Integer
        Return RemoveAssetFromRecord(intCallID, 1, intAssetID, intSiteID)
    End Function

End Class
