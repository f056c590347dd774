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
    /// <summary>winmgmts:[{security}!]\\HOST\namespace or winmgmts://HOST/namespace[:Class...] - a connection (or the object named).</summary>
    public static object GetObject(string PathName = null, string Class = null)
    {
        const string prefix = "winmgmts:";
        if (PathName == null || !PathName.StartsWith(prefix, StringComparison.OrdinalIgnoreCase)) return Interaction.GetObject(PathName, Class);
        var path = PathName.Substring(prefix.Length);
        if (path.StartsWith("{")) path = path.Substring(path.IndexOf('}') + 1).TrimStart('!');
        var p = System.Management.ObjPath.Parse(path, null);
        var services = new SWbemServices(p.Namespace);
        return p.ClassName == null ? (object)services : services.Get(path);
    }
}
