' Stand-in for Owin.IAppBuilder (the OWIN start-up interface; not the original library). 009's Startup.Configuration
' takes one and adds no middleware to it.

Namespace Owin

    ''' <summary>What an OWIN start-up class is given to add middleware to.</summary>
    Public Interface IAppBuilder
    End Interface

End Namespace
