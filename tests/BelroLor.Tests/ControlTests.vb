Imports System.Web.UI
Imports System.Web.UI.WebControls

' 009's own user controls: the timesheet's time boxes. (The logon page's captcha needs the web host's cache and
' session; BelroLor.Web.Tests signs in through it over HTTP.)
Public Class TimeBoxesTests

    <Fact>
    Public Sub SetFormTime_FillsTheHourAndMinuteBoxesAndTimeReadsThemBack()
        Dim oTime As New BelroLor.TimeBoxes
        oTime.SetFormTime(New Date(1900, 1, 1, 7, 45, 0))

        Assert.Equal("07", CType(oTime.Controls(2), TextBox).Text)
        Assert.Equal("45", CType(oTime.Controls(3), TextBox).Text)
        Assert.Equal(New Date(1900, 1, 1, 7, 45, 0), oTime.Time)
        Assert.Equal(465.0, oTime.Time.TimeOfDay.TotalMinutes)
    End Sub

    <Fact>
    Public Sub Time_CountsABoxWithoutANumberAsZero()
        Dim oTime As New BelroLor.TimeBoxes
        CType(oTime.Controls(2), TextBox).Text = "2"
        CType(oTime.Controls(3), TextBox).Text = "x"

        Assert.Equal(120.0, oTime.Time.TimeOfDay.TotalMinutes)
    End Sub

    <Fact>
    Public Sub Enabled_False_LocksBothBoxes()
        Dim oTime As New BelroLor.TimeBoxes
        oTime.Enabled = False

        Assert.False(CType(oTime.Controls(2), TextBox).Enabled)
        Assert.False(CType(oTime.Controls(3), TextBox).Enabled)
    End Sub

End Class
