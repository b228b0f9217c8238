/*
 * Console installer that writes an add-in manifest XML file into a fixed Addins folder under the
 * machine-wide common application data folder. Main works out the folder holding the DLL from the
 * command-line arguments, or uses the program's own folder when there are none. It then calls
 * WriteXMLFile, which calls EnsureAddinsDirectory before overwriting the manifest and puts that
 * folder into every Assembly element. A failure is reported through the shared errormsg field,
 * passed by reference, which Main prints in red before waiting for a key.
 */
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using System;
using System.IO;
using System.Text;

namespace XMLPlugInFile {
    [StandardModule()]
    internal sealed class modMain {
        /// <summary>
        /// Set only on failure paths, so Main reads it only after WriteXMLFile returns false.
        /// </summary>
        private static string errormsg;
        [STAThread()]
        public static void Main(string[] args) {
            string path = "";
            // UBound of an empty array is -1, so this branch needs at least one argument.
            if ((Information.UBound(args, 1) >= 0)) {
                var loopTo = Information.UBound(args, 1);
                path = "";
                // Arguments are rejoined with single spaces, rebuilding an unquoted path that the
                // shell split. Example: "C:\My" and "Files\" give " C:\My Files\", trimmed to
                // "C:\My Files\", then to "C:\My Files".
                for (int i = 0; i <= loopTo; i++)
                    path = path + " " + args[i];
                path = Strings.Trim(path);
                // The length check keeps a lone "\" from being cut to an empty string.
                if (Strings.Len(path) > 1) {
                    if (Operators.CompareString(Strings.Right(path, 1), @"\", false) == 0)
                        path = Strings.Mid(path, 1, Strings.Len(path) - 1);
                }
            }
            else {
                // With no arguments, the DLL is expected beside this executable.
                path = My.MyProject.Application.Info.DirectoryPath;
            }

            Console.Title = "SyvaVex --- Adding XML plugin file";
            Console.WriteLine("***** START *****");
            Console.WriteLine(" >> Writing XML file...");
            if (WriteXMLFile(path, ref errormsg)) {
                Console.WriteLine(" >> Done!   ");
                Console.ResetColor();
                Console.WriteLine("***** END   *****");
            }
            else {
                Console.ForegroundColor = ConsoleColor.Red;
                Console.WriteLine(" >> Failed!   ");
                Console.WriteLine(" >>" + errormsg);
                Console.Beep();
                Console.ResetColor();
                Console.WriteLine("***** END   *****");
                // Only the failure path waits for a key, so the error stays on screen.
                _ = Console.ReadKey();
            }
        }

        private static bool WriteXMLFile(string intialpath, ref string errormsg) {
            try {
                {
                    string XMLFIleName;
                    XMLFIleName = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData);
                    // EnsureAddinsDirectory creates the add-in folder if needed, so the file write
                    // below has a place to go.
                    if (EnsureAddinsDirectory(XMLFIleName)) {
                        XMLFIleName = XMLFIleName + @"\Autodesk\Revit\Addins\2015\CydeRen.addin";
                        // Append is false, so any existing manifest is overwritten.
                        var writer = new StreamWriter(Strings.Trim(XMLFIleName), false, new UnicodeEncoding());
                        Console.WriteLine(" >>   " + XMLFIleName);
                        writer.WriteLine("<?xml version=\"1.0\" encoding=\"utf-8\" standalone=\"no\"?>");
                        writer.WriteLine("<RevitAddIns>");
                        writer.WriteLine("  <AddIn Type=\"Command\">");
                        // The folder is inserted as given; all four entries point to the same DLL
                        // and differ in id, class name and text.
                        writer.WriteLine("  <Assembly>" + intialpath + @"\SyvaVex.dll</Assembly>");
                        writer.WriteLine("  <AddInId>CB874490-D764-4B85-8A5F-D5C5B9D1107A</AddInId>");
                        writer.WriteLine("  <FullClassName>SyvaVex.Class1</FullClassName>");
                        writer.WriteLine("  <Text>Export to Create New ETABS SAFE or SAP2000 Model...</Text>");
                        writer.WriteLine("  <VisibilityMode>AlwaysVisible</VisibilityMode>");
                        writer.WriteLine("  <LanguageType>Unknown</LanguageType>");
                        writer.WriteLine("  <VendorId>CSIX</VendorId>");
                        writer.WriteLine("  <VendorDescription>Sample Engineering Ltd, www.vendor.example</VendorDescription>");
                        writer.WriteLine("</AddIn>");
                        writer.WriteLine("<AddIn Type=\"Command\">");
                        writer.WriteLine("  <Assembly>" + intialpath + @"\SyvaVex.dll</Assembly>");
                        writer.WriteLine("  <AddInId>C3BC807D-0BEA-4971-B69B-B49796120995</AddInId>");
                        writer.WriteLine("  <FullClassName>SyvaVex.Class5</FullClassName>");
                        writer.WriteLine("  <Text>Export to Update Existing ETABS or SAFE Model...</Text>");
                        writer.WriteLine("  <LanguageType>Unknown</LanguageType>");
                        writer.WriteLine("  <VendorId>CSIX</VendorId>");
                        writer.WriteLine("  <VendorDescription>Sample Engineering Ltd, www.vendor.example</VendorDescription>");
                        writer.WriteLine("</AddIn>");
                        writer.WriteLine("  <AddIn Type=\"Command\">");
                        writer.WriteLine("  <Assembly>" + intialpath + @"\SyvaVex.dll</Assembly>");
                        writer.WriteLine("  <AddInId>89F7AB6D-05AB-4b3e-97BD-6BB96030E96D</AddInId>");
                        writer.WriteLine("  <FullClassName>SyvaVex.clsZENLELIXNewModel</FullClassName>");
                        writer.WriteLine("  <Text>Import to Create New Revit Structure Project from ETABS SAFE or SAP2000...</Text>");
                        writer.WriteLine("  <LanguageType>Unknown</LanguageType>");
                        writer.WriteLine("  <VendorId>CSIX</VendorId>");
                        writer.WriteLine("  <VendorDescription>Sample Engineering Ltd, www.vendor.example</VendorDescription>");
                        writer.WriteLine("</AddIn>");
                        writer.WriteLine("<AddIn Type=\"Command\">");
                        writer.WriteLine("  <Assembly>" + intialpath + @"\SyvaVex.dll</Assembly>");
                        writer.WriteLine("  <AddInId>ECC8D01F-5175-4b9e-85BB-F7290E639050</AddInId>");
                        writer.WriteLine("  <FullClassName>SyvaVex.Class2</FullClassName>");
                        writer.WriteLine("  <Text>Import to Update Existing Revit Structure Project from ETABS or SAFE...</Text>");
                        writer.WriteLine("  <LanguageType>Unknown</LanguageType>");
                        writer.WriteLine("  <VendorId>CSIX</VendorId>");
                        writer.WriteLine("  <VendorDescription>Sample Engineering Ltd, www.vendor.example</VendorDescription>");
                        writer.WriteLine("</AddIn>");
                        writer.WriteLine("</RevitAddIns>");
                        // Close flushes the writer; true is returned only after every line has
                        // been written.
                        writer.Close();
                        return true;
                    }
                    else {
                        errormsg = "Unable to find and create directory '" + Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) + @"\Autodesk\Revit\Addins\2015'.";
                        return false;
                    }
                }
            }
            catch (Exception ex) {
                // SetProjectError records the exception in the Visual Basic Err object; the
                // message is saved in errormsg before ClearProjectError resets it.
                ProjectData.SetProjectError(ex);
                errormsg = ex.Message;
                ProjectData.ClearProjectError();
                return false;
            }
        }
        /// <summary>
        /// Creates the add-in folder under the common data folder when it is missing. It is true
        /// when the folder exists after the call, and CreateDirectory builds any missing parent
        /// folders.
        /// </summary>
        private static bool EnsureAddinsDirectory(string commonDataFolder) {
            if (System.IO.Directory.Exists(commonDataFolder + @"\Autodesk\Revit\Addins\2015"))
                return true;
            else {
                // CreateDirectory throws when it cannot create the folder, so that failure reaches
                // WriteXMLFile's catch instead of the "Unable to find and create directory"
                // message.
                System.IO.DirectoryInfo di = System.IO.Directory.CreateDirectory(commonDataFolder + @"\Autodesk\Revit\Addins\2015");
                if (di.Exists)
                    return true;
                else
                    return false;
            }
        }
    }
}
