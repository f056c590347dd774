// Lets the provider host of the System.Management.Instrumentation stand-in answer the classes that
// managed providers registered (a query of such a class runs the provider's enumerator).
using System.Linq;
using System.Reflection;

namespace System.Runtime.CompilerServices
{
    [AttributeUsage(AttributeTargets.Method)]
    internal sealed class ModuleInitializerAttribute : Attribute { }
}

namespace System.Management
{
    internal static class HostedProviders
    {
        static MethodInfo resolve;
        static bool absent;

        [Runtime.CompilerServices.ModuleInitializer]
        internal static void Hook() => Behaviours.Resolvers.Add(Resolve);

        static Behaviour Resolve(string ns, string cls)
        {
            if (absent) return null;
            if (resolve == null)
            {
                const string name = "System.Management.Instrumentation";
                Assembly host;
                try { host = AppDomain.CurrentDomain.GetAssemblies().FirstOrDefault(a => a.GetName().Name == name) ?? Assembly.Load(name + ", Version=4.0.0.0"); }
                catch (Exception) { absent = true; return null; }   // no provider host beside the program
                resolve = host.GetType(name + ".ProviderHost", true).GetMethod("Resolve", BindingFlags.Public | BindingFlags.Static);
            }
            try { return (Behaviour)resolve.Invoke(null, new object[] { ns, cls }); }
            catch (TargetInvocationException e) { throw e.InnerException; }
        }
    }
}
