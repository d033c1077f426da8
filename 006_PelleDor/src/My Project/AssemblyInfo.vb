Imports System.Reflection
Imports System.Runtime.InteropServices

' The values My.Application.Info shows: the product name is the window, tray and message-box title.
<Assembly: AssemblyTitle("Misario Update Console")>
<Assembly: AssemblyDescription("Keeps the Misario products installed on this computer up to date.")>
<Assembly: AssemblyCompany("Misario")>
<Assembly: AssemblyProduct("Misario Update Console")>
<Assembly: AssemblyCopyright("Copyright © Misario")>
<Assembly: ComVisible(False)>
<Assembly: AssemblyVersion("1.0.0.0")>
<Assembly: AssemblyFileVersion("1.0.0.0")>
