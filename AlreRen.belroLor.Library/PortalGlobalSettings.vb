''' <summary>
''' The client portal's settings (tbl_PortalSettings, per InstanceID). manage_global_settings only creates it
''' next to GlobalSettings and edits the rows itself; no member of it is used.
''' </summary>
Public Class PortalGlobalSettings
End Class
