' Chart user control whose load handler does nothing.
Imports System.Web.UI.WebControls

Public Class WijmoChart_Record_Statistics
    Inherits System.Web.UI.UserControl

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

    End Sub

End Class
