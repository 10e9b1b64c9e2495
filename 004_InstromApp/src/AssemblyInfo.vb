Imports System.Reflection

' The program's version is the one the kernel names (Anwendung.DatenbankVersion); the online
' update, the release stamp and the version texts read it.
<Assembly: AssemblyVersion("5.2.0.0")>
<Assembly: AssemblyFileVersion("5.2.0.0")>
