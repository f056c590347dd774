// Stands in for the .NET Framework's System.Management.dll: same name and version, so programs
// compiled against the framework load this copy from their own folder.
using System.Reflection;
using System.Runtime.CompilerServices;

[assembly: AssemblyTitle("System.Management (WMI stand-in over a file repository)")]
[assembly: AssemblyVersion("4.0.0.0")]
[assembly: AssemblyFileVersion("4.0.0.0")]
