' Adds the menu at load time: it loads VersaMenuControl.ascx, casts it to versaMenuControl to set
' xmlsrc to belroLor_MainMenu.xml and role to Admin, names it VM1, adds it to plc1's Controls,
' then data-binds the whole page.
Public Partial Class versamenu_sample2
    Inherits System.Web.UI.Page

    Protected Sub Page_Load( ByVal sender As Object,  ByVal e As System.EventArgs) Handles Me.Load
    'Add versaMenuControl with Admin menu 
    Dim objUC As System.Web.UI.UserControl = Me.LoadControl("~/VersaMenuControl.ascx")
    CType(objUC, versaMenuControl).xmlsrc = "belroLor_MainMenu.xml"
    CType(objUC, versaMenuControl).role = "Admin"
    objUC.ID = "VM1"
    objUC.Visible = True
    plc1.Controls.Add(objUC)
    '-----------------------
 
    Page.DataBind()
    End Sub

End Class
