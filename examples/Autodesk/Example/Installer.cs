/*
 * Builds, in a scratch folder, what the registry code reads: a configuration settings file with
 * two regionals, a resources settings file that lists languages, a product configuration, copies
 * of the service and the sample assembly, and an HKLM version key that points at the engine and
 * product folders. Install calls Uninstall first, so each run starts from nothing. Uninstall
 * removes both the HKLM and the HKCU key of the version, which also clears values that user-level
 * Set calls stored.
 */
using System;
using System.IO;
using Microsoft.Win32;

namespace AutodeskExample
{
    /// <summary>
    /// Registers an engine as the host's installer would: the registry keys the framework reads,
    /// an engine folder with settings, the service and a module, and a Revit product.
    /// </summary>
    public static class EngineInstaller
    {
        /// <summary>
        /// The version is appended to this path, so each Version gets a key of its own.
        /// </summary>
        const string Key = @"SOFTWARE\Autodesk\Extensions\";

        public static void Install(string Root, string Version)
        {
            Uninstall(Root, Version);
            string bin = AppDomain.CurrentDomain.BaseDirectory;
            string engine = Path.Combine(Root, "Engine");
            string product = Path.Combine(Root, "Revit");
            Write(Path.Combine(engine, "Configuration", "settings.xml"),
                "<ROXML><settings><regionals>" +
                "<regional name=\"Europe\" country=\"Poland\" language=\"pl-PL\" countrycode=\"48\" LCID=\"1045\" supported=\"true\"/>" +
                "<regional name=\"USA\" country=\"United States\" language=\"en-US\" countrycode=\"1\" LCID=\"1033\"/>" +
                "</regionals></settings></ROXML>");
            Write(Path.Combine(engine, "Resources", "en-US", "settings.xml"),
                "<ROXML><settings><languages list=\"en-US;fr-FR;pl-PL\"/></settings></ROXML>");
            Write(Path.Combine(product, "Configuration", "product.xml"),
                "<REXProduct><Object Type=\"Assembly\" Library=\"Sample.dll\" Class=\"REX.Sample.Product\"/>" +
                "<Icon Name=\"revit.ico\"/><About Name=\"about.bmp\"/><URL Name=\"https://example.com/revit\"/>" +
                "<Information Library=\"Sample.dll\"/><Data Name=\"REX_ProductSubName\" Object=\"structure\"/></REXProduct>");
            // The module folder and its assembly share the name Sample, which is the layout
            // FindREXModules looks for.
            Directory.CreateDirectory(Path.Combine(engine, "Modules", "Sample"));
            // File.Copy without overwrite works here because Uninstall has just deleted Root.
            // REX.Service.exe and Sample.dll must sit beside this program.
            File.Copy(Path.Combine(bin, "REX.Service.exe"), Path.Combine(engine, "REX.Service.exe"));
            File.Copy(Path.Combine(bin, "Sample.dll"), Path.Combine(engine, "Modules", "Sample", "Sample.dll"));
            File.Copy(Path.Combine(bin, "Sample.dll"), Path.Combine(product, "Sample.dll"));

            using (RegistryKey key = Registry.LocalMachine.CreateSubKey(Key + Version))
            {
                key.SetValue("Version", "1.0");
                key.SetValue("VersionName", "Extensions " + Version);
                // Only the Engine directory is registered. Configuration, Resources and Modules
                // are then found beneath it.
                key.CreateSubKey("Directories").SetValue("Engine", engine);
                key.CreateSubKey(@"Products\Revit").SetValue("Root", product);
            }
        }

        public static void Uninstall(string Root, string Version)
        {
            // With false, a missing key is not an error, so Uninstall can run before anything is
            // installed.
            Registry.LocalMachine.DeleteSubKeyTree(Key + Version, false);
            Registry.CurrentUser.DeleteSubKeyTree(Key + Version, false);
            if (Directory.Exists(Root))
                Directory.Delete(Root, true);
        }

        static void Write(string Path, string Text)
        {
            // Install writes into folders that do not exist yet, so the parents are created first.
            Directory.CreateDirectory(System.IO.Path.GetDirectoryName(Path));
            File.WriteAllText(Path, Text);
        }
    }
}
