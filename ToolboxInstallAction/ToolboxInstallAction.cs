/*
 * Installer custom action that, after the base install, reads the tabname and filename parameters
 * and asks DevEnvironment to create that toolbox tab and add the file's components.
 */
using System.Collections;
using System.Configuration.Install;
using System.ComponentModel;
using System.Windows.Forms;

namespace ToolboxInstallAction
{
	[RunInstallerAttribute(true)]
	public class ToolboxInstallAction : Installer
	{
		public ToolboxInstallAction()
		{
		}

		public override void Install(IDictionary stateSaver)
		{
			base.Install(stateSaver);
			// Appending an empty string turns a missing parameter's null into "".
			string tabName = Context.Parameters["tabname"] + "";
			string fileName = Context.Parameters["filename"] + "";

			VSControl tab = new VSControl(tabName);
			VSControl component = new VSControl(fileName, tabName);
			// The tab is listed before the component so it exists when the item is added. The
			// result is ignored, so installation continues even if registration fails.
			DevEnvironment.RegisterControls(DTEVersion.VS2003, tab, component);
		}
	}
}
