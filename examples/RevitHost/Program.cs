// Does what the host does for the add-in, over the host's API stand-in (stubs/RevitAPI): reads the manifest
// that XMLPlugInFile writes, lists its commands, loads the assembly it names and runs the command asked for.
//   RevitHost.exe <FullClassName or class name> [manifest]
using System;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Xml.Linq;
using Autodesk.Revit.DB;
using Autodesk.Revit.UI;

namespace RevitHost
{
    internal static class Program
    {
        private static int Main(string[] args)
        {
            string manifest = args.Length > 1 ? args[1]
                : Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "Autodesk", "Revit", "Addins", "2015", "CydeRen.addin");
            if (!File.Exists(manifest))
            {
                Console.WriteLine("No manifest at " + manifest);
                return 1;
            }

            // The manifest is written as UTF-16 while its declaration names utf-8, so it is read as text first.
            var addIns = XDocument.Parse(File.ReadAllText(manifest)).Root.Elements("AddIn")
                .Select(a => new { Assembly = (string)a.Element("Assembly"), FullClassName = (string)a.Element("FullClassName"), Text = (string)a.Element("Text") })
                .ToList();
            Console.WriteLine("Commands in " + manifest + ":");
            foreach (var a in addIns) Console.WriteLine("  " + a.FullClassName + ": " + a.Text);
            if (args.Length == 0) return 0;

            var addIn = addIns.FirstOrDefault(a => a.FullClassName == args[0] || a.FullClassName.EndsWith("." + args[0]));
            if (addIn == null)
            {
                Console.WriteLine("The manifest names no command " + args[0]);
                return 1;
            }

            string path = addIn.Assembly.Replace('\\', Path.DirectorySeparatorChar);
            if (!File.Exists(path))
            {
                Console.WriteLine("No assembly at " + path);
                return 1;
            }
            Type type = Assembly.LoadFrom(path).GetType(addIn.FullClassName);
            if (type == null)
            {
                Console.WriteLine("The assembly " + path + " holds no class " + addIn.FullClassName);
                return 1;
            }
            var command = Activator.CreateInstance(type) as IExternalCommand;
            if (command == null)
            {
                Console.WriteLine(addIn.FullClassName + " is not an external command");
                return 1;
            }

            // A new, unsaved project open in version 2015 of the host, with its force units in kips.
            var application = new Autodesk.Revit.ApplicationServices.Application("2015", "2015", "stand-in", Autodesk.Revit.ApplicationServices.LanguageType.English_USA);
            var document = new Document("Project1", "");
            document.GetUnits().SetFormatOptions(UnitType.UT_Force, new FormatOptions(DisplayUnitType.DUT_KIPS));
            var uiApplication = new UIApplication(application) { ActiveUIDocument = new UIDocument(document) };

            string message = "";
            Console.WriteLine("Running " + addIn.Text);
            Result result = command.Execute(new ExternalCommandData(uiApplication), ref message, new ElementSet());
            Console.WriteLine("Result: " + result);
            Console.WriteLine("Message: " + message);
            return 0;
        }
    }
}
