/*
 * Installer custom action that registers two plug-ins with a host application, adds the install
 * folder to the machine PATH and opens a shared data folder to all users. Install runs three
 * guarded steps in order. A failure in the registry or PATH step shows a message box and rethrows,
 * which aborts the install, while a permission failure only warns. Commit later calls a native
 * validation routine and ignores any error. Both the registry and PATH steps read the installer's
 * ApplicationFolder parameter.
 */
using System;
using System.Collections;
using System.Configuration.Install;
using System.Collections.Generic;
using System.Runtime.InteropServices;
using System.Security.Principal;
using System.Security.AccessControl;

namespace OrcaCustomActions
{
    /// <summary>
    /// With this attribute set to true, the installer tooling creates this class and calls its
    /// Install, Commit, Rollback and Uninstall overrides.
    /// </summary>
    [System.ComponentModel.RunInstaller(true)]
    public class OrcaCommitActions : System.Configuration.Install.Installer
    {
        private System.ComponentModel.IContainer components;

        /// <summary>
        /// The three values are passed by reference to native code, so it may overwrite them.
        /// </summary>
        [DllImport("Filechck.dll", EntryPoint = "ValidateDLL")]
        private static extern int ValidateDLL(ref long customerNumber, ref long productNumber, ref long parmValue);

        public OrcaCommitActions()
        {
            InitializeComponent();
        }

        //Called by the installer
        public override void Install(IDictionary stateSaver)
        {
            // The base installer runs first, so a failure below happens after its own work is
            // done.
            base.Install(stateSaver);

            try
            {
                const string ATCALLOC = "HKEY_LOCAL_MACHINE\\SOFTWARE\\McNeel\\Rhinoceros\\4.0";

                const string mRECENT = "MostRecent";

                // GetValue returns null when the key or value is missing, and "as string" also
                // gives null for a non-string value, so both cases take the branch below.
                string strLocationPath = Microsoft.Win32.Registry.GetValue(ATCALLOC, mRECENT, null) as string;

                if (strLocationPath == null)
                {
                    System.Windows.Forms.MessageBox.Show("Could not find a valid Rhinoceros Version 4 installation", "Orca3D Installation Message");
                    // This exception is caught by the general handler further down, so the user
                    // sees a second message box before the install aborts.
                    throw new Exception("Could not successfully complete the Orca3D installation.");
                }
                // If key is present, verify that release date is recent enough
                //   year-month-day            2009-07-09 (SR6)
                string[] sVersionInfoArray = strLocationPath.Split("-".ToCharArray(), 3, StringSplitOptions.RemoveEmptyEntries);
                // The split is capped at three parts and empty parts are dropped. A value with
                // fewer than three parts skips the version check entirely. Extra dashes stay in
                // the third part, so Int32.Parse throws and the general handler reports a missing
                // installation.
                if (sVersionInfoArray.Length >= 3) // Parse year-month-day format
                {
                    DateTime dtVersionDate = new DateTime(Int32.Parse(sVersionInfoArray[0], System.Globalization.CultureInfo.InvariantCulture),
                        Int32.Parse(sVersionInfoArray[1], System.Globalization.CultureInfo.InvariantCulture),
                        Int32.Parse(sVersionInfoArray[2], System.Globalization.CultureInfo.InvariantCulture));

                    if (DateTime.Compare(dtVersionDate, new DateTime(2009, 07, 09)) < 0) // We were released with Service Release 6
                    {
                        System.Windows.Forms.MessageBox.Show("Orca3D requires Service Release 6 or later of Rhinoceros 4.");
                        throw new Exception("Could not successfully complete the Orca3D installation.");
                    }
                }

                // Each plug-in gets its own subkey under the version-specific folder named by the
                // value read above.
                string strAtcalKey = string.Format(@"{0}\{1}\Plug-Ins\8b62c204-c421-4422-be79-085ddf05f02b", ATCALLOC, strLocationPath);
                Microsoft.Win32.Registry.SetValue(strAtcalKey, "Name", "Orca3D");
                // The folder is joined to the file name with no separator, so ApplicationFolder
                // must already end with one.
                Microsoft.Win32.Registry.SetValue(strAtcalKey, "FileName", Context.Parameters["ApplicationFolder"] + "Mistral.dll");
                int iValue = 1; //Load at Startup
                // LoadMode must be stored as a DWORD rather than the default string kind, so the
                // kind is given explicitly.
                Microsoft.Win32.Registry.SetValue(strAtcalKey, "LoadMode", iValue, Microsoft.Win32.RegistryValueKind.DWord);

                string strORCAKey = string.Format(@"{0}\{1}\Plug-Ins\ebb1d407-d813-4499-949a-2b5c412d026a", ATCALLOC, strLocationPath);
                Microsoft.Win32.Registry.SetValue(strORCAKey, "Name", "Orca3DOffsetTable");
                Microsoft.Win32.Registry.SetValue(strORCAKey, "FileName", Context.Parameters["ApplicationFolder"] + "Orca3DOffsetTable.rhp");
                iValue = 1; //Load at Startup
                Microsoft.Win32.Registry.SetValue(strORCAKey, "LoadMode", iValue, Microsoft.Win32.RegistryValueKind.DWord);

            }
            catch (System.Security.SecurityException seEx)
            {
                // This handler must come before the general catch, or it could never be reached.
                Console.WriteLine(seEx.Message);
                System.Windows.Forms.MessageBox.Show("The user does not have the permissions required to read from the registry.", "Orca3D Installation Message");

                throw new Exception("Could not successfully complete the Orca3D installation.");

            }
            catch (Exception exGeneric)
            {
                Console.WriteLine(exGeneric.Message);
                System.Windows.Forms.MessageBox.Show("Could not find a valid Rhinoceros Version 4 installation", "Orca3D Installation Message");
                throw new Exception("Could not successfully complete the Orca3D installation.");
            }
            //Add Orca3D directory to path
            try
            {
                // A null machine PATH would throw at Contains, and that error aborts the install
                // through the handler below.
                string pathVar = Environment.GetEnvironmentVariable("path", EnvironmentVariableTarget.Machine);
                // When the folder ends with a separator, GetDirectoryName strips only that
                // separator. For example, "C:\Prog\X\" becomes "C:\Prog\X".
                string strOrca3DPath = System.IO.Path.GetDirectoryName(Context.Parameters["ApplicationFolder"]);

                // Contains is a substring test, so an existing longer entry that includes this
                // folder also stops the append.
                if (System.IO.Directory.Exists(strOrca3DPath) && (pathVar.Contains(strOrca3DPath) == false))
                {
                    string newPathVar = pathVar + ";" + strOrca3DPath;
                    Environment.SetEnvironmentVariable("path", newPathVar, EnvironmentVariableTarget.Machine);
                }
            }
            catch (Exception ex)
            {
                Console.WriteLine(ex.Message);
                System.Windows.Forms.MessageBox.Show(ex.Message,
                "Orca3D Installation Message",
                System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Hand);
                throw new Exception("Could not successfully complete the Orca3D installation.");
            }

            // Set file/folder permissions on special shared data folder
            try
            {
                string strSlash = System.IO.Path.DirectorySeparatorChar.ToString();
                // The data folder sits under CommonApplicationData, which is machine-wide.
                string strDirectoryPath = string.Concat(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), strSlash, "VALNONIA", strSlash, "Orca3D");

                System.IO.DirectoryInfo HIDOrca3DDataDirInfo =
                                        new System.IO.DirectoryInfo(strDirectoryPath);

                if (HIDOrca3DDataDirInfo != null)
                {
                    // GetAccessControl throws if the folder does not exist, and that lands in the
                    // warning-only handler below.
                    DirectorySecurity HIDOrca3DDataDirSecurity = HIDOrca3DDataDirInfo.GetAccessControl();

                    // The rule grants the world SID modify rights. InheritOnly makes it apply to
                    // child files and folders but not to the folder itself.
                    HIDOrca3DDataDirSecurity.AddAccessRule(new FileSystemAccessRule(
                        new SecurityIdentifier(WellKnownSidType.WorldSid, null),
                        FileSystemRights.Modify | FileSystemRights.Synchronize,
                        InheritanceFlags.ObjectInherit | InheritanceFlags.ContainerInherit,
                        PropagationFlags.InheritOnly,
                        AccessControlType.Allow));

                    HIDOrca3DDataDirInfo.SetAccessControl(HIDOrca3DDataDirSecurity);
                }
                else
                {
                    throw new Exception("Could not retrieve directory info.");
                }
            }
            catch (Exception inex)
            {
                // Unlike the two earlier handlers, this one does not rethrow, so the install
                // continues after the warning.
                Console.WriteLine(inex.Message);
                System.Windows.Forms.MessageBox.Show("Could not set permissions on Orca3D common application data folder.\nYou may need to set these permissions in order for Orca3D to operate properly.\n\n" + inex.Message,
                "Orca3D Installation Message",
                System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Hand);
            }
        }

        //Called by the installer after the Install() method is called
        public override void Rollback(IDictionary savedState)
        {
            // Only the base behaviour runs, so the registry values and PATH entry written by
            // Install stay in place.
            base.Rollback(savedState);
        }

        //Called when the Orca3D application is uninstalled
        public override void Uninstall(IDictionary savedState)
        {
            base.Uninstall(savedState);
        }

        void Commit(ref string msg)
        {
            // The fixed numbers and the random value are passed to the native routine as its three
            // inputs.
            long cn = 389;
            long pn = 37384;

            // The tick count is truncated to int for the seed. Next(1, 500) excludes its upper
            // bound, so val falls between 1 and 499.
            Random random = new Random((int)DateTime.Now.Ticks);
            long val = (long)random.Next(1, 500);
            ValidateDLL(ref cn, ref pn, ref val);
        }
        public override void Commit(IDictionary savedState)
        {
            base.Commit(savedState);

            // Every exception is swallowed, including a native load failure, so Commit never fails
            // the install.
            try
            {
                string s = string.Empty;
                this.Commit(ref s);
            }
            catch
            {
            }
        }

        protected override void Dispose(bool disposing)
        {
            // Only the components container is released, and only on an explicit dispose.
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            components = new System.ComponentModel.Container();
        }
    }
}
