' Exposes application settings from the configuration file as shared read-only properties, and
' each value is looked up again on every access. Two properties return named connection string
' entries. The rest read an appSettings key and fall back to a fixed value when the key is missing
' or cannot be parsed. Boolean flags compare the value with TRUE in any case, and some also accept
' 1. Numeric settings fall back to 0, -1, 3 or 5 depending on the property.
Imports System
Imports System.Configuration

Public Class AppConfiguration

    ''' <summary>
    ''' The private constructor blocks instantiation, so every member is Shared and is reached
    ''' through the class name.
    ''' </summary>
    Private Sub New()
    End Sub

    Public Shared ReadOnly Property ConnectionStringSettings() _
     As ConnectionStringSettings
        Get
            ' The indexer returns Nothing when no entry has this name, so callers get Nothing
            ' rather than an exception for a missing connection string.
            Return ConfigurationManager.ConnectionStrings("SqlServerConnectionString")
        End Get
    End Property

    Public Shared ReadOnly Property SearchConnectionStringSettings() _
     As ConnectionStringSettings
        Get
            Return ConfigurationManager.ConnectionStrings("SqlServerSearchConnectionString")
        End Get
    End Property

    Public Shared ReadOnly Property CheckBodyForHTML() As Boolean
        Get
            Dim blnReturn As Boolean = False
            Try
                ' Get returns Nothing for a missing key, so ToUpper throws and the Catch yields
                ' False. Or does not short-circuit, so both tests run. "true" or " 1 " gives True,
                ' " TRUE" fails because only the second test trims, and "yes" gives False.
                If ConfigurationManager.AppSettings.Get("CheckBodyForHTML").ToUpper = "TRUE" Or ConfigurationManager.AppSettings.Get("CheckBodyForHTML").Trim = "1" Then
                    blnReturn = True
                Else
                    blnReturn = False
                End If
            Catch ex As Exception
                blnReturn = False
            End Try

            Return blnReturn
        End Get
    End Property

    Public Shared ReadOnly Property Enable3CXIntegration() As Boolean
        Get
            Dim blnReturn As Boolean = False
            Try
                ' Parsed like CheckBodyForHTML: TRUE in any case, or 1 with surrounding spaces,
                ' enables it, and a missing key or any other value gives False.
                If ConfigurationManager.AppSettings.Get("Enable3CXIntegration").ToUpper = "TRUE" Or ConfigurationManager.AppSettings.Get("Enable3CXIntegration").Trim = "1" Then
                    blnReturn = True
                Else
                    blnReturn = False
                End If
            Catch ex As Exception
                blnReturn = False
            End Try

            Return blnReturn
        End Get
    End Property

    Public Shared ReadOnly Property ServerIP3CX() As String
        Get
            Dim strReturn As String = String.Empty
            Try
                ' A missing key makes Get return Nothing without throwing, so this property
                ' returns Nothing rather than the empty string set in the Catch.
                strReturn = ConfigurationManager.AppSettings.Get("ServerIP3CX")
            Catch ex As Exception
                strReturn = ""
            End Try

            Return strReturn
        End Get
    End Property

    Public Shared ReadOnly Property ServerPort3CX() As Integer
        Get
            Dim intReturn As Integer = 0
            Try
                ' IsNumeric guards the conversion: "1234" gives 1234, while "abc" or a missing key
                ' gives 0. A numeric value too large for Integer passes IsNumeric but makes CType
                ' throw, and the Catch also returns 0.
                If IsNumeric(ConfigurationManager.AppSettings.Get("ServerPort3CX")) Then
                    intReturn = CType(ConfigurationManager.AppSettings.Get("ServerPort3CX"), Integer)
                Else
                    intReturn = 0
                End If
            Catch ex As Exception
                intReturn = 0
            End Try

            Return intReturn
        End Get
    End Property

    Public Shared ReadOnly Property External3CXDialPrefix() As Integer
        Get
            Dim intReturn As Integer = 0
            Try
                ' Parsed the same way as ServerPort3CX, but because the result is an Integer, a
                ' configured value such as "09" comes back as 9 and loses its leading zero.
                If IsNumeric(ConfigurationManager.AppSettings.Get("External3CXDialPrefix")) Then
                    intReturn = CType(ConfigurationManager.AppSettings.Get("External3CXDialPrefix"), Integer)
                Else
                    intReturn = 0
                End If
            Catch ex As Exception
                intReturn = 0
            End Try

            Return intReturn
        End Get
    End Property

    Public Shared ReadOnly Property EnableCRMEvents() As Boolean
        Get
            Dim blnReturn As Boolean = False
            Try
                ' Unlike CheckBodyForHTML, only TRUE in any case enables this, so "1" gives False,
                ' and a missing key gives False through the Catch.
                If ConfigurationManager.AppSettings.Get("EnableCRMEvents").ToUpper = "TRUE" Then
                    blnReturn = True
                Else
                    blnReturn = False
                End If
            Catch ex As Exception
                blnReturn = False
            End Try

            Return blnReturn
        End Get
    End Property

    Public Shared ReadOnly Property Debug() As Boolean
        Get
            Dim blnReturn As Boolean = False
            Try
                ' Same rule as EnableCRMEvents: only TRUE in any case turns this flag on.
                If ConfigurationManager.AppSettings.Get("Debug").ToUpper = "TRUE" Then
                    blnReturn = True
                Else
                    blnReturn = False
                End If
            Catch ex As Exception
                blnReturn = False
            End Try

            Return blnReturn
        End Get
    End Property

    Public Shared ReadOnly Property EnableChat() As Boolean
        Get
            Dim blnReturn As Boolean = False
            Try
                If ConfigurationManager.AppSettings.Get("EnableChat").ToUpper = "TRUE" Then
                    blnReturn = True
                Else
                    blnReturn = False
                End If
            Catch ex As Exception
                ' A missing key throws on ToUpper, and here the Catch returns True, so this flag
                ' is on unless the key is present with a value other than TRUE.
                blnReturn = True
            End Try

            Return blnReturn
        End Get
    End Property

    Public Shared ReadOnly Property ApplicationTheme() As String
        Get
            Dim strReturn As String = String.Empty
            Try
                ' The "default" value applies only if Get throws, because an absent key returns
                ' Nothing instead.
                strReturn = ConfigurationManager.AppSettings.Get("ApplicationTheme")
            Catch ex As Exception
                strReturn = "default"
            End Try

            Return strReturn
        End Get
    End Property

    Public Shared ReadOnly Property LogTable() As String
        Get
            Dim strReturn As String = String.Empty
            Try
                strReturn = ConfigurationManager.AppSettings.Get("LogTable")
            Catch ex As Exception
                strReturn = ""
            End Try

            Return strReturn
        End Get
    End Property

    Public Shared ReadOnly Property SQLVersion() As Integer
        Get
            Dim intVersion As Integer = 0
            Try
                ' -1 marks a value that CInt could not convert, such as "abc", which keeps it
                ' apart from a configured 0.
                intVersion = CInt(ConfigurationManager.AppSettings.Get("SQLVersion"))
            Catch ex As Exception
                intVersion = -1
            End Try

            Return intVersion
        End Get
    End Property

    Public Shared ReadOnly Property ThemeCode() As String
        Get
            Dim strReturn As String = String.Empty
            Try
                strReturn = ConfigurationManager.AppSettings.Get("ThemeCode")
            Catch ex As Exception

            End Try

            Return strReturn
        End Get
    End Property

    Public Shared ReadOnly Property LoginAttempts() As Integer
        Get
            Dim intLoginAttempts As Integer = 3
            Try
                ' If() substitutes "3" when the key is missing, and a non-numeric value such as
                ' "x" makes CInt throw, so both cases yield 3.
                intLoginAttempts = CInt(If(ConfigurationManager.AppSettings.Get("LoginAttempts"), "3"))
            Catch ex As Exception
                intLoginAttempts = 3
            End Try

            Return intLoginAttempts
        End Get
    End Property

    Public Shared ReadOnly Property AccountLockoutTimer() As Integer
        Get
            Dim intAcclockoutTimer As Integer = 5
            Try
                ' Same pattern as LoginAttempts, with 5 as the fallback for a missing or
                ' non-numeric value.
                intAcclockoutTimer = CInt(If(ConfigurationManager.AppSettings.Get("AccountLockoutTimer"), "5"))
            Catch ex As Exception
                intAcclockoutTimer = 5
            End Try

            Return intAcclockoutTimer
        End Get
    End Property

End Class
