Imports System.Reflection
Imports System.Resources
Imports System.Runtime.InteropServices

<Assembly: AssemblyTitle("BSTest4")> 
<Assembly: AssemblyDescription("")> 
<Assembly: AssemblyConfiguration("")> 
<Assembly: AssemblyCompany("")> 
<Assembly: AssemblyProduct("BSTest4")> 
<Assembly: AssemblyTrademark("")> 
<Assembly: AssemblyCulture("")> 

'The ComVisible attribute makes .NET types in an assembly not visible to COM components. 
'To make a single type visible to COM code, set ComVisible to True on that type.
<Assembly: ComVisible(False)> 

'The following GUID is for the ID of the Typelib if this project is exposed to COM
<Assembly: Guid("a19bc34d-d78e-4cd8-abbb-07cd08dcaf60")> 

'Version information for an assembly consists of the following four values:
'      Major Version
'      Minor Version
'      Build Number
'      Revision
'
'The Assembly Version number used during the build process.
'It can either be a specific value as shown below or you can default the Revision and Build Numbers 
'by using the "*" as shown below:
<Assembly: AssemblyVersion("1.0.0.0")> 
