' Stand-in for the address types of MailBee.Mime (MailBee.NET). Not the original library: only what 009 calls
' (Smtp.From.Email, Smtp.To.Add).

Namespace MailBee.Mime

    Public Class EmailAddress
        Private _email As String = ""
        Private _displayName As String = ""

        Public Sub New()
        End Sub

        Public Sub New(ByVal email As String)
            Me.Email = email
        End Sub

        Public Property Email() As String
            Get
                Return _email
            End Get
            Set(ByVal value As String)
                _email = If(value, "")
            End Set
        End Property

        Public Property DisplayName() As String
            Get
                Return _displayName
            End Get
            Set(ByVal value As String)
                _displayName = If(value, "")
            End Set
        End Property
    End Class

    Public Class EmailAddressCollection
        Inherits CollectionBase

        Default Public ReadOnly Property Item(ByVal index As Integer) As EmailAddress
            Get
                Return CType(List(index), EmailAddress)
            End Get
        End Property

        ''' <summary>Adds one address, or several separated by commas or semicolons.</summary>
        Public Sub Add(ByVal emails As String)
            For Each strOne As String In If(emails, "").Split(New Char() {","c, ";"c}, StringSplitOptions.RemoveEmptyEntries)
                If strOne.Trim() <> "" Then List.Add(New EmailAddress(strOne.Trim()))
            Next
        End Sub
    End Class

End Namespace
