' Stand-in for Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase (Enterprise Library Data block).
' Not the original library: a small replacement holding only the members the suite calls, over System.Data.SqlClient.

Namespace Microsoft.Practices.EnterpriseLibrary.Data.Sql

    Public Class SqlDatabase
        Inherits Microsoft.Practices.EnterpriseLibrary.Data.Database

        Public Sub New(ByVal connectionString As String)
            MyBase.New(connectionString, SqlClientFactory.Instance)
        End Sub

        Public Overrides Function BuildParameterName(ByVal name As String) As String
            If name Is Nothing Then Throw New ArgumentNullException("name")
            If name.StartsWith("@") Then Return name
            Return "@" & name
        End Function

        Public Overloads Sub AddInParameter(ByVal command As DbCommand, ByVal name As String, ByVal dbType As SqlDbType, ByVal value As Object)
            Dim p As SqlParameter = CType(NewParameter(command, name, ParameterDirection.Input, 0), SqlParameter)
            p.SqlDbType = dbType
            p.Value = If(value, DBNull.Value)
        End Sub

        Public Overloads Sub AddInParameter(ByVal command As DbCommand, ByVal name As String, ByVal dbType As SqlDbType, ByVal sourceColumn As String, ByVal sourceVersion As DataRowVersion)
            Dim p As SqlParameter = CType(NewParameter(command, name, ParameterDirection.Input, 0), SqlParameter)
            p.SqlDbType = dbType
            p.SourceColumn = sourceColumn
            p.SourceVersion = sourceVersion
        End Sub

        Public Overloads Sub AddOutParameter(ByVal command As DbCommand, ByVal name As String, ByVal dbType As SqlDbType, ByVal size As Integer)
            Dim p As SqlParameter = CType(NewParameter(command, name, ParameterDirection.Output, size), SqlParameter)
            p.SqlDbType = dbType
            p.Value = DBNull.Value
        End Sub

    End Class

End Namespace
