''' <summary>
''' Time entry user control: an hours and a minutes text box (Controls(2) and Controls(3), which the
''' timesheet's scripts address by ClientID). SetFormTime fills them, Time reads them back as a time
''' on 1900/01/01; a box that holds no number counts as 0.
''' </summary>
Public Class TimeBoxes
    Inherits System.Web.UI.UserControl

    Protected txtHours As New TextBox
    Protected txtMinutes As New TextBox

    Public Sub New()
        txtHours.ID = "txtHours"
        txtHours.MaxLength = 2
        txtHours.Columns = 2
        txtHours.CssClass = "timebox"
        txtMinutes.ID = "txtMinutes"
        txtMinutes.MaxLength = 2
        txtMinutes.Columns = 2
        txtMinutes.CssClass = "timebox"
        Controls.Add(New LiteralControl("<span class=""timeboxes"">"))
        Controls.Add(New LiteralControl("<span class=""timeboxes-time"">"))
        Controls.Add(txtHours)
        Controls.Add(txtMinutes)
        Controls.Add(New LiteralControl("</span></span>"))
    End Sub

    Public Sub SetFormTime(ByVal dtTime As Date)
        txtHours.Text = Format(dtTime.Hour, "00")
        txtMinutes.Text = Format(dtTime.Minute, "00")
    End Sub

    Public ReadOnly Property Time() As Date
        Get
            Dim intHours As Integer = 0
            Dim intMinutes As Integer = 0
            If IsNumeric(txtHours.Text) Then intHours = CInt(txtHours.Text)
            If IsNumeric(txtMinutes.Text) Then intMinutes = CInt(txtMinutes.Text)
            Return New Date(1900, 1, 1).AddHours(intHours).AddMinutes(intMinutes)
        End Get
    End Property

    Public Property Enabled() As Boolean
        Get
            Return txtHours.Enabled
        End Get
        Set(ByVal value As Boolean)
            txtHours.Enabled = value
            txtMinutes.Enabled = value
        End Set
    End Property

End Class
