' Creates the belroLor database from the script set that 002 (System Management Console) installs
' from, in the same order and the same way as its New Installation: dbcreate.xml names the create,
' structure and data scripts; the create script runs on master with <BELROLOR_DBNAME>,
' <TRUSTEDACCOUNT> and <AUTHTYPE> replaced; the others run in the new database; then
' belroLor_Dictionary.sql and GrantPermissions_ForRemote.sql (<LOGINNAME>, <LOGINPASSWORD>). Each
' script is cut into batches where "GO" is followed by a carriage return. Last, the module
' connection settings are aligned with this connection, as the console offers to do.
' Usage: DbCreate.exe <SQLScripts folder> <server> <database> <login> <password>
Public Module Program

    Function Main(ByVal args() As String) As Integer
        If args.Length < 5 Then
            Console.Error.WriteLine("Usage: DbCreate.exe <SQLScripts folder> <server> <database> <login> <password>")
            Return 2
        End If
        Try
            CreateDatabase(args(0), args(1), args(2), args(3), args(4))
        Catch ex As Exception
            Console.Error.WriteLine(ex.Message)
            Return 1
        End Try
        Console.WriteLine("Database '" & args(2) & "' created on " & args(1) & ".")
        Return 0
    End Function

    ''' <summary>
    ''' Runs the New Installation script set of strFolder on the server. Throws on the first
    ''' failing batch, naming the script and the batch.
    ''' </summary>
    Public Sub CreateDatabase(ByVal strFolder As String, ByVal strServer As String, ByVal strDatabase As String, ByVal strLogin As String, ByVal strPassword As String)
        Dim strMaster As String = "Data Source=" & strServer & ";Initial Catalog=master;User ID=" & strLogin & ";Password=" & strPassword & ";Pooling=false"
        Dim strTarget As String = "Data Source=" & strServer & ";Initial Catalog=" & strDatabase & ";User ID=" & strLogin & ";Password=" & strPassword & ";Pooling=false"

        Dim xmlDoc As New Xml.XmlDocument
        xmlDoc.Load(Path.Combine(strFolder, "dbcreate.xml"))
        Dim strCreate As String = "", strStruct As String = "", strData As String = ""
        For Each xmlScripts As Xml.XmlNode In xmlDoc.GetElementsByTagName("SetupScripts")
            For Each xmlNode As Xml.XmlNode In xmlScripts.ChildNodes
                If InStr(xmlNode.Name, "DBCreateScript", CompareMethod.Text) <> 0 Then
                    strCreate = xmlNode.InnerText
                ElseIf InStr(xmlNode.Name, "StructScript", CompareMethod.Text) <> 0 Then
                    strStruct = xmlNode.InnerText
                ElseIf InStr(xmlNode.Name, "DataScript", CompareMethod.Text) <> 0 Then
                    strData = xmlNode.InnerText
                End If
            Next
        Next

        Dim strScript As String = File.ReadAllText(Path.Combine(strFolder, strCreate))
        strScript = strScript.Replace("<BELROLOR_DBNAME>", strDatabase)
        strScript = strScript.Replace("<TRUSTEDACCOUNT>", "NT AUTHORITY\NETWORK SERVICE")
        strScript = strScript.Replace("<AUTHTYPE>", "SQL")
        RunScript(strMaster, strCreate, strScript)

        RunScript(strTarget, strStruct, File.ReadAllText(Path.Combine(strFolder, strStruct)))
        RunScript(strTarget, strData, File.ReadAllText(Path.Combine(strFolder, strData)))
        RunScript(strTarget, "belroLor_Dictionary.sql", File.ReadAllText(Path.Combine(strFolder, "belroLor_Dictionary.sql")))

        strScript = File.ReadAllText(Path.Combine(strFolder, "GrantPermissions_ForRemote.sql"))
        strScript = strScript.Replace("<BELROLOR_DBNAME>", strDatabase)
        strScript = strScript.Replace("<LOGINNAME>", strLogin)
        strScript = strScript.Replace("<LOGINPASSWORD>", strPassword)
        RunScript(strTarget, "GrantPermissions_ForRemote.sql", strScript)

        AlignConnections(strTarget, strServer, strDatabase, strLogin, strPassword)
    End Sub

    ''' <summary>
    ''' Runs one script batch by batch, as Console.ExecuteSQLScriptFile does: "GO" followed by a
    ''' carriage return ends a batch, and the first failing batch stops the run.
    ''' </summary>
    Public Sub RunScript(ByVal strConnect As String, ByVal strName As String, ByVal strContent As String)
        Dim aryBatches() As String = Replace(strContent, "GO" & vbCr, "~").Split("~"c)
        Using oConnection As New SqlConnection(strConnect)
            oConnection.Open()
            For Each strBatch As String In aryBatches
                If strBatch.Trim() <> "" Then
                    Using oCommand As New SqlCommand(strBatch, oConnection)
                        oCommand.CommandTimeout = 600
                        Try
                            oCommand.ExecuteNonQuery()
                        Catch ex As SqlException
                            Throw New ApplicationException(strName & ": " & ex.Message & vbNewLine & strBatch.Trim(), ex)
                        End Try
                    End Using
                End If
            Next
        End Using
        Console.WriteLine(strName & ": " & aryBatches.Length.ToString & " batches")
    End Sub

    ''' <summary>
    ''' Points the module connection settings (TypeID 6 rows: server, database, user, password) at
    ''' this database with this login.
    ''' </summary>
    Sub AlignConnections(ByVal strConnect As String, ByVal strServer As String, ByVal strDatabase As String, ByVal strLogin As String, ByVal strPassword As String)
        Using oConnection As New SqlConnection(strConnect)
            oConnection.Open()
            Using oCommand As New SqlCommand("UPDATE tbl_ApplicationSettings SET Value1 = @Server, Value2 = @Database, Value3 = @Login, Value4 = @Password WHERE TypeID = 6", oConnection)
                oCommand.Parameters.AddWithValue("@Server", strServer)
                oCommand.Parameters.AddWithValue("@Database", strDatabase)
                oCommand.Parameters.AddWithValue("@Login", strLogin)
                oCommand.Parameters.AddWithValue("@Password", strPassword)
                oCommand.ExecuteNonQuery()
            End Using
        End Using
    End Sub

End Module
