Partial Public Class printproblem

    '''<summary>
    '''Form1 control.
    '''</summary>
    Protected WithEvents Form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    '''<summary>
    '''hdnProblemID control.
    '''</summary>
    Protected WithEvents hdnProblemID As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''imgCorporateLogo1 control.
    '''</summary>
    Protected WithEvents imgCorporateLogo1 As Global.System.Web.UI.WebControls.Image

    '''<summary>
    '''lblCustLabel1 control.
    '''</summary>
    Protected WithEvents lblCustLabel1 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''cboxComments control.
    '''</summary>
    Protected WithEvents cboxComments As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''cboxConfComments control.
    '''</summary>
    Protected WithEvents cboxConfComments As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''cboxCorresepondence control.
    '''</summary>
    Protected WithEvents cboxCorresepondence As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''cboxTelMeetings control.
    '''</summary>
    Protected WithEvents cboxTelMeetings As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''btnSubmit control.
    '''</summary>
    Protected WithEvents btnSubmit As Global.System.Web.UI.HtmlControls.HtmlInputButton

    '''<summary>
    '''btnPrint control.
    '''</summary>
    Protected WithEvents btnPrint As Global.System.Web.UI.HtmlControls.HtmlInputButton

    '''<summary>
    '''btnShowAll control.
    '''</summary>
    Protected WithEvents btnShowAll As Global.System.Web.UI.HtmlControls.HtmlInputButton

    '''<summary>
    '''lblCustLabel2 control.
    '''</summary>
    Protected WithEvents lblCustLabel2 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblCustLabel4 control.
    '''</summary>
    Protected WithEvents lblCustLabel4 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblCustLabel3 control.
    '''</summary>
    Protected WithEvents lblCustLabel3 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblCustLabel5 control.
    '''</summary>
    Protected WithEvents lblCustLabel5 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblCustLabel6 control.
    '''</summary>
    Protected WithEvents lblCustLabel6 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblCustLabel7 control.
    '''</summary>
    Protected WithEvents lblCustLabel7 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''ltProblemAttachments control.
    '''</summary>
    Protected WithEvents ltProblemAttachments As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''lblCustLabel8 control.
    '''</summary>
    Protected WithEvents lblCustLabel8 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblCustLabel9 control.
    '''</summary>
    Protected WithEvents lblCustLabel9 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblCustLabel10 control.
    '''</summary>
    Protected WithEvents lblCustLabel10 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblCustLabel11 control.
    '''</summary>
    Protected WithEvents lblCustLabel11 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblCustLabel12 control.
    '''</summary>
    Protected WithEvents lblCustLabel12 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblCustLabel13 control.
    '''</summary>
    Protected WithEvents lblCustLabel13 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblCustLabel14 control.
    '''</summary>
    Protected WithEvents lblCustLabel14 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblCustLabel15 control.
    '''</summary>
    Protected WithEvents lblCustLabel15 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblCustLabel16 control.
    '''</summary>
    Protected WithEvents lblCustLabel16 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblCustLabel17 control.
    '''</summary>
    Protected WithEvents lblCustLabel17 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblCustLabel18 control.
    '''</summary>
    Protected WithEvents lblCustLabel18 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblCustLabel19 control.
    '''</summary>
    Protected WithEvents lblCustLabel19 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblCustLabel20 control.
    '''</summary>
    Protected WithEvents lblCustLabel20 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblCustLabel21 control.
    '''</summary>
    Protected WithEvents lblCustLabel21 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblCustLabel22 control.
    '''</summary>
    Protected WithEvents lblCustLabel22 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblCustLabel23 control.
    '''</summary>
    Protected WithEvents lblCustLabel23 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblCustLabel24 control.
    '''</summary>
    Protected WithEvents lblCustLabel24 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''tblTable1 control.
    '''</summary>
    Protected WithEvents tblTable1 As Global.System.Web.UI.HtmlControls.HtmlTable

    '''<summary>
    '''lblLabel1 control.
    '''</summary>
    Protected WithEvents lblLabel1 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''tblTable3 control.
    '''</summary>
    Protected WithEvents tblTable3 As Global.System.Web.UI.HtmlControls.HtmlTable

    '''<summary>
    '''lblLabel3 control.
    '''</summary>
    Protected WithEvents lblLabel3 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''tblTable4 control.
    '''</summary>
    Protected WithEvents tblTable4 As Global.System.Web.UI.HtmlControls.HtmlTable

    '''<summary>
    '''lblLabel4 control.
    '''</summary>
    Protected WithEvents lblLabel4 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''tblTable5 control.
    '''</summary>
    Protected WithEvents tblTable5 As Global.System.Web.UI.HtmlControls.HtmlTable

    '''<summary>
    '''lblLabel5 control.
    '''</summary>
    Protected WithEvents lblLabel5 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''tblTable2 control.
    '''</summary>
    Protected WithEvents tblTable2 As Global.System.Web.UI.HtmlControls.HtmlTable

    '''<summary>
    '''lblLabel2 control.
    '''</summary>
    Protected WithEvents lblLabel2 As Global.System.Web.UI.WebControls.Label

End Class
