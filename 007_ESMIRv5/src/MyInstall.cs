/*
 * Publishes the assembly's WMI instrumentation into root\cimv2 at install, and on uninstall
 * deletes the ES_MIRv5 class before running the base uninstall.
 */
using System.ComponentModel;
using System.Management.Instrumentation;

[assembly: WmiConfiguration(@"root\cimv2", HostingModel = ManagementHostingModel.LocalSystem)]

namespace ES_MIR_v5
{
	[RunInstaller(true)]
	public class MyInstall : DefaultManagementInstaller
	{
		public override void Install(System.Collections.IDictionary stateSaver)
		{
			base.Install(stateSaver);
		}
		public override void Uninstall(System.Collections.IDictionary savedState)
		{
			try
			{
				//here we remove our class from the WMI repository
				System.Management.ManagementClass m = new System.Management.ManagementClass(@"root\cimv2:ES_MIRv5");
				m.Delete();
			}
			catch {}
			// A separate try lets the base uninstall run even if deleting the class failed, and
			// errors from both steps are ignored.
			try
			{
				base.Uninstall(savedState);
			}
			catch {}
		}
	}
}
