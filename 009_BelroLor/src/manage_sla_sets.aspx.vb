' Maps each combination of five organisational keys (Company, Site, CostCentre, BDivision,
' BDepartment) to an SLA value held in tbl_SLAMapping. On the first request it fills the five key
' drop-downs and the SLA list from distinct values already in that table. On postback a numeric
' mode value decides the action: mode 1 looks up the SLA for the chosen keys and preselects it,
' and mode 2 saves the chosen SLA. Lookup_SLA and Set_SLA turn the sentinel list values <NULL> and
' <EMPTY> into SQL in the same way. Set_SLA relies on the UID found by Lookup_SLA to choose
' between an update and an insert.
#Region " Option Statements "

Option Explicit On
Option Strict On

#End Region

#Region " Imports "

Imports AlreRen.belroLor.Library

Imports Microsoft.Practices.EnterpriseLibrary.Common
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Data.Common
Imports System.Data.Sql
Imports System.Data.SqlClient

#End Region

Partial Public Class manage_sla_sets
    Inherits System.Web.UI.Page

#Region " Global Variables "

    Dim strConnect As String = AppConfiguration.ConnectionStringSettings.ConnectionString
    ''' <summary>
    ''' Set_Keys and Set_AvailableSLAs use this shared field, while Set_SLA and Lookup_SLA declare a
    ''' local strSQL that hides it.
    ''' </summary>
    Dim strSQL As String

    Private oSecurityCheck As SecurityCheck = New SecurityCheck()
    Public oGlobalSettings As GlobalSettings = New GlobalSettings()

#End Region

#Region " Windows Form Designer generated code "

    'Required by the Web Form Designer
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim intMode As Integer = 0
        Dim intSLAID As Integer = 0
        Dim strSLA As String = ""
        Dim strReqSLA As String = ""

        ' This must be assigned before RunCheck and IsAdministrator are called in the postback
        ' branch.
        oSecurityCheck.ConnectionString = oGlobalSettings.ConnectionString

        If Not IsPostBack() Then
            ' The first load never enables btnSet; only a postback that passes the administrator
            ' check does.
            btnSet.Disabled = True

            Page.DataBind()

            ' The key lists are filled only on the first load; each call appends items, so calling
            ' it again would duplicate entries.
            Call Set_Keys(1)
            Call Set_Keys(2)
            Call Set_Keys(3)
            Call Set_Keys(4)
            Call Set_Keys(5)

            ' An empty string means no SLA is preselected.
            Call Set_AvailableSLAs("")
        Else
            ' The disabled state is worked out again on every postback and then serves as the
            ' permission flag for the save in mode 2.
            btnSet.Disabled = True

            If oSecurityCheck.RunCheck = True Then
                If oSecurityCheck.IsAdministrator() = True Then
                    btnSet.Disabled = False
                End If
            End If

            ' A blank or non-numeric mode becomes 0, which matches no case, so only the permission
            ' check runs.
            If IsNumeric(txtMode.Value) = True Then
                intMode = CInt(txtMode.Value)
            Else
                intMode = 0
            End If

            Select Case intMode
                Case 1
                    ' Only strSLA is used here; the UID found is not needed to preselect the list.
                    Lookup_SLA(intSLAID, strSLA)

                    ' The SLA list is rebuilt so that the stored SLA for the chosen keys is
                    ' selected, or the placeholder when no row matches.
                    Call Set_AvailableSLAs(strSLA)
                Case 2
                    'Set SLA.
                    strReqSLA = lstSLA.SelectedItem.Value

                    ' The placeholder item has value "", so choosing it skips the save, and the
                    ' save also needs the administrator check to have passed on this same request.
                    If strReqSLA <> "" AndAlso btnSet.Disabled = False Then
                        ' This lookup sets intSLAID so that Set_SLA knows whether a row already
                        ' exists for these keys.
                        Lookup_SLA(intSLAID, strSLA)

                        Call Set_SLA(intSLAID, strReqSLA)
                    End If
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Writes strReqSLA for the five selected keys and returns the ExecuteNonQuery row count. It
    ''' updates row intSLAID when that is non-zero, and otherwise inserts a new row.
    ''' </summary>
    Function Set_SLA(intSLAID As Integer, strReqSLA As String) As Integer
        Dim strSQL As String = ""
        Dim strSQLFields As String = ""
        Dim strSQLValues As String = ""
        Dim rtnValue As Integer = 0

        'Get Keys.
        Dim strKey1 As String = lstKey1.SelectedItem.Value
        Dim strKey2 As String = lstKey2.SelectedItem.Value
        Dim strKey3 As String = lstKey3.SelectedItem.Value
        Dim strKey4 As String = lstKey4.SelectedItem.Value
        Dim strKey5 As String = lstKey5.SelectedItem.Value

        ' 0 is the value Lookup_SLA leaves when no row matched the selected keys.
        If intSLAID <> 0 Then
            'Update existing record.
            strSQL = "UPDATE tbl_SLAMapping SET SLA = @SLA WHERE UID = " & intSLAID.ToString
        Else
            'Insert new record.

            'Prepare fields.

            strSQLFields = "(Company, Site, CostCentre, BDivision, BDepartment, SLA)"

            'Prepare values.
            If strKey1 = "<NULL>" Or strKey1 = "<EMPTY>" Then
                ' Sentinels become SQL literals so the column stores a real NULL or an empty
                ' string, while any other value becomes a parameter placeholder; for example
                ' "<NULL>" gives NULL, "<EMPTY>" gives '', and "X1" gives @Key1 bound to "X1".
                If strKey1 = "<NULL>" Then
                    strKey1 = "NULL"
                End If

                If strKey1 = "<EMPTY>" Then
                    strKey1 = "''"
                End If
            Else
                strKey1 = "@Key1"
            End If

            If strKey2 = "<NULL>" Or strKey2 = "<EMPTY>" Then
                If strKey2 = "<NULL>" Then
                    strKey2 = "NULL"
                End If

                If strKey2 = "<EMPTY>" Then
                    strKey2 = "''"
                End If
            Else
                strKey2 = "@Key2"
            End If

            If strKey3 = "<NULL>" Or strKey3 = "<EMPTY>" Then
                If strKey3 = "<NULL>" Then
                    strKey3 = "NULL"
                End If

                If strKey3 = "<EMPTY>" Then
                    strKey3 = "''"
                End If
            Else
                strKey3 = "@Key3"
            End If

            If strKey4 = "<NULL>" Or strKey4 = "<EMPTY>" Then
                If strKey4 = "<NULL>" Then
                    strKey4 = "NULL"
                End If

                If strKey4 = "<EMPTY>" Then
                    strKey4 = "''"
                End If
            Else
                strKey4 = "@Key4"
            End If

            If strKey5 = "<NULL>" Or strKey5 = "<EMPTY>" Then
                If strKey5 = "<NULL>" Then
                    strKey5 = "NULL"
                End If

                If strKey5 = "<EMPTY>" Then
                    strKey5 = "''"
                End If
            Else
                strKey5 = "@Key5"
            End If

            ' With Key1 "<NULL>", Key2 "<EMPTY>" and three ordinary values, this gives "(NULL, '',
            ' @Key3, @Key4, @Key5, @SLA)".
            strSQLValues = "(" & strKey1 & ", " & strKey2 & ", " & strKey3 & ", " & strKey4 & ", " & strKey5 & ", @SLA)"

            strSQL = "INSERT INTO tbl_SLAMapping " & strSQLFields & " VALUES " & strSQLValues
        End If

        Dim db As Database = New SqlDatabase(strConnect)
        Dim cmd As DbCommand = db.GetSqlStringCommand(strSQL)

        ' If() replaces Nothing with "", so @SLA always has a string value.
        db.AddInParameter(cmd, "@SLA", DbType.String, If(strReqSLA, ""))
        ' All five key parameters are added whether or not the SQL text refers to them, and they
        ' are bound to the raw selected values rather than the rewritten strKey variables.
        db.AddInParameter(cmd, "@Key1", DbType.String, lstKey1.SelectedItem.Value)
        db.AddInParameter(cmd, "@Key2", DbType.String, lstKey2.SelectedItem.Value)
        db.AddInParameter(cmd, "@Key3", DbType.String, lstKey3.SelectedItem.Value)
        db.AddInParameter(cmd, "@Key4", DbType.String, lstKey4.SelectedItem.Value)
        db.AddInParameter(cmd, "@Key5", DbType.String, lstKey5.SelectedItem.Value)

        ' The count of affected rows is returned, and Page_Load ignores it.
        rtnValue = db.ExecuteNonQuery(cmd)

        Set_SLA = rtnValue
    End Function

    ''' <summary>
    ''' Finds the mapping row for the selected key combination and returns its UID and SLA through
    ''' the ByRef arguments. Both are reset first, so a miss or a NULL column leaves 0 or "".
    ''' </summary>
    Sub Lookup_SLA(ByRef intSLAID As Integer, ByRef strSLA As String)
        Dim strSQL As String = ""

        strSLA = ""
        intSLAID = 0

        Dim strKey1 As String = lstKey1.SelectedItem.Value
        Dim strKey2 As String = lstKey2.SelectedItem.Value
        Dim strKey3 As String = lstKey3.SelectedItem.Value
        Dim strKey4 As String = lstKey4.SelectedItem.Value
        Dim strKey5 As String = lstKey5.SelectedItem.Value

        ' Sentinels become IS NULL or = '' tests because = NULL never matches in SQL. The
        ' placeholder value "" goes down the parameter branch and binds an empty string, so it
        ' matches the same rows as <EMPTY>.
        If strKey1 = "<NULL>" Or strKey1 = "<EMPTY>" Then
            If strKey1 = "<NULL>" Then
                strKey1 = "Company IS NULL"
            End If

            If strKey1 = "<EMPTY>" Then
                strKey1 = "Company = ''"
            End If
        Else
            strKey1 = "Company = @Key1"
        End If

        If strKey2 = "<NULL>" Or strKey2 = "<EMPTY>" Then
            If strKey2 = "<NULL>" Then
                strKey2 = "Site IS NULL"
            End If

            If strKey2 = "<EMPTY>" Then
                strKey2 = "Site = ''"
            End If
        Else
            strKey2 = "Site = @Key2"
        End If

        If strKey3 = "<NULL>" Or strKey3 = "<EMPTY>" Then
            If strKey3 = "<NULL>" Then
                strKey3 = "CostCentre IS NULL"
            End If

            If strKey3 = "<EMPTY>" Then
                strKey3 = "CostCentre = ''"
            End If
        Else
            strKey3 = "CostCentre = @Key3"
        End If

        If strKey4 = "<NULL>" Or strKey4 = "<EMPTY>" Then
            If strKey4 = "<NULL>" Then
                strKey4 = "BDivision IS NULL"
            End If

            If strKey4 = "<EMPTY>" Then
                strKey4 = "BDivision = ''"
            End If
        Else
            strKey4 = "BDivision = @Key4"
        End If

        If strKey5 = "<NULL>" Or strKey5 = "<EMPTY>" Then
            If strKey5 = "<NULL>" Then
                strKey5 = "BDepartment IS NULL"
            End If

            If strKey5 = "<EMPTY>" Then
                strKey5 = "BDepartment = ''"
            End If
        Else
            strKey5 = "BDepartment = @Key5"
        End If

        ' For example, Company "<NULL>" with the other four keys ordinary gives "WHERE Company IS
        ' NULL And Site = @Key2 AND CostCentre = @Key3 AND BDivision = @Key4 AND BDepartment =
        ' @Key5".
        strSQL = "SELECT UID, SLA FROM tbl_SLAMapping WHERE " & strKey1 & " And " & strKey2 & " AND " & strKey3 & " AND " & strKey4 & " AND " & strKey5

        Dim db As Database = New SqlDatabase(strConnect)
        Dim cmd As DbCommand = db.GetSqlStringCommand(strSQL)

        db.AddInParameter(cmd, "@Key1", DbType.String, lstKey1.SelectedItem.Value)
        db.AddInParameter(cmd, "@Key2", DbType.String, lstKey2.SelectedItem.Value)
        db.AddInParameter(cmd, "@Key3", DbType.String, lstKey3.SelectedItem.Value)
        db.AddInParameter(cmd, "@Key4", DbType.String, lstKey4.SelectedItem.Value)
        db.AddInParameter(cmd, "@Key5", DbType.String, lstKey5.SelectedItem.Value)

        Dim sdr As SqlDataReader = CType(db.ExecuteReader(cmd), SqlDataReader)

        ' Only the first row is read; with no ORDER BY, the database decides which row comes first
        ' if several rows share the same keys.
        If sdr.Read Then
            If IsDBNull(sdr.Item("UID")) = False Then
                intSLAID = CType(sdr.Item("UID"), Integer)
            End If

            If IsDBNull(sdr.Item("SLA")) = False Then
                strSLA = CType(sdr.Item("SLA"), String)
            End If
        End If

        sdr.Close()
        sdr = Nothing
    End Sub

    ''' <summary>
    ''' Fills one key drop-down, chosen by intKeyID, with a placeholder, the two sentinels, and then
    ''' the distinct non-empty values of that column in sorted order. It always returns True.
    ''' </summary>
    Function Set_Keys(ByVal intKeyID As Integer) As Boolean
        Dim strKeyValue As String
        Dim sdr As SqlDataReader

        ' Only the values 1 to 5 set a query; any other value leaves strSQL as it was and adds no
        ' list items.
        Select Case intKeyID
            Case 1
                strSQL = "SELECT DISTINCT Company FROM tbl_SLAMapping ORDER BY Company"
            Case 2
                strSQL = "SELECT DISTINCT Site FROM tbl_SLAMapping ORDER BY Site"
            Case 3
                strSQL = "SELECT DISTINCT CostCentre FROM tbl_SLAMapping ORDER BY CostCentre"
            Case 4
                strSQL = "SELECT DISTINCT BDivision FROM tbl_SLAMapping ORDER BY BDivision"
            Case 5
                strSQL = "SELECT DISTINCT BDepartment FROM tbl_SLAMapping ORDER BY BDepartment"
        End Select

        Dim db As Database = New SqlDatabase(strConnect)

        sdr = CType(db.ExecuteReader(CommandType.Text, strSQL), SqlDataReader)

        Select Case intKeyID
            Case 1
                ' The placeholder value "" is what Lookup_SLA and Set_SLA receive when the user
                ' has chosen nothing.
                lstKey1.Items.Add(New ListItem("{ Select Below }", ""))
                lstKey1.Items.Add(New ListItem("<EMPTY>", "<EMPTY>"))
                lstKey1.Items.Add(New ListItem("<NULL>", "<NULL>"))

                Do While sdr.Read
                    If IsDBNull(sdr.Item("Company")) = False Then
                        strKeyValue = CType(sdr.Item("Company"), String)

                        ' NULL and empty column values are skipped because the <NULL> and <EMPTY>
                        ' sentinels already stand for them.
                        If strKeyValue <> "" Then
                            lstKey1.Items.Add(New ListItem(strKeyValue, strKeyValue))
                        End If
                    End If
                Loop
            Case 2
                lstKey2.Items.Add(New ListItem("{ Select Below }", ""))
                lstKey2.Items.Add(New ListItem("<EMPTY>", "<EMPTY>"))
                lstKey2.Items.Add(New ListItem("<NULL>", "<NULL>"))

                Do While sdr.Read
                    If IsDBNull(sdr.Item("Site")) = False Then
                        strKeyValue = CType(sdr.Item("Site"), String)

                        If strKeyValue <> "" Then
                            lstKey2.Items.Add(New ListItem(strKeyValue, strKeyValue))
                        End If
                    End If
                Loop
            Case 3
                lstKey3.Items.Add(New ListItem("{ Select Below }", ""))
                lstKey3.Items.Add(New ListItem("<EMPTY>", "<EMPTY>"))
                lstKey3.Items.Add(New ListItem("<NULL>", "<NULL>"))

                Do While sdr.Read
                    If IsDBNull(sdr.Item("CostCentre")) = False Then
                        strKeyValue = CType(sdr.Item("CostCentre"), String)

                        If strKeyValue <> "" Then
                            lstKey3.Items.Add(New ListItem(strKeyValue, strKeyValue))
                        End If
                    End If
                Loop
            Case 4
                lstKey4.Items.Add(New ListItem("{ Select Below }", ""))
                lstKey4.Items.Add(New ListItem("<EMPTY>", "<EMPTY>"))
                lstKey4.Items.Add(New ListItem("<NULL>", "<NULL>"))

                Do While sdr.Read
                    If IsDBNull(sdr.Item("BDivision")) = False Then
                        strKeyValue = CType(sdr.Item("BDivision"), String)

                        If strKeyValue <> "" Then
                            lstKey4.Items.Add(New ListItem(strKeyValue, strKeyValue))
                        End If
                    End If
                Loop
            Case 5
                lstKey5.Items.Add(New ListItem("{ Select Below }", ""))
                lstKey5.Items.Add(New ListItem("<EMPTY>", "<EMPTY>"))
                lstKey5.Items.Add(New ListItem("<NULL>", "<NULL>"))

                Do While sdr.Read
                    If IsDBNull(sdr.Item("BDepartment")) = False Then
                        strKeyValue = CType(sdr.Item("BDepartment"), String)

                        If strKeyValue <> "" Then
                            lstKey5.Items.Add(New ListItem(strKeyValue, strKeyValue))
                        End If
                    End If
                Loop
        End Select

        sdr.Close()
        sdr = Nothing

        Set_Keys = True
    End Function

    ''' <summary>
    ''' Rebuilds the SLA list from the distinct SLA values in the mapping table and selects strSLA
    ''' when it is present. It always returns True.
    ''' </summary>
    Function Set_AvailableSLAs(strSLA As String) As Boolean
        Dim db As SqlDatabase

        'Prepare list of available SLA options.

        lstSLA.Items.Clear()

        'Refresh new SLA options.
        db = New SqlDatabase(strConnect)

        strSQL = "SELECT DISTINCT SLA FROM tbl_SLAMapping ORDER BY SLA"

        Dim sdr As SqlDataReader = CType(db.ExecuteReader(CommandType.Text, strSQL), SqlDataReader)

        Dim strItem As String
        Dim intIndex As Integer

        lstSLA.Items.Add(New ListItem("{ Select Below }", ""))

        Do While sdr.Read
            ' Unlike the key lists, this one skips only NULL, so an empty-string SLA still becomes
            ' a list item.
            If IsDBNull(sdr.Item("SLA")) = False Then
                strItem = CType(sdr.Item("SLA"), String)

                lstSLA.Items.Add(New ListItem(strItem, strItem))
            End If
        Loop

        ' FindByValue returns Nothing for an unknown value and IndexOf then gives -1, so an SLA
        ' that is not in the list keeps the default selection on the placeholder.
        If strSLA <> "" Then
            'Select nominated SLA.
            intIndex = lstSLA.Items.IndexOf(lstSLA.Items.FindByValue(strSLA))
            If intIndex <> -1 Then
                'Selected option exists.
                lstSLA.SelectedIndex = intIndex
            End If
        End If

        sdr.Close()
        sdr = Nothing

        Set_AvailableSLAs = True
    End Function

End Class
