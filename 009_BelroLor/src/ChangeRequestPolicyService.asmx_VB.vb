' Exposes one script-callable web method that passes a set of change-request attributes to a
' ChangeRequestPolicy object, asks it to check for a policy conflict, and returns the conflicting
' policy's ID and name as a small XML document. The connection string is read from configuration
' when the service instance is created. It is handed to the policy object along with the other
' inputs. The check has to run after every input is set and before the result properties are read.
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel
Imports System.Configuration
Imports System.Xml

<System.Web.Script.Services.ScriptService()> _
<System.Web.Services.WebService(Namespace:="http://tempuri.org/")> _
<System.Web.Services.WebServiceBinding(ConformsTo:=WsiProfiles.BasicProfile1_1)> _
<ToolboxItem(False)> _
Public Class ChangeRequestPolicyService
    Inherits System.Web.Services.WebService

    ''' <summary>
    ''' Resolved from the SqlServerConnectionString entry when the instance is constructed. If that
    ''' entry is absent, ConnectionStrings returns Nothing and constructing the service throws.
    ''' </summary>
    Private strConnect As String = System.Configuration.ConfigurationManager.ConnectionStrings("SqlServerConnectionString").ConnectionString

    <WebMethod()> _
    Public Function CheckForPolicyConflict(ByVal ChangeRequestTypeID As Int32, ByVal QueueID As Int32, ByVal GroupID As Int32, ByVal PriorityID As Int32, _
                                           ByVal Key1 As Int32, ByVal key2 As Int32, ByVal key3 As Int32, _
                                           ByVal ProductTypeID As Int32, ByVal ProductID As Int32, _
                                           ByVal ServiceAreaID As Int32, ByVal SymptomCodeID As Int32) As XmlDocument

        Dim xDoc As New XmlDocument
        Dim output As String = String.Empty
        Dim oPolicy As New ChangeRequestPolicy

        oPolicy.ConnectionString = strConnect
        oPolicy.ChangeRequestTypeID = ChangeRequestTypeID
        oPolicy.QueueID = QueueID
        oPolicy.GroupID = GroupID
        oPolicy.PriorityID = PriorityID
        oPolicy.Key1 = Key1
        oPolicy.Key2 = key2
        oPolicy.Key3 = key3
        oPolicy.ProductTypeID = ProductTypeID
        oPolicy.ProductID = ProductID
        oPolicy.ServiceAreaID = ServiceAreaID
        oPolicy.SymptomCodeID = SymptomCodeID

        ' ConflictPolicyID and ConflictPolicyName are read only after this call, so every input
        ' property above must be assigned first.
        oPolicy.CheckForPolicyConflict()

        ' The name goes inside a CDATA section so that characters such as & or < in it need no
        ' escaping. The ID is written as its numeric text.
        output = "<?xml version=""1.0"" encoding=""utf-8"" ?>" & _
                 "<ConflictPolicy>" & _
                    "<ConflictPolicyID>" & oPolicy.ConflictPolicyID.ToString & "</ConflictPolicyID>" & _
                    "<ConflictPolicyName><![CDATA[" & oPolicy.ConflictPolicyName & "]]></ConflictPolicyName>" & _
                 "</ConflictPolicy>"

        xDoc.LoadXml(output)

        oPolicy = Nothing

        CheckForPolicyConflict = xDoc
    End Function
End Class
