// Stands in for the .NET Framework's System.Management.Instrumentation.dll: same name and version, so
// provider assemblies compiled against the framework load this copy from their own folder.
using System.Reflection;

[assembly: AssemblyTitle("System.Management.Instrumentation (WMI provider extension stand-in)")]
[assembly: AssemblyVersion("4.0.0.0")]
[assembly: AssemblyFileVersion("4.0.0.0")]
