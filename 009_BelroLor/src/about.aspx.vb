Imports System.Reflection
Imports AlreRen.belroLor.Library
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Public Class about
    Inherits System.Web.UI.Page
    Public oGlobalSettings As New GlobalSettings
#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region
    ''' <summary>
    ''' GetExecutingAssembly returns the assembly that contains this class, so these values describe
    ''' the compiled site code rather than any library it references.
    ''' </summary>
    Public ReadOnly Property AsmName() As String
        Get
            Return (System.Reflection.Assembly.GetExecutingAssembly.GetName.Name.ToString)
        End Get
    End Property
    ''' <summary>
    ''' FullName adds version, culture and public key token after the simple name returned by
    ''' AsmName.
    ''' </summary>
    Public ReadOnly Property AsmFQName() As String
        Get
            Return (System.Reflection.Assembly.GetExecutingAssembly.GetName.FullName.ToString)
        End Get
    End Property
    ''' <summary>
    ''' CodeBase is the location the assembly was loaded from, given as a URI string rather than a
    ''' plain file path.
    ''' </summary>
    Public ReadOnly Property CodeBase() As String
        Get
            Return System.Reflection.Assembly.GetExecutingAssembly.CodeBase
        End Get
    End Property
    ''' <summary>
    ''' Each attribute property asks for its attribute type without inherited attributes and returns
    ''' the first match; attributes(0) needs that attribute declared on the assembly, because with
    ''' none the array is empty and indexing it throws.
    ''' </summary>
    Public ReadOnly Property Copyright() As String
        Get
            Dim attributes() As Object
            Dim attribType As System.Type
            Dim attrib As AssemblyCopyrightAttribute
            attribType = GetType(AssemblyCopyrightAttribute)
            attributes = System.Reflection.Assembly.GetExecutingAssembly.GetCustomAttributes(attribType, False)
            attrib = CType(attributes(0), AssemblyCopyrightAttribute)
            Return attrib.Copyright

        End Get
    End Property
    Public ReadOnly Property Company() As String
        Get
            Dim attributes() As Object
            Dim attribType As System.Type
            Dim attrib As AssemblyCompanyAttribute
            attribType = GetType(AssemblyCompanyAttribute)
            attributes = System.Reflection.Assembly.GetExecutingAssembly.GetCustomAttributes(attribType, False)
            attrib = CType(attributes(0), AssemblyCompanyAttribute)
            Return attrib.Company
        End Get
    End Property
    Public ReadOnly Property Description() As String
        Get
            Dim attributes() As Object
            Dim attribType As System.Type
            Dim attrib As AssemblyDescriptionAttribute
            attribType = GetType(AssemblyDescriptionAttribute)
            attributes = System.Reflection.Assembly.GetExecutingAssembly.GetCustomAttributes(attribType, False)
            attrib = CType(attributes(0), AssemblyDescriptionAttribute)
            Return attrib.Description
        End Get
    End Property
    Public ReadOnly Property Product() As String
        Get
            Dim attributes() As Object
            Dim attribType As System.Type
            Dim attrib As AssemblyProductAttribute
            attribType = GetType(AssemblyProductAttribute)
            attributes = System.Reflection.Assembly.GetExecutingAssembly.GetCustomAttributes(attribType, False)
            attrib = CType(attributes(0), AssemblyProductAttribute)
            Return attrib.Product
        End Get
    End Property
    Public ReadOnly Property ProductTitle() As String
        Get
            Dim attributes() As Object
            Dim attribType As System.Type
            Dim attrib As AssemblyTitleAttribute
            attribType = GetType(AssemblyTitleAttribute)
            attributes = System.Reflection.Assembly.GetExecutingAssembly.GetCustomAttributes(attribType, False)
            attrib = CType(attributes(0), AssemblyTitleAttribute)
            Return attrib.Title
        End Get
    End Property

    ''' <summary>
    ''' Version.ToString gives all four parts, major.minor.build.revision, separated by dots.
    ''' </summary>
    Public ReadOnly Property Version() As String
        Get
            Return System.Reflection.Assembly.GetExecutingAssembly.GetName.Version.ToString
        End Get
    End Property

    ''' <summary>
    ''' GetBuildVersion queries the database on every load, postbacks included, before the page is
    ''' data-bound.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Put user code to initialize the page here
        lblBuild.Text = GetBuildVersion()
        Page.DataBind()
    End Sub

    ''' <summary>
    ''' Reads only the first row of tbl_CurrentVersion; an empty table or a NULL value yields an
    ''' empty string, and CType converts any other column value to text.
    ''' </summary>
    Public Function GetBuildVersion() As String
        Dim strSQL As String = ""
        Dim strReply As String = ""
        Dim sqlDatabase As SqlDatabase

        strSQL = "SELECT CurrentVersion FROM tbl_CurrentVersion "

        sqlDatabase = New SqlDatabase(oGlobalSettings.ConnectionString)
        Dim oCMD As System.Data.Common.DbCommand = sqlDatabase.GetSqlStringCommand(strSQL)
        ' The timeout comes from GlobalSettings so this query follows the site-wide command limit.
        oCMD.CommandTimeout = oGlobalSettings.SQLCommandTimeout

        Dim objReader As SqlClient.SqlDataReader = sqlDatabase.ExecuteReader(oCMD)
        If objReader.Read Then
            If Not IsDBNull(objReader("CurrentVersion")) Then
                strReply = CType(objReader("CurrentVersion"), String)
            End If
        End If

        ' The reader is closed and the command disposed before the value is returned.
        objReader.Close()
        objReader = Nothing
        oCMD.Dispose()

        Return strReply
    End Function

End Class
