''' <summary>
''' Marks a journey management trip record as under duress, saves the user's comments and closes its
''' own window. Each load runs SecurityCheck, and users who fail are redirected to the denied page.
''' Users who pass have numeric recordid and tripid query values read, defaulting to 0. The first
''' visit keeps these IDs in hidden fields. On the save postback they are read back, joined with the
''' txtDuressComments text, and handed to MarkRecordAsDuress. That method loads them into an
''' ST_JourneyManagementRecordTrip object and calls its duress method.
''' </summary>
Public Class JourneyManagementTrip_Duress
    Inherits System.Web.UI.Page

    Dim strConnect As String = AppConfiguration.ConnectionStringSettings.ConnectionString
    Private oSecurityCheck As New SecurityCheck
    Public oGlobalSettings As New AlreRen.belroLor.Library.GlobalSettings

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim intHDUserID As Integer
        Dim intRecordID As Integer = 0
        Dim intSiteID As Integer
        Dim intTripID As Integer = 0
        Dim strDuressComments As String = String.Empty

        intSiteID = oGlobalSettings.SiteID
        intHDUserID = 0

        ' RunCheck needs this connection string set first, while MarkRecordAsDuress uses
        ' strConnect.
        oSecurityCheck.ConnectionString = oGlobalSettings.ConnectionString
        If oSecurityCheck.RunCheck = True Then
            intHDUserID = oSecurityCheck.UserID

            'RECORDID
            If IsNumeric(Request.QueryString("recordid")) Then
                ' For example, "?recordid=7" gives 7, while a blank or non-numeric value gives 0.
                intRecordID = CInt(Request.QueryString("recordid"))
            Else
                intRecordID = 0
            End If

            'TRIPID
            If IsNumeric(Request.QueryString("tripid")) Then
                intTripID = CInt(Request.QueryString("tripid"))
            Else
                intTripID = 0
            End If

        Else
            'Send them to the denied page
            Response.Redirect("../../denied.aspx")
        End If

        If Page.IsPostBack = False Then

            '------------------------------
            '  FIRST VISIT TO PAGE
            '------------------------------
            hdnRecordID.Value = intRecordID.ToString
            hdnTripID.Value = intTripID.ToString

            Page.DataBind()

        Else

            '------------------------------
            '  USER HAS JUST CLICKED SAVE
            '------------------------------

            If IsNumeric(hdnRecordID.Value) = True And IsNumeric(hdnTripID.Value) = True Then
                ' The hidden fields posted with the form, not the query string, decide which
                ' record is marked.
                intRecordID = CInt(hdnRecordID.Value)
                intTripID = CInt(hdnTripID.Value)

                ' Taken as typed and passed on unchanged, so it may be empty.
                strDuressComments = txtDuressComments.Value

                'Mark record as Duress
                MarkRecordAsDuress(intRecordID, intTripID, intHDUserID, intSiteID, strDuressComments)

            End If

            'Close Window
            Dim oClientUtils As New ClientUtils
            ' Closes the window even when the IDs were not numeric and nothing was saved.
            oClientUtils.CloseThisWindow(Me)

        End If

    End Sub

    ''' <summary>
    ''' Always returns True, and Page_Load does not use the result.
    ''' </summary>
    Function MarkRecordAsDuress(ByVal intRecordID As Integer, ByVal intTripID As Integer, ByVal intHDUserID As Integer, ByVal intSiteID As Integer, ByVal strDuressComments As String) As Boolean

        Dim objJourney As New BelroLor.ST_JourneyManagementRecordTrip
        objJourney.ConnectionString = strConnect
        objJourney.RecordID = intRecordID
        objJourney.TripID = intTripID
        objJourney.HDUserID = intHDUserID
        ' The IDs travel as properties set above, so they must be assigned before this call; only
        ' the comments go as an argument.
        objJourney.MarkRecordAsDuress(strDuressComments)

        objJourney = Nothing
        Return True

    End Function

End Class
