''' <summary>
''' One page of list output under the ixvador names the contacts list's scripts read
''' (ixvadorPagingHeader, ixvadorData): the same shape as versaPagingData, whose header and row
''' classes it uses.
''' </summary>
Public Class ixvadorPagingData

    Public Property ixvadorPagingHeader As PagingHeader = New PagingHeader()

    Public Property ixvadorData As List(Of CustomColumns) = New List(Of CustomColumns)()

    ''' <summary>One row of the list (versaPagingData's row).</summary>
    Public Class CustomColumns
        Inherits versaPagingData.CustomColumns
    End Class

End Class
