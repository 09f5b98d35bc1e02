' Declares five server-side iframe controls as fields of a partial ASP.NET page class, so the
' page's other code can reference them.
Imports AlreRen.belroLor.Library

Partial Public Class manage_problem_rich
    Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

    ''' <summary>
    ''' WithEvents lets Handles clauses bind to these fields; ASP.NET fills each field only from a
    ''' markup control whose ID matches its name.
    ''' </summary>
    Protected WithEvents VersaEditFrameBIA As System.Web.UI.HtmlControls.HtmlIframe
    Protected WithEvents VersaEditFrameTR As System.Web.UI.HtmlControls.HtmlIframe
    Protected WithEvents VersaEditFrameRC As System.Web.UI.HtmlControls.HtmlIframe
    Protected WithEvents VersaEditFrameW As System.Web.UI.HtmlControls.HtmlIframe
    Protected WithEvents VersaEditFrameSolution As System.Web.UI.HtmlControls.HtmlIframe

#End Region



End Class
