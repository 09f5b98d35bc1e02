Imports System.Reflection

''' <summary>
''' The running program's product details, read from its assembly information.
''' </summary>
Public Class ProjectInfo
    ''' <summary>
    ''' GetEntryAssembly can return Nothing, so If falls back to the assembly containing this class.
    ''' </summary>
    Private objAssembly As Assembly = If(Assembly.GetEntryAssembly(), Assembly.GetExecutingAssembly())

    Public ReadOnly Property Title() As String
        Get
            Dim objTitle As AssemblyTitleAttribute = CType(Attribute.GetCustomAttribute(objAssembly, GetType(AssemblyTitleAttribute)), AssemblyTitleAttribute)
            ' With no title attribute, the assembly's simple name is returned instead.
            Return If(objTitle Is Nothing, objAssembly.GetName.Name, objTitle.Title)
        End Get
    End Property

    Public ReadOnly Property Version() As String
        Get
            Return objAssembly.GetName.Version.ToString
        End Get
    End Property

    Public ReadOnly Property Copyright() As String
        Get
            Dim objCopyright As AssemblyCopyrightAttribute = CType(Attribute.GetCustomAttribute(objAssembly, GetType(AssemblyCopyrightAttribute)), AssemblyCopyrightAttribute)
            Return If(objCopyright Is Nothing, "", objCopyright.Copyright)
        End Get
    End Property

End Class
