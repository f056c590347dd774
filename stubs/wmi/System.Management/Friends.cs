// The WMI stand-in's scripting front end (WbemScripting) and provider host (System.Management.Instrumentation)
// work on the repository through its internal API.
using System.Runtime.CompilerServices;

[assembly: InternalsVisibleTo("System.Management.Instrumentation")]
[assembly: InternalsVisibleTo("WbemScripting")]
