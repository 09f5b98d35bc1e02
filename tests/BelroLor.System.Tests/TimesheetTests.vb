' Timesheets (module 16): the week grid, its assignments and its navigation reach the module's licence gate
' (no key in a new database): their markup compiles, and the user is sent to LicenseRestriction.aspx.
<Collection("belrolor")>
Public Class TimesheetTests
    Public Sub New(fx As BelroLorFixture)
        Assert.True(fx.StartError Is Nothing, fx.StartError)
    End Sub

    <Fact>
    Public Sub TimesheetPages_ReachTheirModuleGate()
        Using u As New PagesUser
            For Each strPage In {"timesheet.aspx", "timesheet_assignment.aspx?recordid=1&recordtypeid=1", "nav.aspx"}
                Dim r = u.Session.Get(strPage)
                Assert.True(r.Status = 302, strPage & " " & r.Status & ": " & r.Body)
                Assert.EndsWith("LicenseRestriction.aspx?moduleid=16", r.Location)
            Next
        End Using
    End Sub
End Class
