Imports System.Reflection

' General Information about an assembly is controlled through the following 
' set of attributes. Change these attribute values to modify the information
' associated with an assembly.
<Assembly: AssemblyVersion("26.11.15.0")> 
<Assembly: AssemblyFileVersion("26.11.15.0")> 
