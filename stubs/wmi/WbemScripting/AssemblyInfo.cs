// Stands in for the WMI scripting type library (wbemdisp) and the Windows Script Host network object.
using System.Reflection;

[assembly: AssemblyTitle("WbemScripting (WMI scripting stand-in)")]
[assembly: AssemblyVersion("1.2.0.0")]
[assembly: AssemblyFileVersion("1.2.0.0")]
