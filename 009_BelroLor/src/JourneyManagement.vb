' Reads three integer IDs (queue, call template, task template) from an XML config file in the web
' application and exposes them as properties, alongside an ASP.NET page class. LoadSettings loads
' the file and hands its nodes to GetSettings, which walks the tree recursively and writes
' straight into the backing fields. The properties hold zero until LoadSettings succeeds or a
' setter is called.
Imports System.Xml

Public Class ST_JourneyManagementSettings

#Region "PrivateVariables"

    Private intQueueID As Integer = 0
    Private intCallTemplateID As Integer = 0
    Private intTaskTemplateID As Integer = 0

#End Region

#Region "Public_Properties"

    Public Property QueueID() As Integer
        Get
            Return intQueueID
        End Get
        Set(ByVal intValue As Integer)
            intQueueID = intValue
        End Set
    End Property

    Public Property CallTemplateID() As Integer
        Get
            Return intCallTemplateID
        End Get
        Set(ByVal intValue As Integer)
            intCallTemplateID = intValue
        End Set
    End Property

    Public Property TaskTemplateID() As Integer
        Get
            Return intTaskTemplateID
        End Get
        Set(ByVal intValue As Integer)
            intTaskTemplateID = intValue
        End Set
    End Property

#End Region

#Region "Userdefined_Functions"

    ''' <summary>
    ''' Maps the app-relative path through the current HTTP context, so it only works during a
    ''' request. Returns False on any exception; IDs already read before the failure keep their new
    ''' values.
    ''' </summary>
    Public Function LoadSettings() As Boolean

        Dim blnFlag As Boolean = False
        Try
            Dim objXMLDoc As New System.Xml.XmlDocument
            ' With no resolver, external DTDs or entities referenced by the file are not fetched.
            objXMLDoc.XmlResolver = Nothing

            objXMLDoc.Load(System.Web.HttpContext.Current.Server.MapPath("~/modules/Jalnotix/JourneyManagementConfig.xml"))

            Call GetSettings(objXMLDoc.ChildNodes, 0)

            objXMLDoc = Nothing

            blnFlag = True

        Catch ex As Exception
            blnFlag = False
        End Try

        Return blnFlag

    End Function

    ''' <summary>
    ''' Element names match case-insensitively at any depth. A matched element is not descended
    ''' into, and if a name repeats, the last one in document order wins.
    ''' </summary>
    Private Sub GetSettings(ByVal objNodeList As System.Xml.XmlNodeList, ByVal intLevel As Integer)

        Dim objNode As System.Xml.XmlNode

        For Each objNode In objNodeList

            Select Case objNode.Name.ToUpper
                Case "QUEUEID"
                    ' Non-numeric text resets the ID to 0. Text like "99999999999" passes
                    ' IsNumeric but overflows Integer in CType, which makes LoadSettings return
                    ' False.
                    If IsNumeric(objNode.InnerXml) = True Then
                        intQueueID = CType(objNode.InnerXml, Integer)
                    Else
                        intQueueID = 0
                    End If

                Case "CALLTEMPLATE"
                    If IsNumeric(objNode.InnerXml) = True Then
                        intCallTemplateID = CType(objNode.InnerXml, Integer)
                    Else
                        intCallTemplateID = 0
                    End If

                Case "TASKTEMPLATE"
                    If IsNumeric(objNode.InnerXml) = True Then
                        intTaskTemplateID = CType(objNode.InnerXml, Integer)
                    Else
                        intTaskTemplateID = 0
                    End If

                Case Else
                    ' Unmatched elements are searched only when they have children, so settings
                    ' may sit under any wrapper elements.
                    If objNode.HasChildNodes = True Then
                        intLevel = intLevel + 1
                        Call GetSettings(objNode.ChildNodes, intLevel)
                    End If

            End Select

        Next

    End Sub

#End Region

End Class

Public Class JourneyManagementDashboardNav
    Inherits System.Web.UI.Page

#Region "Form_Designer_Variables"

    Protected WithEvents Form1 As System.Web.UI.HtmlControls.HtmlForm

#End Region

#Region "Form_Load"

    ''' <summary>
    ''' The load handler is empty, so the page runs no code of its own when it loads.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

    End Sub

#End Region


End Class
