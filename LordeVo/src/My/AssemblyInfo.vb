Imports System.Reflection
Imports System.Runtime.InteropServices

' General Information about an assembly is controlled through the following
' set of attributes. Change these attribute values to modify the information
' associated with an assembly.

<Assembly: AssemblyTitle("QuadeTo Sync")>
<Assembly: AssemblyDescription("QuickBooks sync client for QuadeTo.com")>
<Assembly: AssemblyCompany("QuadeTo")>
<Assembly: AssemblyProduct("QuadeTo Sync")>
<Assembly: AssemblyCopyright("Copyright © QuadeTo")>
<Assembly: AssemblyTrademark("")>

<Assembly: ComVisible(False)>

' The tests drive the forms through their Friend controls.
<Assembly: Runtime.CompilerServices.InternalsVisibleTo("App.Tests")>

' Application.ProductVersion is this file version; it is compared with the service's current version.
<Assembly: AssemblyVersion("2.5.0.0")>
<Assembly: AssemblyFileVersion("2.5.0.0")>
