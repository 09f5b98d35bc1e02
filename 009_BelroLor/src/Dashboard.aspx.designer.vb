Option Strict On
Option Explicit On

Partial Public Class Dashboard

    '''<summary>
    '''Form1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    '''<summary>
    '''hdnPageMode control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hdnPageMode As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''hdnRecordTypeID control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hdnRecordTypeID As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''hdnChartType control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hdnChartType As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''lstPageRefresh control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lstPageRefresh As Global.System.Web.UI.HtmlControls.HtmlSelect

    '''<summary>
    '''divMyQueueSummary control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents divMyQueueSummary As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''DashboardRecords1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents DashboardRecords1 As Global.BelroLor.Dashboard_Records

    '''<summary>
    '''Dashboardtasks1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Dashboardtasks1 As Global.BelroLor.Dashboard_Tasks

    '''<summary>
    '''divMySummary control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents divMySummary As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''myCalls control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents myCalls As Global.BelroLor.Dashboard_Records

    '''<summary>
    '''myTasks control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents myTasks As Global.BelroLor.Dashboard_Tasks

    '''<summary>
    '''divGlobalSummary control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents divGlobalSummary As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''globaldashcount control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents globaldashcount As Global.BelroLor.WijmoChart_GlobalSummary

    '''<summary>
    '''lstQueues control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lstQueues As Global.System.Web.UI.HtmlControls.HtmlSelect

    '''<summary>
    '''globalcallload control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents globalcallload As Global.BelroLor.Dashboard_Call_Load

    '''<summary>
    '''globalproblemload control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents globalproblemload As Global.BelroLor.Dashboard_Problem_Load

    '''<summary>
    '''globalchangerequestload control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents globalchangerequestload As Global.BelroLor.Dashboard_ChangeRequest_Load

    '''<summary>
    '''globaldashchart control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents globaldashchart As Global.BelroLor.WijmoChart_Current_Load

    '''<summary>
    '''globaldashchartstats control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents globaldashchartstats As Global.BelroLor.WijmoChart_Record_Statistics
End Class
