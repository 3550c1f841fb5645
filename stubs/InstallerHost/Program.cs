/*
 * Stand-in for Windows Installer, the host of the custom actions, for Mono on Linux, where
 * installutil leaves Installer.Context null and AssemblyInstaller does nothing.
 * Usage: InstallerHost.exe <custom-action assembly> [/u] [/Name=value ...]
 * It creates each [RunInstaller(true)] installer in the assembly, sets its Context from the
 * /Name=value arguments, runs Install and then Commit with one state dictionary (Rollback when
 * Install throws), or Uninstall when given /u, and prints what it ran and how each ended.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Configuration.Install;
using System.Linq;
using System.Reflection;

public static class InstallerHost
{
    public static int Main(string[] args)
    {
        string[] parameters = args.Skip(1).ToArray();
        bool uninstall = parameters.Contains("/u");
        // Mono's InstallContext parser keeps the slash and lowercases the values, so the
        // parameters are set here as Windows Installer passes them.
        var context = new InstallContext();
        foreach (string[] pair in parameters.Where(p => p != "/u").Select(p => p.TrimStart('/').Split(new[] { '=' }, 2)))
        {
            context.Parameters[pair[0]] = pair.Length > 1 ? pair[1] : "true";
        }
        int failures = 0;
        foreach (Type type in Assembly.LoadFrom(args[0]).GetTypes())
        {
            if (!typeof(Installer).IsAssignableFrom(type) || !(Attribute.GetCustomAttribute(type, typeof(RunInstallerAttribute)) is RunInstallerAttribute run) || !run.RunInstaller)
            {
                continue;
            }
            var installer = (Installer)Activator.CreateInstance(type);
            installer.Context = context;
            var state = new Hashtable();
            if (uninstall)
            {
                failures += Step(type, "Uninstall", () => installer.Uninstall(state));
            }
            else if (Step(type, "Install", () => installer.Install(state)) == 0)
            {
                failures += Step(type, "Commit", () => installer.Commit(state));
            }
            else
            {
                failures += 1 + Step(type, "Rollback", () => installer.Rollback(state));
            }
        }
        return failures == 0 ? 0 : 1;
    }

    private static int Step(Type type, string name, Action action)
    {
        Console.WriteLine("{0}.{1}: running", type.FullName, name);
        try
        {
            action();
            Console.WriteLine("{0}.{1}: completed", type.FullName, name);
            return 0;
        }
        catch (Exception e)
        {
            Console.WriteLine("{0}.{1}: failed: {2}", type.FullName, name, e.Message);
            return 1;
        }
    }
}
