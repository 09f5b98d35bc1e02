''' <summary>
''' Defines a filter entry and a paging container that bundles a PagingHeader, a list of filters and
''' rows of custom columns. All of these are created empty with the object, so none starts as
''' Nothing.
''' </summary>
Public Class PagingFilter

Public Sub New()
End Sub
''' <summary>
''' The filter ID is text, so numeric and non-numeric identifiers are kept alike.
''' </summary>
Private strFilterID As String = String.Empty
Public Property FilterID() As String
Get
Return strFilterID
End Get
Set(ByVal value As String)
strFilterID = value
End Set
End Property

Private strFilterTitle As String = String.Empty
Public Property FilterTitle() As String
Get
Return strFilterTitle
End Get
Set(ByVal value As String)
strFilterTitle = value
End Set
End Property

Private strFilterDesc As String = String.Empty
Public Property FilterDescription() As String
Get
Return strFilterDesc
End Get
Set(ByVal value As String)
strFilterDesc = value
End Set
End Property
End Class
Public Class versaPagingData
Public Sub New()
End Sub

Private m_pagingHeader As PagingHeader = New PagingHeader()
Public Property versaPagingHeader As PagingHeader
Get
return m_pagingHeader
End Get
Set(value As PagingHeader)
m_pagingHeader = value
End Set
End Property

Private m_pagingFilters As List(Of PagingFilter) = New List(Of PagingFilter)()
Public Property versaPagingFilters As List(Of PagingFilter)
Get
Return m_pagingFilters
End Get
Set(value As List(Of PagingFilter))
m_pagingFilters = value
End Set
End Property


''' <summary>
''' Each row holds two untyped ArrayLists. Nothing here makes their lengths match, so pairing a
''' display value with its width by index relies on whoever fills them.
''' </summary>
Public Class CustomColumns
Dim aryDisplayValues As ArrayList = New ArrayList()
Public Property DisplayValues As ArrayList
Get
	Return aryDisplayValues
End Get
Set(value As ArrayList)
	aryDisplayValues = value
End Set
End Property

Dim aryColumnWidths As ArrayList = New ArrayList()
Public Property ColumnWidths As ArrayList
Get
	Return aryColumnWidths
End Get
Set(value As ArrayList)
	aryColumnWidths = value
End Set
End Property

End Class

''' <summary>
''' Rows of custom columns, empty from construction.
''' </summary>
Private m_versaData As List(Of CustomColumns) = New List(Of CustomColumns)()
Public Property versaData As List(Of CustomColumns)
Get
Return m_versaData
End Get
Set(value As List(Of CustomColumns))
m_versaData = value
End Set
End Property

End Class
