Public Class junk3
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' INITIALIZE SOME VALUES
        Dim intChangeRequestID As Integer = 0
        Dim strConnectionString As String = AppConfiguration.ConnectionStringSettings.ConnectionString

        ' assign the cr id if it is numeric
        If IsNumeric(Request.QueryString("id")) = True Then
            intChangeRequestID = CType(Request.QueryString("id"), Integer)
        End If

        ' check for permissions on the record
        Dim objChangeRequest As New AlreRen.belroLor.Library.ChangeRequestDetails
        objChangeRequest.ConnectionString = strConnectionString
        objChangeRequest.ChangeRequestID = intChangeRequestID

        If objChangeRequest.GetChangeRequestDetails = True Then
            Response.Write("Valid Record")
        Else
            Response.Write("Record Invalid")
        End If

        ' release the object...
        objChangeRequest = Nothing

        ' do a databind
        Page.DataBind()

    End Sub

End Class
