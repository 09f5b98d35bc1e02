' Stand-in for System.Web.Optimization.BundleTable and BundleCollection (not the original library): the application's
' one table of script and style bundles. 009 registers none (its pages link their files directly), so a bundle is
' only a name with the virtual paths of its files.

Namespace System.Web.Optimization

    Public Class Bundle
        Private ReadOnly _path As String
        Private ReadOnly _files As New List(Of String)

        Public Sub New(ByVal virtualPath As String)
            _path = virtualPath
        End Sub

        Public ReadOnly Property Path() As String
            Get
                Return _path
            End Get
        End Property

        Public Function Include(ParamArray virtualPaths As String()) As Bundle
            _files.AddRange(virtualPaths)
            Return Me
        End Function
    End Class

    Public Class BundleCollection
        Inherits System.Collections.ObjectModel.Collection(Of Bundle)
    End Class

    Public NotInheritable Class BundleTable
        Private Shared ReadOnly _bundles As New BundleCollection()

        Private Sub New()
        End Sub

        ''' <summary>The bundles of the application.</summary>
        Public Shared ReadOnly Property Bundles() As BundleCollection
            Get
                Return _bundles
            End Get
        End Property
    End Class

End Namespace
