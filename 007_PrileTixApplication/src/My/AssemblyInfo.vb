Imports System.Reflection

' The program's name, maker and version as My.Application.Info gives them (title bar, splash,
' the data folder under the common documents).
<Assembly: AssemblyTitle("PrileTixApplication")>
<Assembly: AssemblyProduct("PrileTix")>
<Assembly: AssemblyCompany("PrileTix")>
<Assembly: AssemblyCopyright("")>
<Assembly: AssemblyVersion("1.0.0.0")>
<Assembly: AssemblyFileVersion("1.0.0.0")>
