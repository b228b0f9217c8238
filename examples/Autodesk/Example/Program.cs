/*
 * Runs as one of two processes. Given the argument client, it becomes the async client and
 * returns. Otherwise it installs a scratch engine, runs six numbered demonstrations against it,
 * and removes the install in a finally block even if one throws. Each step prints what the
 * framework returns, so it can be checked against what the installer wrote: environment queries,
 * loading engine and product, extensions and the service, catalogues, an async command sent to a
 * child process, and copies of context parts.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Runtime.Remoting.Channels;
using Autodesk.REX.Framework;

namespace AutodeskExample
{
    /// <summary>
    /// Runs the framework's jobs on an engine it registers, and prints what each gives.
    /// </summary>
    public static class Program
    {
        /// <summary>
        /// Serves both as the registry version key written by Install and as the version given to
        /// REXEnvironment, so the environment reads the keys that were just written.
        /// </summary>
        const string Version = "Example";

        public static int Main(string[] args)
        {
            // Checked first because AsyncClient.Start relaunches this same program with client,
            // and that child must not install or uninstall.
            if (args.Length > 0 && args[0] == "client")
                return AsyncClient.RunClient();

            // A fixed temp path; Install deletes anything left there by an earlier run.
            string root = Path.Combine(Path.GetTempPath(), "rex-example");
            EngineInstaller.Install(root, Version);
            try
            {
                REXEnvironment env = new REXEnvironment(Version);
                Environment(env);
                Load(env);
                Extensions(env);
                Catalogues();
                AsyncCommand();
                Contexts();
            }
            finally
            {
                EngineInstaller.Uninstall(root, Version);
            }
            return 0;
        }

        static void Environment(REXEnvironment env)
        {
            Console.WriteLine("1. Environment");
            Console.WriteLine("   engine version: " + env.GetEngineVersion() + ", version name: " + env.GetVersionName());
            Console.WriteLine("   engine path: " + env.GetPath(REXEnvironment.PathType.Engine));
            Console.WriteLine("   module path: " + env.GetModulePath(REXEnvironment.PathType.Engine, "Sample"));
            Console.WriteLine("   configuration: " + env.GetPath(REXEnvironment.PathType.Configuration));
            Console.WriteLine("   resources: " + env.GetPath(REXEnvironment.PathType.Resources));
            Console.WriteLine("   user location: " + env.GetUserLocation());
            Console.WriteLine("   common data location: " + env.GetCommonDataLocation());
            // Stored in the user key, so the following read prints this folder, not the machine
            // value.
            env.SetDocumentsLocation(Path.Combine(Path.GetTempPath(), "rex-example-documents"));
            Console.WriteLine("   documents: " + env.GetDocumentsLocation());
            env.SetLanguage(2);
            // The installer creates only an en-US resources folder, so the printed resources name
            // shows how a culture without its own folder is handled.
            env.SetCultureInfo("fr-FR");
            Console.WriteLine("   language: " + env.GetLanguage() + ", culture: " + env.GetCultureInfo() + ", resources name: " + env.GetResourcesName());
            env.SetRegistryData("LastExample", 42);
            Console.WriteLine("   registry data LastExample: " + env.GetRegistryData("LastExample"));
        }

        static void Load(REXEnvironment env)
        {
            Console.WriteLine("2. LoadEngine, LoadProduct, LoadSettings");
            REXContext context = new REXContext();
            // Type and culture are set before LoadEngine fills the context by ref. The lines after
            // it index keys the load is expected to add, and any missing key throws
            // KeyNotFoundException.
            context.Product.Type = REXInterfaceType.Revit;
            context.Control.CultureInfoName = "pl-PL";
            Console.WriteLine("   LoadEngine: " + env.LoadEngine(ref context));
            Console.WriteLine("   version name: " + context.Product.VersionName + ", product: " + context.Product.Data["REX_ProductName"]);
            Console.WriteLine("   language: " + context.Control.Language + ", culture: " + context.Control.CultureInfoName);
            Console.WriteLine("   engine path: " + context.Control.References["REX_EnginePath"]);
            Console.WriteLine("   product object: " + context.Product.References["REX_ProductObject"].GetType().FullName +
                              ", version " + context.Product.Data["ProductVersion"] + ", URL " + context.Product.Data["REX_URL"]);
            // The printed languages and regionals can be compared with the two settings files the
            // installer wrote.
            Console.WriteLine("   LoadSettings: " + env.LoadSettings(true) + ", languages: " + string.Join(";", env.Settings.Languages) +
                              ", regionals: " + string.Join(";", env.Settings.Regionals.Select(r => r.Name + "/" + r.Language)));
        }

        static void Extensions(REXEnvironment env)
        {
            Console.WriteLine("3. Extensions and service");
            // Sample is the module the installer placed under Modules. Missing has no folder, and
            // the next line prints null when nothing is returned.
            REXApplicationInstance sample = env.LoadStandardExtension("Sample");
            Console.WriteLine("   LoadStandardExtension(Sample): " + sample.Application.GetType().FullName);
            Console.WriteLine("   LoadStandardExtension(Missing): " + (env.LoadStandardExtension("Missing") == null ? "null" : "loaded"));
            REXEnvironment.ShowLogDialog("Example log message");
            // Records the ids of service processes already running, so only processes started by
            // StartService are counted and killed.
            int[] before = Process.GetProcessesByName("REX.Service").Select(p => p.Id).ToArray();
            env.UseService = true;
            env.StartService();
            List<Process> started = new List<Process>();
            // Polls up to 50 times at 100 ms, about five seconds, and stops at the first new
            // process.
            for (int i = 0; i < 50 && started.Count == 0; i++)
            {
                System.Threading.Thread.Sleep(100);
                started = Process.GetProcessesByName("REX.Service").Where(p => !before.Contains(p.Id)).ToList();
            }
            Console.WriteLine("   StartService: " + started.Count + " new process named REX.Service");
            env.StopService();
            // Every new process found is killed after StopService, so none outlives the example.
            started.ForEach(p => p.Kill());
        }

        static void Catalogues()
        {
            Console.WriteLine("4. Catalogues and databases");
            REXCatalogues catalogues = new REXCatalogues();
            REXCatalogue profiles = new REXCatalogue { Name = "Profiles" };
            catalogues.Add(profiles);
            catalogues.Add(new REXCatalogue { Name = "Bolts" });
            profiles.Databases.Add(new REXDatabase { Name = "EURO", Regions = new List<string> { "Europe" }, Selected = true });
            profiles.Databases.Add(new REXDatabase { Name = "AISC", Regions = new List<string> { "USA" } });
            // The lookups use lower-case 'profiles' and 'aisc' against names added as Profiles and
            // AISC.
            Console.WriteLine("   by name 'profiles': " + catalogues["profiles"].Name + ", by known name Bolts: " + catalogues[REXCatalogues.KnownNames.Bolts].Name);
            Console.WriteLine("   database 'aisc': " + profiles.Databases["aisc"].Name + " in " + profiles.Databases["aisc"].Catalogue.Name);
            // AISC is the only database listed for USA and it is not marked Selected, which the
            // last lookup reports.
            Console.WriteLine("   region USA: " + profiles.Databases.GetByRegionOne("USA").Name + ", selected: " +
                              string.Join(";", profiles.Databases.GetSelected().Select(d => d.Name)) +
                              ", selected in USA: " + (profiles.Databases.GetSelectedByRegionOne("USA") == null ? "none" : "some"));
        }

        static void AsyncCommand()
        {
            Console.WriteLine("5. Async command over IPC");
            // The server channel is registered before the client starts, because the client joins
            // the server as soon as it runs.
            IChannel channel = REXAsyncCommandClientServer.RegisterServer();
            Process client = AsyncClient.Start();
            try
            {
                // Blocks until the client prints ready, so it has added itself before any command
                // is sent.
                Console.WriteLine("   client: " + client.StandardOutput.ReadLine());
                REXAsyncCommand command = REXAsyncCommandClientServer.ServerObject();
                command.CmdWillStart();
                command.CmdEnded();
                command.CmdFailed();
                command.CmdCancelled();
                // Closing the client's input ends its ReadLine, so it unregisters and exits. The
                // loop then echoes what it was told until its output closes.
                client.StandardInput.Close();
                string line;
                while ((line = client.StandardOutput.ReadLine()) != null)
                    Console.WriteLine("   " + line);
                client.WaitForExit();
            }
            finally
            {
                // Runs even when the client fails, so the channel does not stay registered.
                REXAsyncCommandClientServer.UnregisterChannel(channel);
            }
        }

        static void Contexts()
        {
            Console.WriteLine("6. Context copies and Set");
            REXContext context = new REXContext();
            context.Control.References.Set("Parent", "host");
            context.Product.Version = new Version(1, 2);
            // Copies are made of each part and then changed. The printout shows whether the
            // original's Parent, version and reference counts changed along with them.
            REXContextControl control = new REXContextControl(context.Control);
            REXContextProduct product = new REXContextProduct(context.Product);
            REXContextEngine engine = new REXContextEngine(context.Engine);
            REXContextExtension extension = new REXContextExtension(context.Extension);
            control.References.Set("Parent", "copy");
            product.Version = new Version(2, 0);
            engine.References.Set("Added", 1);
            extension.References.Set("Added", 1);
            Console.WriteLine("   original Parent: " + context.Control.References["Parent"] + ", copy: " + control.References["Parent"]);
            Console.WriteLine("   original product version: " + context.Product.Version + ", copy: " + product.Version);
            Console.WriteLine("   original engine/extension references: " + context.Engine.References.Count + "/" + context.Extension.References.Count +
                              ", copies: " + engine.References.Count + "/" + extension.References.Count);
        }
    }
}
