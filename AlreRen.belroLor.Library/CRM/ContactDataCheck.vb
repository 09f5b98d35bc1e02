''' <summary>
''' Maps the destination fields chosen for a contacts import (009's ContactsImport) to tbl_Contacts
''' columns, from the field list the import page builds: a table with FieldName (the label shown) and
''' DBFieldName (the column).
''' </summary>
Public Class ContactDataCheck

    Public Property DataTableName As DataSet

    ''' <summary>The DBFieldName of the field named by its label or column; "" when the list has no such field.</summary>
    Public Function GetDefaultDBFieldName(ByVal strField As String) As String
        If DataTableName Is Nothing OrElse DataTableName.Tables.Count = 0 Then Return ""
        For Each row As DataRow In DataTableName.Tables(0).Rows
            If String.Compare(CRMStr(row("FieldName")), strField, True) = 0 OrElse String.Compare(CRMStr(row("DBFieldName")), strField, True) = 0 Then
                Return CRMStr(row("DBFieldName"))
            End If
        Next
        Return ""
    End Function

End Class
