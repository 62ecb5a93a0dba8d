/*
 * Adds toolbox tabs and .NET component items to a development environment through its COM
 * automation object (EnvDTE). The version-flag RegisterControls gets an instance from
 * GetDesignTimeEnvironment, which looks up the ProgID with GetEnumDescription. It then passes that
 * instance and the controls to the DTE overload. That overload handles the controls in array
 * order, so a tab entry must come before any item placed on that tab. An instance started here is
 * quit when registration ends, while one found already running is left open. Each static method
 * catches its own exceptions, shows them in a message box and returns false, null or an empty
 * string.
 */
using System;
using System.Runtime.InteropServices;
using System.Reflection;
using System.ComponentModel;
using System.Globalization;
using System.Windows.Forms;
using EnvDTE;

namespace ToolboxInstallAction
{
    internal class DevEnvironment
    {
        /// <summary>
        /// A fixed culture keeps tab-name matching independent of the installing machine's current
        /// culture.
        /// </summary>
        internal static CultureInfo englishCulture = CultureInfo.CreateSpecificCulture("en");

        internal DevEnvironment()
        {
        }

        /// <summary>
        /// Only the VS2003 bit is acted on. Other bits, or a null or empty control list, return
        /// true without touching any environment.
        /// </summary>
        internal static bool RegisterControls(DTEVersion dteVersion, params VSControl[] controls)
        {
            try
            {
                if (controls == null || controls.Length == 0)
                {
                    return true;
                }

                DTE dte = null;

                bool alreadyCreatedDTE = false;
                // For example, VS2002|VS2003 is 3, and 3 & 2 = 2 takes this path, while VS2002
                // alone gives 1 & 2 = 0 and falls through to return true.
                if ((dteVersion & DTEVersion.VS2003) > 0)
                {
                    // The single VS2003 value is passed rather than dteVersion, because
                    // GetEnumDescription resolves only one named member.
                    dte = GetDesignTimeEnvironment(DTEVersion.VS2003, ref alreadyCreatedDTE);

                    if (dte != null)
                    {
                        return RegisterControls(dte, alreadyCreatedDTE, controls);
                    }
                    else
                    {
                        // Neither a running instance nor a new one could be obtained.
                        return false;
                    }
                }

                return true;
            }
            catch (Exception ex)
            {
                System.Windows.Forms.MessageBox.Show(ex.ToString(), "Error!",
                    System.Windows.Forms.MessageBoxButtons.OK, MessageBoxIcon.Hand);
            }

            return false;
        }

        /// <summary>
        /// dte must be non-null. alreadyCreatedDTE true means the instance was found running and
        /// must stay open.
        /// </summary>
        internal static bool RegisterControls(DTE dte, bool alreadyCreatedDTE, VSControl[] controls)
        {
            try
            {
                Window window = dte.Windows.Item(EnvDTE.Constants.vsWindowKindToolbox);
                ToolBoxTabs toolBoxTabs = (window.Object as EnvDTE.ToolBox).ToolBoxTabs;

                dte.ExecuteCommand("View.PropertiesWindow", "");

                ToolBoxTab toolBoxTab;

                foreach (VSControl control in controls)
                {
                    // A tab entry adds a tab only when no existing tab matches its name ignoring
                    // case, so repeated installs do not duplicate it.
                    if (control.IsToolBoxTab)
                    {
                        if (GetToolBoxTab(toolBoxTabs, control.TabName) == null)
                        {
                            toolBoxTab = toolBoxTabs.Add(control.TabName);
                        }
                    }
                    else
                    {
                        // An item whose tab is not found is skipped silently, because nothing here
                        // creates the tab for it.
                        toolBoxTab = GetToolBoxTab(toolBoxTabs, control.TabName);
                        if (toolBoxTab != null && !control.IsToolBoxTab)
                        {
                            toolBoxTab.Activate();
                            // Item(1) is the first item, since the automation collections are
                            // indexed from 1.
                            toolBoxTab.ToolBoxItems.Item(1).Select();
                            // The file at AssemblyPath is added in .NET component format, and the
                            // item name passed is always the same fixed string.
                            toolBoxTab.ToolBoxItems.Add("MyControls", control.AssemblyPath, vsToolBoxItemFormat.vsToolBoxItemFormatDotNETComponent);
                        }
                    }
                }

                // Only an instance this code started is closed.
                if (!alreadyCreatedDTE)
                {
                    dte.Quit();
                }

                return true;
            }
            catch (Exception ex)
            {
                System.Windows.Forms.MessageBox.Show(ex.ToString(), "Error!",
                    System.Windows.Forms.MessageBoxButtons.OK, MessageBoxIcon.Hand);
                // An instance started here is quit after a failure too.
                if (!alreadyCreatedDTE)
                {
                    dte.Quit();
                }
            }

            return false;
        }

        /// <summary>
        /// alreadyCreated is reset to false and set true only when a running instance answers a
        /// command. The result is null if the ProgID is not registered.
        /// </summary>
        internal static DTE GetDesignTimeEnvironment(DTEVersion dteVersion, ref bool alreadyCreated)
        {
            try
            {
                alreadyCreated = false;

                string progID = GetEnumDescription(dteVersion);

                DTE dte;
                try
                {
                    // GetActiveObject throws when no instance is running, and that lands in the
                    // catch below.
                    dte = Marshal.GetActiveObject(progID) as DTE;
                    try
                    {
                        // A probe command: if the running object is not a DTE or rejects the
                        // command, it is discarded and a new instance is started instead.
                        dte.ExecuteCommand("View.PropertiesWindow", "");

                        alreadyCreated = true;
                    }
                    catch
                    {
                        dte = null;
                    }
                }
                catch
                {
                    dte = null;
                }

                if (dte == null)
                {
                    // An unregistered ProgID yields null here, so dte stays null.
                    Type type = Type.GetTypeFromProgID(progID);

                    if (type != null)
                    {
                        // alreadyCreated stays false for this new instance, so the caller quits it
                        // afterwards.
                        dte = Activator.CreateInstance(type) as DTE;
                    }
                }

                return dte;
            }
            catch (Exception ex)
            {
                System.Windows.Forms.MessageBox.Show(ex.ToString(), "Error!",
                    System.Windows.Forms.MessageBoxButtons.OK, MessageBoxIcon.Hand);
            }

            return null;
        }

        /// <summary>
        /// Returns the first tab whose name matches ignoring case under englishCulture, or null if
        /// none matches or enumeration fails.
        /// </summary>
        private static ToolBoxTab GetToolBoxTab(ToolBoxTabs tabs, string tabName)
        {
            try
            {
                foreach (ToolBoxTab tab in tabs)
                {
                    if (englishCulture.CompareInfo.Compare(tab.Name, tabName, CompareOptions.IgnoreCase) == 0)
                    {
                        return tab;
                    }
                }
            }
            catch (Exception ex)
            {
                System.Windows.Forms.MessageBox.Show(ex.ToString(), "Error!",
                    System.Windows.Forms.MessageBoxButtons.OK, MessageBoxIcon.Hand);
            }

            return null;
        }

        /// <summary>
        /// Returns the member's Description, or its name when it has none. For example,
        /// DTEVersion.VS2003 gives "VisualStudio.DTE.7.1" and DTEVersion.None gives "None".
        /// </summary>
        internal static string GetEnumDescription(Enum value)
        {
            try
            {
                // The lookup is by member name, so a combined flags value such as "VS2002, VS2003"
                // finds no field and ends in the catch.
                FieldInfo fi = value.GetType().GetField(value.ToString());

                DescriptionAttribute[] attributes =
                    (DescriptionAttribute[])fi.GetCustomAttributes(typeof(DescriptionAttribute), false);

                if (attributes.Length > 0)
                {
                    return attributes[0].Description;
                }

                return value.ToString();
            }
            catch (Exception ex)
            {
                System.Windows.Forms.MessageBox.Show(ex.ToString(), "Error!",
                    System.Windows.Forms.MessageBoxButtons.OK, MessageBoxIcon.Hand);
            }

            return "";
        }
    }

    /// <summary>
    /// One registration entry: either a tab to create (IsToolBoxTab true) or an assembly whose
    /// components go on the named tab.
    /// </summary>
    internal struct VSControl
    {
        internal string TabName;
        internal string AssemblyPath;
        internal Type Control;
        internal bool IsToolBoxTab;

        internal VSControl(Type control, string tabName)
        {
            this.Control = control;
            // The path is the location of the assembly the type was loaded from.
            this.AssemblyPath = control.Assembly.Location;
            this.TabName = tabName;
            this.IsToolBoxTab = false;
        }

        internal VSControl(string assemblyPath, string tabName)
        {
            this.Control = null;
            this.AssemblyPath = assemblyPath;
            this.TabName = tabName;
            this.IsToolBoxTab = false;
        }

        internal VSControl(string tabGroupName)
        {
            this.Control = null;
            // AssemblyPath is never read for tab entries.
            this.AssemblyPath = "";
            this.TabName = tabGroupName;
            this.IsToolBoxTab = true;
        }
    }
}
