// Stands in for the .NET Framework's System.Management.Instrumentation.DefaultManagementInstaller
// (WMI provider extension), which installutil runs: it registers the WMI classes of the assembly it is
// compiled into in the WMI stand-in's repository, and removes them again on uninstall.
// Mono's Installer.Install/Uninstall do nothing and its installutil calls Install for an uninstall too;
// what it does call on every installer are the OnAfterInstall / OnAfterUninstall steps, so the work is
// done there.
using System.Collections;
using System.Configuration.Install;

namespace System.Management.Instrumentation
{
    public class DefaultManagementInstaller : Installer
    {
        bool uninstalling;

        protected override void OnAfterInstall(IDictionary savedState)
        {
            base.OnAfterInstall(savedState);
            // installutil gives no Context here: the assembly is the one the installer class lives in
            ProviderHost.Register(GetType().Assembly.Location);
        }

        protected override void OnAfterUninstall(IDictionary savedState)
        {
            base.OnAfterUninstall(savedState);
            if (uninstalling) return;
            uninstalling = true;
            Uninstall(savedState);   // the provider's own uninstall steps
            ProviderHost.Unregister(GetType().Assembly.Location);
        }
    }
}
