' Assembly attributes of the System.Web.DataVisualization stand-in. Its version is above the framework's 4.0.0.0, so
' that the build's reference conflict resolution picks this assembly over the reference assembly of that name.
Imports System.Reflection

<Assembly: AssemblyTitle("System.Web.DataVisualization stand-in")>
<Assembly: AssemblyVersion("4.0.0.1")>
<Assembly: AssemblyFileVersion("4.0.0.1")>
