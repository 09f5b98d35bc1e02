''' <summary>
''' Describes a navigation bar as a list of menu items plus a message string. Each item keeps its
''' text, image, sizes, click and navigation values and sub-menu settings purely as stored values.
''' No method here reads or combines them, so whatever renders the bar decides how they are used.
''' </summary>
Public Class NavbarMenu

	''' <summary>
	''' All string fields start as empty strings and the sub-menu flag as False, so a new item never
	''' returns Nothing unless a caller sets it.
	''' </summary>
	Public Class NavbarMenuItem
		Private menu_Text As String = String.Empty
		Private menu_Image As String = String.Empty
		''' <summary>
		''' Sizes are kept as text, so a value such as "120px" is stored exactly as given and is
		''' neither checked nor converted.
		''' </summary>
		Private menu_Width As String = String.Empty
		Private menu_Height As String = String.Empty
		Private menu_Click As String = String.Empty
		Private menu_NavURL As String = String.Empty
		Private menu_NavTarget As String = String.Empty
		Private menu_SubMenu As Boolean = False
		Private menu_SubMenuWidth As String = String.Empty
		Private menu_SubMenuHeight As String = String.Empty

		Public Property SubMenu As Boolean
			Get
				Return menu_SubMenu
			End Get
			Set(ByVal value As Boolean)
				menu_SubMenu = value
			End Set
		End Property

		Public Property SubMenuWidth As String
			Get
				Return menu_SubMenuWidth
			End Get
			Set(ByVal value As String)
				menu_SubMenuWidth = value
			End Set
		End Property

		Public Property SubMenuHeight As String
			Get
				Return menu_SubMenuHeight
			End Get
			Set(ByVal value As String)
				menu_SubMenuHeight = value
			End Set
		End Property

		Public Property MenuText() As String
			Get
				Return menu_Text
			End Get
			Set(ByVal value As String)
				menu_Text = value
			End Set
		End Property

		Public Property MenuImage() As String
			Get
				Return menu_Image
			End Get
			Set(ByVal value As String)
				menu_Image = value
			End Set
		End Property

		Public Property Width() As String
			Get
				Return menu_Width
			End Get
			Set(ByVal value As String)
				menu_Width = value
			End Set
		End Property

		Public Property Height() As String
			Get
				Return menu_Height
			End Get
			Set(ByVal value As String)
				menu_Height = value
			End Set
		End Property

		Public Property MenuClick() As String
			Get
				Return menu_Click
			End Get
			Set(ByVal value As String)
				menu_Click = value
			End Set
		End Property

		Public Property NavURL() As String
			Get
				Return menu_NavURL
			End Get
			Set(ByVal value As String)
				menu_NavURL = value
			End Set
		End Property

		Public Property NavTarget() As String
			Get
				Return menu_NavTarget
			End Get
			Set(ByVal value As String)
				menu_NavTarget = value
			End Set
		End Property

	End Class

	''' <summary>
	''' Creating the list here lets callers add items straight away; assigning Nothing through the
	''' setter later removes that guarantee.
	''' </summary>
	Public Sub New()
		NavbarData = New List(Of NavbarMenuItem)()
	End Sub

	Private m_NavbarData As List(Of NavbarMenuItem)
	Public Property NavbarData As List(Of NavbarMenuItem)
		Get
			Return m_NavbarData
		End Get
		Set(value As List(Of NavbarMenuItem))
			m_NavbarData = value
		End Set
	End Property


	Private _sysMsg As String = String.Empty
	Public Property SystemMessage() As String
		Get
			Return _sysMsg
		End Get
		Set(ByVal value As String)
			_sysMsg = value
		End Set
	End Property

End Class
