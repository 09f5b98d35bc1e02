Imports System.Web.Optimization

' Script and style bundles; called from Global.asax. The pages link their scripts and styles
' directly (none calls Scripts.Render or Styles.Render), so there is no bundle to register.
Public Module BundleConfig
    Public Sub RegisterBundles(ByVal bundles As BundleCollection)
    End Sub
End Module
