''' <summary>
''' Holds one footer menu entry as seven plain values (an integer ID and width, plus text, action,
''' target, icon and visibility strings), each exposed through a property that reads or writes its
''' private field with no checks or conversion, so the empty constructor leaves the integers at 0
''' and the strings Nothing until a caller assigns them.
''' </summary>
Public Class CustomFooterMenu
    Private _intFooterMenuID As Integer
    Private _strFooterMenuText As String
    Private _strFooterMenuAction As String
    Private _strFooterMenuTarget As String
    Private _strFooterMenuIcon As String
    Private _intFooterMenuWidth As Integer
    Private _strFooterMenuVisibility As String

    Public Sub New()
    End Sub

    Public Property FooterMenuID As Integer
        Get
            Return _intFooterMenuID
        End Get
        Set(value As Integer)
            _intFooterMenuID = value
        End Set
    End Property

    Public Property FooterMenuText As String
        Get
            Return _strFooterMenuText
        End Get
        Set(value As String)
            _strFooterMenuText = value
        End Set
    End Property

    Public Property FooterMenuAction As String
        Get
            Return _strFooterMenuAction
        End Get
        Set(value As String)
            _strFooterMenuAction = value
        End Set
    End Property

    Public Property FooterMenuTarget As String
        Get
            Return _strFooterMenuTarget
        End Get
        Set(value As String)
            _strFooterMenuTarget = value
        End Set
    End Property

    Public Property FooterMenuIcon As String
        Get
            Return _strFooterMenuIcon
        End Get
        Set(value As String)
            _strFooterMenuIcon = value
        End Set
    End Property

    Public Property FooterMenuWidth As Integer
        Get
            Return _intFooterMenuWidth
        End Get
        Set(value As Integer)
            _intFooterMenuWidth = value
        End Set
    End Property

    Public Property FooterMenuVisibility As String
        Get
            Return _strFooterMenuVisibility
        End Get
        Set(value As String)
            _strFooterMenuVisibility = value
        End Set
    End Property
End Class
