Imports System.Reflection

' General information about the assembly, shown by the About box (My.Application.Info).
<Assembly: AssemblyTitle("MIR Interface v5")>
<Assembly: AssemblyDescription("Shows the monitor information collected on a client: monitors, EDID data and current display settings.")>
<Assembly: AssemblyCompany("Ralrato Inc.")>
<Assembly: AssemblyProduct("Monitor Information Reporting v5")>
<Assembly: AssemblyCopyright("Copyright © Ralrato Inc.")>

<Assembly: AssemblyVersion("5.0.0.0")>
<Assembly: AssemblyFileVersion("5.0.0.0")>

<Assembly: System.Runtime.CompilerServices.InternalsVisibleTo("MIRInterfacev5.Tests")>
