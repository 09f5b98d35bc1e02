Option Strict On
Option Explicit On

Imports System.Web

Partial Public Class reporting_schedule

    '''<summary>
    '''Form1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    '''<summary>
    '''txtScheduleID control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtScheduleID As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''hdnParameters control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hdnParameters As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''hdnReportID control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hdnReportID As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''hdnReportTypeID control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hdnReportTypeID As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''txtName control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtName As Global.System.Web.UI.HtmlControls.HtmlInputText

    '''<summary>
    '''lstReport control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lstReport As Global.System.Web.UI.HtmlControls.HtmlSelect

    '''<summary>
    '''Radio1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Radio1 As Global.System.Web.UI.HtmlControls.HtmlInputRadioButton

    '''<summary>
    '''radExport1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents radExport1 As Global.System.Web.UI.HtmlControls.HtmlInputRadioButton

    '''<summary>
    '''radExport2 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents radExport2 As Global.System.Web.UI.HtmlControls.HtmlInputRadioButton

    '''<summary>
    '''radExport3 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents radExport3 As Global.System.Web.UI.HtmlControls.HtmlInputRadioButton

    '''<summary>
    '''radExport4 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents radExport4 As Global.System.Web.UI.HtmlControls.HtmlInputRadioButton

    '''<summary>
    '''txtMailTo control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtMailTo As Global.System.Web.UI.HtmlControls.HtmlInputText

    '''<summary>
    '''txtMailCc control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtMailCc As Global.System.Web.UI.HtmlControls.HtmlInputText

    '''<summary>
    '''txtMailBcc control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtMailBcc As Global.System.Web.UI.HtmlControls.HtmlInputText

    '''<summary>
    '''rbRecType1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents rbRecType1 As Global.System.Web.UI.HtmlControls.HtmlInputRadioButton

    '''<summary>
    '''rbRecType2 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents rbRecType2 As Global.System.Web.UI.HtmlControls.HtmlInputRadioButton

    '''<summary>
    '''rbRecType3 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents rbRecType3 As Global.System.Web.UI.HtmlControls.HtmlInputRadioButton

    '''<summary>
    '''rbDaily1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents rbDaily1 As Global.System.Web.UI.HtmlControls.HtmlInputRadioButton

    '''<summary>
    '''txtNumDays control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtNumDays As Global.System.Web.UI.HtmlControls.HtmlInputText

    '''<summary>
    '''rbDaily2 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents rbDaily2 As Global.System.Web.UI.HtmlControls.HtmlInputRadioButton

    '''<summary>
    '''txtNumWeeks control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtNumWeeks As Global.System.Web.UI.HtmlControls.HtmlInputText

    '''<summary>
    '''cboxMon control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cboxMon As Global.System.Web.UI.HtmlControls.HtmlInputCheckBox

    '''<summary>
    '''cboxTue control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cboxTue As Global.System.Web.UI.HtmlControls.HtmlInputCheckBox

    '''<summary>
    '''cboxWed control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cboxWed As Global.System.Web.UI.HtmlControls.HtmlInputCheckBox

    '''<summary>
    '''cboxThu control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cboxThu As Global.System.Web.UI.HtmlControls.HtmlInputCheckBox

    '''<summary>
    '''cboxFri control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cboxFri As Global.System.Web.UI.HtmlControls.HtmlInputCheckBox

    '''<summary>
    '''cboxSat control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cboxSat As Global.System.Web.UI.HtmlControls.HtmlInputCheckBox

    '''<summary>
    '''cboxSun control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cboxSun As Global.System.Web.UI.HtmlControls.HtmlInputCheckBox

    '''<summary>
    '''rbMonth1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents rbMonth1 As Global.System.Web.UI.HtmlControls.HtmlInputRadioButton

    '''<summary>
    '''txtNumMonthDay control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtNumMonthDay As Global.System.Web.UI.HtmlControls.HtmlInputText

    '''<summary>
    '''txtNumMonths1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtNumMonths1 As Global.System.Web.UI.HtmlControls.HtmlInputText

    '''<summary>
    '''rbMonth2 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents rbMonth2 As Global.System.Web.UI.HtmlControls.HtmlInputRadioButton

    '''<summary>
    '''lstMonth1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lstMonth1 As Global.System.Web.UI.HtmlControls.HtmlSelect

    '''<summary>
    '''lstMonth2 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lstMonth2 As Global.System.Web.UI.HtmlControls.HtmlSelect

    '''<summary>
    '''txtNumMonths2 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtNumMonths2 As Global.System.Web.UI.HtmlControls.HtmlInputText

    '''<summary>
    '''txtStartDate control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtStartDate As Global.System.Web.UI.HtmlControls.HtmlInputText

    '''<summary>
    '''rbRangeType1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents rbRangeType1 As Global.System.Web.UI.HtmlControls.HtmlInputRadioButton

    '''<summary>
    '''rbRangeType2 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents rbRangeType2 As Global.System.Web.UI.HtmlControls.HtmlInputRadioButton

    '''<summary>
    '''txtNumOccurrences control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtNumOccurrences As Global.System.Web.UI.HtmlControls.HtmlInputText

    '''<summary>
    '''rbRangeType3 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents rbRangeType3 As Global.System.Web.UI.HtmlControls.HtmlInputRadioButton

    '''<summary>
    '''txtEndByDate control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtEndByDate As Global.System.Web.UI.HtmlControls.HtmlInputText

    '''<summary>
    '''lstStartDate control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lstStartDate As Global.System.Web.UI.HtmlControls.HtmlSelect

    '''<summary>
    '''lstStartDateValues control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lstStartDateValues As Global.System.Web.UI.HtmlControls.HtmlSelect

    '''<summary>
    '''lstEndDate control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lstEndDate As Global.System.Web.UI.HtmlControls.HtmlSelect

    '''<summary>
    '''lstEndDateValues control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lstEndDateValues As Global.System.Web.UI.HtmlControls.HtmlSelect

    '''<summary>
    '''lstParam4 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lstParam4 As Global.System.Web.UI.HtmlControls.HtmlSelect

    '''<summary>
    '''lstParam6 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lstParam6 As Global.System.Web.UI.HtmlControls.HtmlSelect

    '''<summary>
    '''lstParam5 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lstParam5 As Global.System.Web.UI.HtmlControls.HtmlSelect

    '''<summary>
    '''lstParam1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lstParam1 As Global.System.Web.UI.HtmlControls.HtmlSelect

    '''<summary>
    '''lstParam2 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lstParam2 As Global.System.Web.UI.HtmlControls.HtmlSelect

    '''<summary>
    '''lstParam3 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lstParam3 As Global.System.Web.UI.HtmlControls.HtmlSelect

    '''<summary>
    '''lstParam7 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lstParam7 As Global.System.Web.UI.HtmlControls.HtmlSelect

    '''<summary>
    '''lstParam9 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lstParam9 As Global.System.Web.UI.HtmlControls.HtmlSelect

    '''<summary>
    '''lstParam11 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lstParam11 As Global.System.Web.UI.HtmlControls.HtmlSelect

    '''<summary>
    '''lstParam13 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lstParam13 As Global.System.Web.UI.HtmlControls.HtmlSelect

    '''<summary>
    '''lstParam15 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lstParam15 As Global.System.Web.UI.HtmlControls.HtmlSelect

    '''<summary>
    '''lstParam17 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lstParam17 As Global.System.Web.UI.HtmlControls.HtmlSelect

    '''<summary>
    '''lstParam8 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lstParam8 As Global.System.Web.UI.HtmlControls.HtmlSelect

    '''<summary>
    '''lstParam10 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lstParam10 As Global.System.Web.UI.HtmlControls.HtmlSelect

    '''<summary>
    '''lstParam12 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lstParam12 As Global.System.Web.UI.HtmlControls.HtmlSelect

    '''<summary>
    '''lstParam14 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lstParam14 As Global.System.Web.UI.HtmlControls.HtmlSelect

    '''<summary>
    '''lstParam16 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lstParam16 As Global.System.Web.UI.HtmlControls.HtmlSelect

    '''<summary>
    '''lstParam18 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lstParam18 As Global.System.Web.UI.HtmlControls.HtmlSelect

    '''<summary>
    '''btnPreview control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnPreview As Global.System.Web.UI.HtmlControls.HtmlInputButton

    '''<summary>
    '''btnOK control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnOK As Global.System.Web.UI.HtmlControls.HtmlInputButton
End Class
