using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Xml.Linq;
using Xunit;

public class ManifestTests
{
    static readonly string Manifest = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData),
        "Autodesk", "Revit", "Addins", "2015", "CydeRen.addin");
    static readonly string Exe = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "XMLPlugInFile.exe");

    static string Run(params string[] words)
    {
        var psi = new ProcessStartInfo(Path.Combine(Path.GetDirectoryName(typeof(object).Assembly.Location), "..", "..", "..", "bin", "mono"), string.Join(" ", new[] { Exe }.Concat(words).Select(w => "'" + w + "'")))
        { UseShellExecute = false, RedirectStandardOutput = true, RedirectStandardInput = true };
        psi.EnvironmentVariables["MONO_IOMAP"] = "all";
        using (var p = Process.Start(psi))
        {
            p.StandardInput.WriteLine();
            string output = p.StandardOutput.ReadToEnd();
            Assert.True(p.WaitForExit(30000));
            return output;
        }
    }

    static XElement[] AddIns() => XDocument.Load(new StreamReader(Manifest)).Root.Elements("AddIn").ToArray();

    [Fact]
    public void WritesFourCommandsForTheGivenFolder()
    {
        Run(@"C:\Program", @"Files\Syva", @"Vex\");
        var addIns = AddIns();
        Assert.Equal(new[] { "SyvaVex.Class1", "SyvaVex.Class5", "SyvaVex.clsZENLELIXNewModel", "SyvaVex.Class2" },
            addIns.Select(a => (string)a.Element("FullClassName")));
        Assert.All(addIns, a => Assert.Equal(@"C:\Program Files\Syva Vex\SyvaVex.dll", (string)a.Element("Assembly")));
    }

    [Fact]
    public void WithNoArgumentUsesTheProgramFolder()
    {
        Run();
        string folder = Path.GetDirectoryName(Exe);
        Assert.All(AddIns(), a => Assert.Equal(folder + @"\SyvaVex.dll", (string)a.Element("Assembly")));
    }

    [Fact]
    public void ReportsFailureWhenTheFileCannotBeWritten()
    {
        if (File.Exists(Manifest)) File.Delete(Manifest);
        Directory.CreateDirectory(Manifest);
        try
        {
            string output = Run("/tmp");
            Assert.Contains("Failed!", output);
            Assert.DoesNotContain("Done!", output);
        }
        finally { Directory.Delete(Manifest); }
    }
}
