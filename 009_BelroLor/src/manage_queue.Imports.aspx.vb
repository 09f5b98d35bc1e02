#Region "Imports"

Imports System.Web.Mail
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Data.SqlClient
Imports System.Data.SqlTypes
Imports System.Drawing
Imports System.Drawing.Imaging
Imports BelroLor.es.vp
Imports BelroLor.esTools.vp
Imports BelroLor.Sessions

Imports BelroLor.DAL

Imports BelroLor.Functions

#End Region

Partial Class manage_queue
    Inherits System.Web.UI.Page

    'Emails

End Class
