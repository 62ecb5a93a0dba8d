// Stand-in for installutil.exe, the host that runs the installer custom actions. Mono's own
// installutil.exe gives the installers no Context (so no /name=value parameters) and runs Install
// even for /u, so this host does that part of installutil's work: the parameters, with
// assemblypath, go into each [RunInstaller(true)] installer's Context; then Install and Commit run
// (Rollback after a failure), or Uninstall with /u.
// Usage: mono InstallUtil.exe [/u] [/name=value ...] ASSEMBLY
using System;
using System.Collections;
using System.ComponentModel;
using System.Configuration.Install;
using System.IO;
using System.Reflection;

static class InstallUtil
{
    static int Main(string[] args)
    {
        bool uninstall = false;
        string assemblyPath = null;
        InstallContext context = new InstallContext();
        foreach (string arg in args)
        {
            string lower = arg.ToLowerInvariant();
            // An absolute path also starts with '/', so an existing file is the assembly.
            if (File.Exists(arg))
                assemblyPath = Path.GetFullPath(arg);
            else if (lower == "/u" || lower == "-u" || lower == "/uninstall" || lower == "-uninstall")
                uninstall = true;
            else if (arg.StartsWith("/") || arg.StartsWith("-"))
            {
                int equals = arg.IndexOf('=');
                context.Parameters[equals < 0 ? arg.Substring(1) : arg.Substring(1, equals - 1)] = equals < 0 ? "" : arg.Substring(equals + 1);
            }
        }
        if (assemblyPath == null)
        {
            Console.Error.WriteLine("usage: InstallUtil.exe [/u] [/name=value ...] ASSEMBLY");
            return 2;
        }
        if (context.Parameters["assemblypath"] == null)
            context.Parameters["assemblypath"] = assemblyPath;

        foreach (Type type in Assembly.LoadFrom(assemblyPath).GetTypes())
        {
            RunInstallerAttribute run = (RunInstallerAttribute)Attribute.GetCustomAttribute(type, typeof(RunInstallerAttribute));
            if (type.IsAbstract || !typeof(Installer).IsAssignableFrom(type) || run == null || !run.RunInstaller)
                continue;
            Installer installer = (Installer)Activator.CreateInstance(type);
            installer.Context = context;
            IDictionary state = new Hashtable();
            try
            {
                if (uninstall)
                    installer.Uninstall(state);
                else
                {
                    installer.Install(state);
                    installer.Commit(state);
                }
                Console.WriteLine("{0} of {1} done.", uninstall ? "Uninstall" : "Install", type.FullName);
            }
            catch (Exception e)
            {
                Console.Error.WriteLine("{0} of {1} failed: {2}", uninstall ? "Uninstall" : "Install", type.FullName, e.Message);
                if (!uninstall)
                {
                    try { installer.Rollback(state); } catch (Exception) { }
                }
                return 1;
            }
        }
        return 0;
    }
}
