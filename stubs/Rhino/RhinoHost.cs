/*
 * Stand-in for Rhino 4, the CAD host of the plug-ins, and for its .NET SDK assembly Rhino_DotNET.
 * It is not Rhino: it loads a plug-in file as Rhino does (creates its plug-in class and registers
 * the command classes in it), runs one command and prints the result. Usage:
 *   Rhino_DotNET.exe <plug-in file> <command name>
 * RunScript writes the macro it receives to the command history (standard output); no script runs.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;

namespace RMA.Rhino
{
    public interface IRhinoCommandContext
    {
    }

    public interface IRhinoCommand
    {
        public enum result
        {
            success
        }
    }

    public abstract class MRhinoScriptCommand
    {
        public abstract Guid CommandUUID();

        public abstract string EnglishCommandName();

        public abstract IRhinoCommand.result RunCommand(IRhinoCommandContext context);
    }

    public abstract class MRhinoUtilityPlugIn
    {
        public abstract Guid PlugInID();

        public abstract string PlugInName();
    }

    public class MRhinoApp
    {
        public bool RunScript(string script, int echoMode)
        {
            Console.WriteLine(script);
            return true;
        }
    }

    public static class RhUtil
    {
        private static readonly MRhinoApp app = new MRhinoApp();

        public static MRhinoApp RhinoApp()
        {
            return app;
        }
    }

    public class RhinoHost : IRhinoCommandContext
    {
        public MRhinoUtilityPlugIn PlugIn { get; private set; }

        public Dictionary<string, MRhinoScriptCommand> Commands { get; } = new Dictionary<string, MRhinoScriptCommand>();

        public static RhinoHost LoadPlugIn(string file)
        {
            var host = new RhinoHost();
            Type[] types = Assembly.LoadFrom(file).GetTypes().Where(t => !t.IsAbstract).ToArray();
            host.PlugIn = (MRhinoUtilityPlugIn)Activator.CreateInstance(types.Single(t => typeof(MRhinoUtilityPlugIn).IsAssignableFrom(t)));
            foreach (Type type in types.Where(t => typeof(MRhinoScriptCommand).IsAssignableFrom(t)))
            {
                var command = (MRhinoScriptCommand)Activator.CreateInstance(type);
                host.Commands.Add(command.EnglishCommandName(), command);
            }
            return host;
        }

        public IRhinoCommand.result RunCommand(string name)
        {
            return Commands[name].RunCommand(this);
        }

        public static int Main(string[] args)
        {
            RhinoHost host = LoadPlugIn(args[0]);
            Console.WriteLine("Loaded plug-in {0} {{{1}}} with commands: {2}", host.PlugIn.PlugInName(), host.PlugIn.PlugInID(), string.Join(", ", host.Commands.Keys));
            Console.WriteLine("Command: {0}", args[1]);
            IRhinoCommand.result result = host.RunCommand(args[1]);
            Console.WriteLine("{0} returned {1}", args[1], result);
            return result == IRhinoCommand.result.success ? 0 : 1;
        }
    }
}
