/*
 * Runs the custom-action installer in its own mono process for each case, with MONO_REGISTRY_PATH
 * pointing at a temporary folder that acts as the registry. A test can seed the Rhino key's
 * MostRecent value in a values.xml file before the run. The child process re-enters this
 * assembly's Main, which hands its arguments to InstallerHost. That host exits with 0 when every
 * step succeeds and 1 when any step fails, and the tests then read the plug-in values written
 * under the folder.
 */
using System;
using System.Collections;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using System.Xml.Linq;
using OrcaCustomActions;
using Xunit;

public class OrcaCommitActionsTests : IDisposable
{
    private const string RhinoKey = "LocalMachine/software/mcneel/rhinoceros/4.0";
    private static readonly string[] PlugInGuids = { "8b62c204-c421-4422-be79-085ddf05f02b", "ebb1d407-d813-4499-949a-2b5c412d026a" };

    // Each installer run gets a process of its own, because Mono reads MONO_REGISTRY_PATH once.
    public static int Main(string[] args)
    {
        // Closes every open form whenever the message loop goes idle, so a dialog shown by the
        // installer cannot block the run.
        Application.Idle += (sender, e) =>
        {
            foreach (Form form in Application.OpenForms.Cast<Form>().ToList())
            {
                form.Close();
            }
        };
        return InstallerHost.Main(args);
    }

    /// <summary>
    /// A unique folder for each test instance, so runs do not share registry state.
    /// </summary>
    private readonly string registry = Path.Combine(Path.GetTempPath(), "orca-registry-" + Guid.NewGuid());

    public void Dispose()
    {
        if (Directory.Exists(registry))
        {
            Directory.Delete(registry, true);
        }
    }

    private int Install(string mostRecent)
    {
        Directory.CreateDirectory(registry);
        // Passing null leaves the Rhino key absent altogether.
        if (mostRecent != null)
        {
            Directory.CreateDirectory(Path.Combine(registry, RhinoKey));
            File.WriteAllText(Path.Combine(registry, RhinoKey, "values.xml"), $"<values><value name=\"MostRecent\" type=\"string\">{mostRecent}</value></values>");
        }
        // The test assembly itself is the program mono runs; the custom-action assembly becomes
        // args[0] for InstallerHost, and /ApplicationFolder becomes a context parameter.
        var start = new ProcessStartInfo("mono", $"\"{Assembly.GetExecutingAssembly().Location}\" \"{typeof(OrcaCommitActions).Assembly.Location}\" /ApplicationFolder=/opt/Orca3D/") { UseShellExecute = false };
        start.EnvironmentVariables["MONO_REGISTRY_PATH"] = registry;
        using (Process process = Process.Start(start))
        {
            process.WaitForExit();
            return process.ExitCode;
        }
    }

    private static string Value(string keyFolder, string name)
    {
        string file = Path.Combine(keyFolder, "values.xml");
        // Returns null when either the file or the named value is missing.
        return File.Exists(file) ? XDocument.Load(file).Root.Elements("value").FirstOrDefault(v => (string)v.Attribute("name") == name)?.Value : null;
    }

    [Fact]
    public void InstallRegistersBothPlugInsUnderTheMostRecentRelease()
    {
        Assert.Equal(0, Install("2009-07-09"));
        // Plug-ins are registered under a subkey named by the seeded MostRecent value.
        string plugIns = Path.Combine(registry, RhinoKey, "2009-07-09", "plug-ins");
        Assert.Equal("Orca3D", Value(Path.Combine(plugIns, PlugInGuids[0]), "Name"));
        Assert.Equal("/opt/Orca3D/Mistral.dll", Value(Path.Combine(plugIns, PlugInGuids[0]), "FileName"));
        Assert.Equal("Orca3DOffsetTable", Value(Path.Combine(plugIns, PlugInGuids[1]), "Name"));
        Assert.Equal("/opt/Orca3D/Orca3DOffsetTable.rhp", Value(Path.Combine(plugIns, PlugInGuids[1]), "FileName"));
        Assert.All(PlugInGuids, guid => Assert.Equal("1", Value(Path.Combine(plugIns, guid), "LoadMode")));
    }

    [Theory]
    [InlineData(null)]
    [InlineData("2009-07-08")]
    public void InstallWithoutASupportedRhinoThrowsAndWritesNothing(string mostRecent)
    {
        Assert.Equal(1, Install(mostRecent));
        string[] seeded = mostRecent == null ? new string[0] : new[] { Path.Combine(registry, RhinoKey, "values.xml") };
        // The only values.xml allowed afterwards is the seeded one, or none at all when nothing
        // was seeded, so a failed install must have written no keys.
        Assert.Equal(seeded, Directory.GetFiles(registry, "values.xml", SearchOption.AllDirectories));
    }

    [Fact]
    public void CommitCompletesThroughTheLicenceStandIn()
    {
        var actions = new OrcaCommitActions();
        // The private Commit takes one argument, here an empty string.
        var message = new object[] { string.Empty };
        // The private check is called as well, because the public Commit swallows a missing DLL.
        typeof(OrcaCommitActions).GetMethod("Commit", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(actions, message);
        // The test passes if the public Commit returns without throwing.
        actions.Commit(new Hashtable());
    }
}
