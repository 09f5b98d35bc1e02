' Reads the label overrides into a lookup and gets new integer values from two stored procedures.
' All three functions build their SqlDatabase from the ConnectionString property, so it must be
' set before any of them is called. SiteID and Region are only stored and read back; no function
' in this class uses them. LoadSystemLabels swallows any exception and returns what it has read.
' The two Get_ functions let exceptions reach the caller.
Imports System.Web
Imports System.Web.HttpContext
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql

Public Class VersaAssetsManagerSystemTools

    Private _strConnectionString As String
    Private _intSiteID As Int32
    Private _intRegionID As Int32

    Public Property ConnectionString() As String
        Get
            Return _strConnectionString
        End Get
        Set(ByVal Value As String)
            _strConnectionString = Value
        End Set
    End Property

    Public Property SiteID() As Int32
        Get
            Return _intSiteID
        End Get
        Set(ByVal Value As Int32)
            _intSiteID = Value
        End Set
    End Property

    Public Property Region() As Int32
        Get
            Return _intRegionID
        End Get
        Set(ByVal Value As Int32)
            _intRegionID = Value
        End Set
    End Property

    ''' <summary>
    ''' Builds a Hashtable that maps each SystemLabel to its CustomLabel, skipping rows where either
    ''' column is null. Hashtable.Add throws on a repeated SystemLabel. That exception, like any
    ''' other, is caught below, so the caller gets only the entries read before the failure, or an
    ''' empty table.
    ''' </summary>
    Public Function LoadSystemLabels() As Hashtable

        Dim myReturn As New Hashtable

        Dim strSQL As String = "SELECT SystemLabel, CustomLabel FROM tbl_SystemLabels"
        Dim dr As SqlClient.SqlDataReader = Nothing

        Try

            Dim oData As New SqlDatabase(Me._strConnectionString)
            dr = CType(oData.ExecuteReader(CommandType.Text, strSQL), SqlClient.SqlDataReader)

            While dr.Read
                If IsDBNull(dr("SystemLabel")) = False AndAlso IsDBNull(dr("CustomLabel")) = False Then
                    myReturn.Add(dr("SystemLabel"), dr("CustomLabel"))
                End If
            End While

            ' The reader is closed and cleared here, so the Finally block closes it only when an
            ' exception left it open.
            dr.Close()
            dr = Nothing

        Catch ex As Exception

        Finally
            If dr IsNot Nothing Then
                dr.Close()
            End If
        End Try

        Return myReturn

    End Function

    ''' <summary>
    ''' Runs sp_GetNextVersaAssetID with one 4-byte int output parameter, AssetID, and returns that
    ''' value once ExecuteNonQuery has completed.
    ''' </summary>
    Public Function Get_NewVersaAsset() As Integer

        Dim myReturn As Integer
        Dim oData As New SqlDatabase(Me._strConnectionString)
        Dim cmdGetOperator As Common.DbCommand = oData.GetStoredProcCommand("sp_GetNextVersaAssetID")

        oData.AddOutParameter(cmdGetOperator, "AssetID", SqlDbType.Int, 4)
        oData.ExecuteNonQuery(cmdGetOperator)

        ' The name passed here must be the same one registered with AddOutParameter above, or no
        ' value is found.
        myReturn = CType(oData.GetParameterValue(cmdGetOperator, "AssetID"), Integer)

        cmdGetOperator.Dispose()
        cmdGetOperator = Nothing

        Return myReturn

    End Function

    ''' <summary>
    ''' Follows the same output-parameter pattern as Get_NewVersaAsset, this time through
    ''' sp_GetNextVersaAssetActionCount and its AssetActionCount parameter.
    ''' </summary>
    Public Function Get_NewVersaAssetActionCount() As Integer

        Dim myReturn As Integer
        Dim oData As New SqlDatabase(Me._strConnectionString)
        Dim cmdGetOperator As Common.DbCommand = oData.GetStoredProcCommand("sp_GetNextVersaAssetActionCount")

        oData.AddOutParameter(cmdGetOperator, "AssetActionCount", SqlDbType.Int, 4)
        oData.ExecuteNonQuery(cmdGetOperator)

        myReturn = CType(oData.GetParameterValue(cmdGetOperator, "AssetActionCount"), Integer)

        cmdGetOperator.Dispose()
        cmdGetOperator = Nothing

        Return myReturn

    End Function

End Class
