Imports System
Imports System.Reflection
Imports System.Runtime.InteropServices

' General Information about an assembly is controlled through the following
' set of attributes. Change these attribute values to modify the information
' associated with an assembly.

' Review the values of the assembly attributes

<Assembly: AssemblyTitle("AllergyMaster")>
<Assembly: AssemblyDescription("Ασθενείς, επισκέψεις και τέστ αλλεργίας ενός ιατρείου")>
<Assembly: AssemblyCompany("")>
<Assembly: AssemblyProduct("AllergyMaster")>
<Assembly: AssemblyCopyright("")>
<Assembly: AssemblyTrademark("")>

<Assembly: ComVisible(False)>

' The tests drive the program's own classes and settings.
<Assembly: Runtime.CompilerServices.InternalsVisibleTo("AllergyMaster.Tests")>

' Version information for an assembly consists of the following four values:
'
'      Major Version
'      Minor Version
'      Build Number
'      Revision
'
<Assembly: AssemblyVersion("1.0.1.0")>
<Assembly: AssemblyFileVersion("1.0.1.0")>
