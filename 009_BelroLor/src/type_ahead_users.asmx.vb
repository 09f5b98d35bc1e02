' Serves type-ahead lookups of application users as XML. GetUsers returns up to 50 rows of ID,
' first name, last name and e-mail from tbl_Users, sorted by first and then last name, under a
' UserData root element.
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel
Imports Microsoft.Practices
Imports Microsoft.Practices.EnterpriseLibrary
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Data.SqlClient
Imports System.Xml

<System.Web.Services.WebService(Namespace:="http://tempuri.org/")> _
<System.Web.Services.WebServiceBinding(ConformsTo:=WsiProfiles.BasicProfile1_1)> _
<ToolboxItem(False)> _
Public Class type_ahead_users
    Inherits System.Web.Services.WebService
    Private oGlobalSettings As New AlreRen.belroLor.Library.GlobalSettings

    <WebMethod()> Public Function GetUsers(ByVal Filter As String) As XmlDocument
        Dim xmlResults As New XmlDocument
        Dim strXML As String = String.Empty
        Dim strSearchSQL As String = String.Empty
        Dim strDSN As String = oGlobalSettings.ConnectionString

        strSearchSQL = "SELECT TOP 50 tbl_Users.UserID, tbl_Users.FirstName, tbl_Users.LastName, tbl_Users.Email" & _
                " FROM tbl_Users" & _
                " WHERE tbl_Users.FirstName + ' ' + tbl_Users.LastName LIKE @Filter" & _
                " ORDER BY tbl_Users.FirstName, tbl_Users.LastName"

        Dim mySQLDB As New SqlDatabase(strDSN)
        Dim dstResults As New DataSet
        Dim objCommand As Common.DbCommand = mySQLDB.GetSqlStringCommand(strSearchSQL)
        ' Wildcards on both sides make this a contains match: "ann" finds both Ann Lee and Joanne
        ' Smith.
        mySQLDB.AddInParameter(objCommand, "@Filter", SqlDbType.NVarChar, "%" & Filter & "%")
        dstResults = mySQLDB.ExecuteDataSet(objCommand)
        dstResults.DataSetName = "UserData"
        strXML = dstResults.GetXml
        xmlResults.LoadXml(strXML)
        Return xmlResults
    End Function

End Class
