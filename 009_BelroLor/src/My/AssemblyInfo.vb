' The assembly's descriptive attributes, which about.aspx and main.aspx read (the project's own AssemblyInfo is not in
' the tree; the suite builds with GenerateAssemblyInfo off). No version attribute: the licence check compares the
' licence's version with the assembly's.
Imports System.Reflection

<Assembly: AssemblyTitle("BelroLor")>
<Assembly: AssemblyDescription("Helpdesk and CRM web application")>
<Assembly: AssemblyCompany("AlreRen")>
<Assembly: AssemblyProduct("belroLor")>
<Assembly: AssemblyCopyright("")>
