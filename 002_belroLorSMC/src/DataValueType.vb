''' <summary>
''' An item of a settings drop-down list: the value saved to tbl_ApplicationSettings and the text shown for it.
''' </summary>
Public Class DataValueType
    Private strDataValue As String = ""
    Private strDisplayValue As String = ""

    Public Sub New()
    End Sub

    Public Sub New(ByVal DataValue As String, ByVal DisplayValue As String)
        strDataValue = DataValue
        strDisplayValue = DisplayValue
    End Sub

    Public Property DataValue() As String
        Get
            Return strDataValue
        End Get
        Set(ByVal value As String)
            strDataValue = value
        End Set
    End Property

    Public Property DisplayValue() As String
        Get
            Return strDisplayValue
        End Get
        Set(ByVal value As String)
            strDisplayValue = value
        End Set
    End Property

    'the combo box shows this
    Public Overrides Function ToString() As String
        Return strDisplayValue
    End Function
End Class
