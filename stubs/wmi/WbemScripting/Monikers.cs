// Stands in for the winmgmts: moniker of VB's GetObject: a module in the global namespace, so that VB
// programs referencing this assembly find its GetObject before Interaction.GetObject; every other
// path goes on to Interaction.GetObject.
using System;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using WbemScripting;

[StandardModule]
public static class WbemMonikers
{
    /// <summary>winmgmts:\\HOST\namespace or winmgmts://HOST/namespace - a connection to the namespace.</summary>
    public static object GetObject(string PathName)
    {
        const string prefix = "winmgmts:";
        if (PathName == null || !PathName.StartsWith(prefix, StringComparison.OrdinalIgnoreCase)) return Interaction.GetObject(PathName);
        return new SWbemServices(PathName.Substring(prefix.Length));
    }
}
