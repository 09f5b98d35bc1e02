''' <summary>
''' The rest of VersaAssetDetails, whose body stands in 009_BelroLor/src/VersaAssetDetails.vb (built
''' here, once): the member the suite calls that the 009 file does not hold.
''' </summary>
Partial Public Class VersaAssetDetails

    Private strLastLoggedOnUser As String = ""

    ''' <summary>
    ''' The user last logged on to the computer, as the inventory agent reports it (006
    ''' SaveHardwareAsset). SetAssetDetails writes only the columns it names, so this stays on the
    ''' object; the agent's own user name is stored through SaveSystem.
    ''' </summary>
    Public Property LastLoggedOnUser() As String
        Get
            Return strLastLoggedOnUser
        End Get
        Set(ByVal Value As String)
            strLastLoggedOnUser = Value
        End Set
    End Property

End Class
