' Stand-in for the licence classes of Quiksoft EasyMail .NET (one per component: SMTP, POP3, IMAP4, SSL, Parse).
' Not the original library. The real components need a licence key bought from the vendor; this stand-in cannot tell
' a bought key from any other string, so it takes no key as valid: every component stays unlicensed and throws its
' LicenseException when it is used, as the real one does without a valid key. Only a test may switch a component to
' licensed, by calling License.SetLicensedForTests() itself.

Namespace Quiksoft.EasyMail

    ''' <summary>Licence state of one component.</summary>
    Friend NotInheritable Class LicenseState

        Private ReadOnly _component As String
        Private _key As String = ""
        Private _licensedForTests As Boolean

        Friend Sub New(ByVal component As String)
            _component = component
        End Sub

        Friend Property Key() As String
            Get
                Return _key
            End Get
            Set(ByVal value As String)
                _key = If(value, "")
            End Set
        End Property

        Friend Property LicensedForTests() As Boolean
            Get
                Return _licensedForTests
            End Get
            Set(ByVal value As Boolean)
                _licensedForTests = value
            End Set
        End Property

        ''' <summary>Returns the refusal text, or Nothing when the component may run.</summary>
        Friend Function Refusal() As String
            If _licensedForTests Then Return Nothing
            If _key = "" Then Return "EasyMail " & _component & ": no license key has been set."
            Return "EasyMail " & _component & ": the license key is not valid."
        End Function

    End Class

End Namespace

Namespace Quiksoft.EasyMail.SMTP

    Public NotInheritable Class License
        Friend Shared ReadOnly State As New Quiksoft.EasyMail.LicenseState("SMTP")

        Private Sub New()
        End Sub

        Public Shared Property Key() As String
            Get
                Return State.Key
            End Get
            Set(ByVal value As String)
                State.Key = value
            End Set
        End Property

        ''' <summary>FOR TESTS ONLY: switches the SMTP component to licensed (True) or back to unlicensed (False).</summary>
        Public Shared Sub SetLicensedForTests(Optional ByVal licensed As Boolean = True)
            State.LicensedForTests = licensed
        End Sub

        Friend Shared Sub Check()
            Dim strRefusal As String = State.Refusal()
            If strRefusal IsNot Nothing Then Throw New LicenseException(strRefusal)
        End Sub
    End Class

    Public Class LicenseException
        Inherits Exception
        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub
    End Class

End Namespace

Namespace Quiksoft.EasyMail.POP3

    Public NotInheritable Class License
        Friend Shared ReadOnly State As New Quiksoft.EasyMail.LicenseState("POP3")

        Private Sub New()
        End Sub

        Public Shared Property Key() As String
            Get
                Return State.Key
            End Get
            Set(ByVal value As String)
                State.Key = value
            End Set
        End Property

        ''' <summary>FOR TESTS ONLY: switches the POP3 component to licensed (True) or back to unlicensed (False).</summary>
        Public Shared Sub SetLicensedForTests(Optional ByVal licensed As Boolean = True)
            State.LicensedForTests = licensed
        End Sub

        Friend Shared Sub Check()
            Dim strRefusal As String = State.Refusal()
            If strRefusal IsNot Nothing Then Throw New LicenseException(strRefusal)
        End Sub
    End Class

    Public Class LicenseException
        Inherits Exception
        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub
    End Class

End Namespace

Namespace Quiksoft.EasyMail.IMAP4

    Public NotInheritable Class License
        Friend Shared ReadOnly State As New Quiksoft.EasyMail.LicenseState("IMAP4")

        Private Sub New()
        End Sub

        Public Shared Property Key() As String
            Get
                Return State.Key
            End Get
            Set(ByVal value As String)
                State.Key = value
            End Set
        End Property

        ''' <summary>FOR TESTS ONLY: switches the IMAP4 component to licensed (True) or back to unlicensed (False).</summary>
        Public Shared Sub SetLicensedForTests(Optional ByVal licensed As Boolean = True)
            State.LicensedForTests = licensed
        End Sub

        Friend Shared Sub Check()
            Dim strRefusal As String = State.Refusal()
            If strRefusal IsNot Nothing Then Throw New LicenseException(strRefusal)
        End Sub
    End Class

    Public Class LicenseException
        Inherits Exception
        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub
    End Class

End Namespace

Namespace Quiksoft.EasyMail.SSL

    Public NotInheritable Class License
        Friend Shared ReadOnly State As New Quiksoft.EasyMail.LicenseState("SSL")

        Private Sub New()
        End Sub

        Public Shared Property Key() As String
            Get
                Return State.Key
            End Get
            Set(ByVal value As String)
                State.Key = value
            End Set
        End Property

        ''' <summary>FOR TESTS ONLY: switches the SSL component to licensed (True) or back to unlicensed (False).</summary>
        Public Shared Sub SetLicensedForTests(Optional ByVal licensed As Boolean = True)
            State.LicensedForTests = licensed
        End Sub

        Friend Shared Sub Check()
            Dim strRefusal As String = State.Refusal()
            If strRefusal IsNot Nothing Then Throw New LicenseException(strRefusal)
        End Sub
    End Class

    Public Class LicenseException
        Inherits Exception
        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub
    End Class

End Namespace

Namespace Quiksoft.EasyMail.Parse

    Public NotInheritable Class License
        Friend Shared ReadOnly State As New Quiksoft.EasyMail.LicenseState("Parse")

        Private Sub New()
        End Sub

        Public Shared Property Key() As String
            Get
                Return State.Key
            End Get
            Set(ByVal value As String)
                State.Key = value
            End Set
        End Property

        ''' <summary>FOR TESTS ONLY: switches the Parse component to licensed (True) or back to unlicensed (False).</summary>
        Public Shared Sub SetLicensedForTests(Optional ByVal licensed As Boolean = True)
            State.LicensedForTests = licensed
        End Sub

        Friend Shared Sub Check()
            Dim strRefusal As String = State.Refusal()
            If strRefusal IsNot Nothing Then Throw New LicenseException(strRefusal)
        End Sub
    End Class

    Public Class LicenseException
        Inherits Exception
        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub
    End Class

End Namespace
