/*
 * Flags naming development environment releases, each with a Description that DevEnvironment uses
 * as the COM ProgID.
 */
using System;
using System.ComponentModel;

namespace ToolboxInstallAction
{
    [Flags]
    internal enum DTEVersion
    {
        None = 0,
        [Description("VisualStudio.DTE.7")]
        VS2002 = 0x00000001,
        [Description("VisualStudio.DTE.7.1")]
        VS2003 = 0x00000002,
        [Description("???")]
        VS2005 = 0x00000004
    }
}
