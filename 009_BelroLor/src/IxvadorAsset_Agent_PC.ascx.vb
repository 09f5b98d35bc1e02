Public Class IxvadorAsset_Agent_PC
    Inherits System.Web.UI.UserControl

    Public oGlobalSettings As New AlreRen.belroLor.Library.GlobalSettings

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim oApplicationLicense As New AlreRen.belroLor.Library.ApplicationLicense

        With oApplicationLicense
            .ConnectionString = oGlobalSettings.ConnectionString

            ' If the key check fails nothing below runs, so the error and detail panels and the
            ' button keep the visibility set in the markup.
            If .CheckLicenseKey("") Then
                ' the license key is valid
                If .NumAgentAssets < 2550 Then
                    ' any number less than this is an actual limit, anything higher is "unlimited"
                    If .Get_AgentAssetCount > .NumAgentAssets Then
                        ' more agent assets have been detected on the database than the license allows
                        divLicenseError.Visible = True
                        divPCDetails.Visible = False
                        btnRemoteDesktop.Visible = False
                    Else
                        divLicenseError.Visible = False
                        divPCDetails.Visible = True
                        btnRemoteDesktop.Visible = True
                        btnRemoteDesktop.DataBind()

                    End If
                Else
                    ' Unlimited licenses skip the asset count; divPCDetails is left as the markup
                    ' sets it and the button is shown without DataBind.
                    divLicenseError.Visible = False
                    btnRemoteDesktop.Visible = True
                End If
            End If

        End With

        oApplicationLicense = Nothing
    End Sub

End Class
