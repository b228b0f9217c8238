using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Runtime.Remoting.Channels;
using Autodesk.REX.Framework;
using AutodeskExample;
using Xunit;

namespace Autodesk.Tests
{
    /// <summary>
    /// An engine installed under a version name of its own, removed again on Dispose.
    /// </summary>
    public sealed class Engine : IDisposable
    {
        public readonly string Version = "Test" + Guid.NewGuid().ToString("N");
        public readonly string Root;
        public readonly REXEnvironment Env;

        public Engine()
        {
            Root = Path.Combine(Path.GetTempPath(), "rex-" + Version);
            EngineInstaller.Install(Root, Version);
            Env = new REXEnvironment(Version);
        }

        public void Dispose()
        {
            EngineInstaller.Uninstall(Root, Version);
        }
    }

    /// <summary>The class's engine is the first environment made, so it is REXEnvironment.Current.</summary>
    public class FrameworkTests : IClassFixture<Engine>
    {
        private readonly Engine current;

        public FrameworkTests(Engine current)
        {
            this.current = current;
        }

        [Fact]
        public void Environment_GivesRegisteredPathsAndKeepsSettings()
        {
            using (Engine e = new Engine())
            {
                string engine = Path.Combine(e.Root, "Engine") + Path.DirectorySeparatorChar;
                Assert.Equal("1.0", e.Env.GetEngineVersion());
                Assert.Equal("Extensions " + e.Version, e.Env.GetVersionName());
                Assert.Equal(engine, e.Env.GetPath(REXEnvironment.PathType.Engine));
                Assert.Equal(Path.Combine(engine, "Modules", "Sample") + Path.DirectorySeparatorChar, e.Env.GetModulePath(REXEnvironment.PathType.Engine, "Sample"));
                Assert.True(Directory.Exists(e.Env.GetPath(REXEnvironment.PathType.Configuration)));
                Assert.Equal(Path.Combine(engine, "Resources", "en-US"), e.Env.GetPath(REXEnvironment.PathType.Resources));
                Assert.True(Directory.Exists(e.Env.GetUserLocation()));
                Assert.True(Directory.Exists(e.Env.GetCommonDataLocation()));

                e.Env.SetLanguage(3);
                e.Env.SetCultureInfo("de-DE");
                e.Env.SetDocumentsLocation(e.Root);
                e.Env.SetRegistryData("Answer", 42);
                REXEnvironment again = new REXEnvironment(e.Version);
                Assert.Equal(3, again.GetLanguage());
                Assert.Equal("de-DE", again.GetCultureInfo());
                Assert.Equal(e.Root, again.GetDocumentsLocation());
                Assert.Equal(42, again.GetRegistryData("Answer"));
                // No de-DE resources are installed: the default culture's are used.
                Assert.Equal("en-US", again.GetResourcesName());
            }
        }

        [Fact]
        public void LoadEngine_FillsContextFromProduct_AndLoadSettingsReadsBothFiles()
        {
            using (Engine e = new Engine())
            {
                REXContext context = new REXContext();
                context.Product.Type = REXInterfaceType.Revit;
                context.Control.CultureInfoName = "fr-FR";
                Assert.True(e.Env.LoadEngine(ref context));
                Assert.Equal("Extensions " + e.Version, context.Product.VersionName);
                Assert.Equal("Revit", context.Product.Data["REX_ProductName"]);
                Assert.Equal(2, context.Control.Language);
                Assert.Equal("fr-FR", e.Env.GetCultureInfo());
                Assert.Equal(e.Env.GetPath(REXEnvironment.PathType.Engine), context.Control.References["REX_EnginePath"]);
                Assert.Equal("REX.Sample.Product", context.Product.References["REX_ProductObject"].GetType().FullName);
                Assert.Equal("3.1", context.Product.Data["ProductVersion"]);
                Assert.Equal("structure", context.Product.Data["REX_ProductSubName"]);

                Assert.True(e.Env.LoadSettings(true));
                Assert.Equal(new[] { "en-US", "fr-FR", "pl-PL" }, e.Env.Settings.Languages);
                Assert.Equal(new[] { "Europe", "USA" }, e.Env.Settings.Regionals.Select(r => r.Name));
                Assert.True(e.Env.Settings.Regionals[0].Supported);
                Assert.Equal(1045, e.Env.Settings.Regionals[0].LCID);
            }
        }

        [Fact]
        public void LoadEngine_TakesLanguageFirst_ElseFallsBackToDefault()
        {
            using (Engine e = new Engine())
            {
                REXContext context = new REXContext();
                context.Control.Language = 5;
                context.Control.CultureInfoName = "pl-PL";
                Assert.True(e.Env.LoadEngine(ref context));
                Assert.Equal("es-ES", context.Control.CultureInfoName);

                REXContext plain = new REXContext();
                Assert.True(new REXEnvironment(e.Version + "x").LoadEngine(ref plain));
                Assert.Equal(1, plain.Control.Language);
                Assert.Equal("en-US", plain.Control.CultureInfoName);
            }
        }

        [Fact]
        public void LoadProductAndSettings_FailWithoutRegistrationOrFile()
        {
            using (Engine e = new Engine())
            {
                REXContext context = new REXContext();
                context.Product.Type = REXInterfaceType.Robot;
                REXProductData data = new REXProductData();
                Assert.False(e.Env.LoadProductData(ref context, ref data));

                Assert.False(new REXEnvironment(e.Version + "x").LoadSettings(true));
                File.Delete(Path.Combine(e.Root, "Engine", "Resources", "en-US", "settings.xml"));
                Assert.False(e.Env.LoadSettings(true));
            }
        }

        [Fact]
        public void Extensions_LoadByName_AndServiceShowsStartsAndIsFound()
        {
            Assert.Same(current.Env, REXEnvironment.Current);
            Assert.Equal("REX.Sample.Application", current.Env.LoadStandardExtension("Sample").Application.GetType().FullName);
            Assert.Null(current.Env.LoadStandardExtension("Missing"));

            TextWriter output = Console.Out;
            StringWriter shown = new StringWriter();
            Console.SetOut(shown);
            try { REXEnvironment.ShowLogDialog("message for the log"); }
            finally { Console.SetOut(output); }
            Assert.Contains("message for the log", shown.ToString());

            int[] before = Process.GetProcessesByName("REX.Service").Select(p => p.Id).ToArray();
            current.Env.UseService = true;
            current.Env.StartService();
            List<Process> started = new List<Process>();
            for (int i = 0; i < 100 && started.Count == 0; i++)
            {
                System.Threading.Thread.Sleep(100);
                started = Process.GetProcessesByName("REX.Service").Where(p => !before.Contains(p.Id)).ToList();
            }
            current.Env.StopService();
            bool stopped = false;
            for (int i = 0; i < 100 && !stopped; i++)
            {
                System.Threading.Thread.Sleep(100);
                stopped = !Process.GetProcessesByName("REX.Service").Any(p => started.Any(s => s.Id == p.Id));
            }
            started.Where(p => !p.HasExited).ToList().ForEach(p => p.Kill());
            Assert.Single(started);
            Assert.True(stopped);
        }

        [Fact]
        public void Catalogues_FindByNameKnownNameRegionAndSelection()
        {
            REXCatalogues catalogues = new REXCatalogues();
            REXCatalogue bolts = new REXCatalogue { Name = "Bolts" };
            catalogues.Add(new REXCatalogue { Name = "Profiles" });
            catalogues.Add(bolts);
            bolts.Databases.Add(new REXDatabase { Name = "EN", Regions = new List<string> { "Europe" }, Selected = true });
            bolts.Databases.Add(new REXDatabase { Name = "ASTM", Regions = new List<string> { "USA" } });

            Assert.Same(bolts, catalogues["BOLTS"]);
            Assert.Same(bolts, catalogues[REXCatalogues.KnownNames.Bolts]);
            Assert.Null(catalogues[REXCatalogues.KnownNames.Materials]);
            Assert.Same(catalogues, bolts.Databases["astm"].Catalogue.Catalogues);
            Assert.Equal("ASTM", bolts.Databases.GetByRegionOne("USA").Name);
            Assert.Empty(bolts.Databases.GetByRegion("usa"));
            Assert.Equal("EN", bolts.Databases.GetSelected().Single().Name);
            Assert.Null(bolts.Databases.GetSelectedByRegionOne("USA"));
        }

        [Fact]
        public void AsyncCommand_TellsClientInSecondProcess()
        {
            IChannel channel = REXAsyncCommandClientServer.RegisterServer();
            Process client = AsyncClient.Start();
            try
            {
                Assert.Equal("ready", client.StandardOutput.ReadLine());
                REXAsyncCommand command = REXAsyncCommandClientServer.ServerObject();
                command.CmdWillStart();
                command.CmdEnded();
                command.CmdFailed();
                command.CmdCancelled();
                client.StandardInput.Close();
                Assert.Equal(new[] { "WillStart", "Ended", "Failed", "Cancelled" },
                             client.StandardOutput.ReadToEnd().Split(new[] { '\n' }, StringSplitOptions.RemoveEmptyEntries)
                                   .Select(l => l.Trim().Replace("client told: ", "")));
                client.WaitForExit();
            }
            finally
            {
                REXAsyncCommandClientServer.UnregisterChannel(channel);
            }
        }

        [Fact]
        public void ContextCopies_OwnTheirDictionaries_AndSetOverwrites()
        {
            REXContext context = new REXContext();
            context.Control.References.Set("Parent", "host");
            context.Control.References.Set("Parent", "window");
            context.Product.Version = new Version(1, 2);
            REXContextControl control = new REXContextControl(context.Control);
            REXContextProduct product = new REXContextProduct(context.Product);
            REXContextEngine engine = new REXContextEngine(context.Engine);
            REXContextExtension extension = new REXContextExtension(context.Extension);
            control.References.Set("Parent", "copy");
            product.Data.Set("Added", "1");
            engine.References.Set("Added", 1);
            extension.References.Set("Added", 1);

            Assert.Equal("window", context.Control.References["Parent"]);
            Assert.Single(context.Control.References);
            Assert.Equal(context.Product.Version, product.Version);
            Assert.NotSame(context.Product.Version, product.Version);
            Assert.Empty(context.Product.Data);
            Assert.Empty(context.Engine.References);
            Assert.Empty(context.Extension.References);
            Assert.Throws<ArgumentNullException>(() => new REXContextControl(new REXContextControl()));
        }
    }
}
