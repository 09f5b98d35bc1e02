Imports System.Reflection
Imports System.Runtime.InteropServices

' General Information about an assembly is controlled through the following
' set of attributes. Change these attribute values to modify the information
' associated with an assembly.

<Assembly: AssemblyTitle("belroLor System Management Console")>
<Assembly: AssemblyDescription("Sets up and configures belroLor")>
<Assembly: AssemblyCompany("AlreRen")>
<Assembly: AssemblyProduct("belroLor-SMC")>
<Assembly: AssemblyCopyright("Copyright © AlreRen")>
<Assembly: AssemblyTrademark("")>

<Assembly: ComVisible(False)>

<Assembly: AssemblyVersion("1.0.0.0")>
<Assembly: AssemblyFileVersion("1.0.0.0")>
