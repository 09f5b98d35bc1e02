Imports System.Reflection
Imports Microsoft.VisualBasic

Public Class ProjectInfo

	' This region holds public properties for the Assembly Attributes
	Public ReadOnly Property AsmName() As String
		Get
			Return System.Reflection.Assembly.GetExecutingAssembly.GetName.Name.ToString
		End Get
	End Property

	Public ReadOnly Property AsmFQName() As String
		Get
			' FullName adds version, culture and public key token to the simple name returned by
			' AsmName.
			Return System.Reflection.Assembly.GetExecutingAssembly.GetName.FullName.ToString
		End Get
	End Property

	Public ReadOnly Property CodeBase() As String
		Get
			Return System.Reflection.Assembly.GetExecutingAssembly.CodeBase
		End Get
	End Property


	Public ReadOnly Property Copyright() As String
		Get
			Dim asmExecutingCopyright As Type = GetType(System.Reflection.AssemblyCopyrightAttribute)
			Dim mCopyrightAttribs() As Object
			Dim mCopyrightAttrib As AssemblyCopyrightAttribute

			' Passing False skips inherited attributes. The array holds every matching attribute,
			' and only the first is used. If the assembly does not declare the attribute, the
			' array is empty and reading element 0 throws IndexOutOfRangeException. Company,
			' Description, Product and Title follow the same pattern.
			mCopyrightAttribs = Assembly.GetExecutingAssembly.GetCustomAttributes(asmExecutingCopyright, False)
			mCopyrightAttrib = CType(mCopyrightAttribs(0), AssemblyCopyrightAttribute)

			Return mCopyrightAttrib.Copyright
		End Get
	End Property

	Public ReadOnly Property Company() As String
		Get
			Dim asmExecutingCompany As Type = GetType(System.Reflection.AssemblyCompanyAttribute)
			Dim mCompanyAttribs() As Object
			Dim mCompanyAttrib As AssemblyCompanyAttribute

			mCompanyAttribs = Assembly.GetExecutingAssembly.GetCustomAttributes(asmExecutingCompany, False)
			mCompanyAttrib = CType(mCompanyAttribs(0), AssemblyCompanyAttribute)

			Return mCompanyAttrib.Company
		End Get
	End Property


	Public ReadOnly Property Description() As String
		Get
			Dim asmExecutingDescription As Type = GetType(System.Reflection.AssemblyDescriptionAttribute)
			Dim mDescriptionAttribs() As Object
			Dim mDescriptionAttrib As AssemblyDescriptionAttribute

			mDescriptionAttribs = Assembly.GetExecutingAssembly.GetCustomAttributes(asmExecutingDescription, False)
			mDescriptionAttrib = CType(mDescriptionAttribs(0), AssemblyDescriptionAttribute)

			Return mDescriptionAttrib.Description
		End Get
	End Property


	Public ReadOnly Property Product() As String
		Get
			Dim asmExecutingProduct As Type = GetType(System.Reflection.AssemblyProductAttribute)
			Dim mProductAttribs() As Object
			Dim mProductAttrib As AssemblyProductAttribute

			mProductAttribs = Assembly.GetExecutingAssembly.GetCustomAttributes(asmExecutingProduct, False)
			mProductAttrib = CType(mProductAttribs(0), AssemblyProductAttribute)

			Return mProductAttrib.Product
		End Get
	End Property


	Public ReadOnly Property Title() As String
		Get
			Dim asmExecutingTitle As Type = GetType(System.Reflection.AssemblyTitleAttribute)
			Dim mTitleAttribs() As Object
			Dim mTitleAttrib As AssemblyTitleAttribute

			mTitleAttribs = Assembly.GetExecutingAssembly.GetCustomAttributes(asmExecutingTitle, False)
			mTitleAttrib = CType(mTitleAttribs(0), AssemblyTitleAttribute)

			Return mTitleAttrib.Title
		End Get
	End Property

	Public ReadOnly Property Version() As String
		Get
			' Version.ToString yields all four parts, major.minor.build.revision, so version 1.2
			' is returned as 1.2.0.0.
			Return System.Reflection.Assembly.GetExecutingAssembly.GetName.Version.ToString
		End Get
	End Property

End Class
