/*
 * Wraps a registry-backed store (REXRegistry), built from a version name, and forwards most path,
 * location, language and culture queries to it. The first instance constructed becomes the static
 * Current, which ShowLogDialog depends on. LoadEngine reconciles presentation technology, engine
 * version, product name and language between the caller's REXContext and the registry, then calls
 * LoadProduct. LoadProduct reads product.xml through LoadProductData and LoadProductXML and fills
 * the context with the product object, icon, about bitmap, URL and data. Settings come from
 * settings.xml in the Configuration and Resources folders and go into a static REXSettings shared
 * by every instance, which is parsed once until it is cleared. REXEvent pairs an event type with
 * an optional sender object.
 */
using System;
using System.IO;
using System.Xml;
using System.Linq;
using System.Security;
using System.Reflection;
using System.Resources;
using System.Globalization;
using System.Diagnostics;
using Microsoft.Win32;
using System.Collections.Generic;

using REX.Common;
using REX.Common.XML;
using Autodesk.Common.AResourcesControl;

namespace Autodesk.REX.Framework
{
    public class REXEnvironment
    {
        /// <summary>
        /// Registry-backed store that nearly every public method here forwards to; each constructor
        /// creates it from the dedicated version name.
        /// </summary>
        private REXRegistry Reg;

        /// <summary>
        /// GetPath, GetModulePath and GetUserModulePath cast these values straight to
        /// REXRegistry.RegPathType, so they map by number and must stay in step with that enum.
        /// </summary>
        public enum PathType
        {
            Engine = 0,
            Modules = 1,
            Resources = 2,
            Configuration = 3,
            AssemblyCache = 4,
            Products = 5,
            Components = 6,
            Interop = 7,
            Foundation = 8,
            External = 9,
            Framework = 10,
            SDK = 11,
            SDKSources = 12,
            Data = 13,
        }

        /// <summary>
        /// Starts as Forms or as the constructor's argument; LoadEngine later either copies it into
        /// the context or replaces it with the context's value.
        /// </summary>
        private REXPresentationTechnologyType PresentationTechnology;

        /// <summary>
        /// Static, so every instance shares it; null means the settings are not loaded yet, and
        /// LoadEngine or LoadSettings(true) reset it to null to force a fresh parse.
        /// </summary>
        private static REXSettings SettingsRef;

        /// <summary>
        /// Assigned only when it is still null, so the first instance constructed in the process
        /// keeps this role and later instances never replace it.
        /// </summary>
        public static REXEnvironment Current { get; private set; }

        /// <summary>
        /// Five interface types get fixed names; for example RCAD gives "RCad" rather than the
        /// enum's own spelling, and any other type falls back to ToString(). LoadEngine and
        /// LoadProductData build product names from this.
        /// </summary>
        public static string MapTypeForName(Autodesk.REX.Framework.REXInterfaceType Type)
        {
            if (Type == Autodesk.REX.Framework.REXInterfaceType.Revit) { return "Revit"; }
            if (Type == Autodesk.REX.Framework.REXInterfaceType.ESOP) { return "ESOP"; }
            if (Type == Autodesk.REX.Framework.REXInterfaceType.RCAD) { return "RCad"; }
            if (Type == Autodesk.REX.Framework.REXInterfaceType.Robot) { return "Robot"; }
            if (Type == Autodesk.REX.Framework.REXInterfaceType.CBSPro) { return "CBSPro"; }

            return Type.ToString();
        }

        /// <summary>
        /// Uses the executing assembly's major version as the version name; for example, assembly
        /// version 4.2 gives "4".
        /// </summary>
        public REXEnvironment()
            :
            this(System.Reflection.Assembly.GetExecutingAssembly().GetName().Version.Major.ToString())
        {
        }

        /// <summary>
        /// Defaults to Forms presentation and leaves the service switched off until UseService is
        /// set.
        /// </summary>
        public REXEnvironment(string DedicatedVersionName)
        {
            if (REXEnvironment.Current == null) { REXEnvironment.Current = this; }
            this.UseService = false;
            this.Reg = new REXRegistry(DedicatedVersionName);
            this.PresentationTechnology = REXPresentationTechnologyType.Forms;
        }

        public REXEnvironment(string DedicatedVersionName, REXPresentationTechnologyType PresentationTechnology)
        {
            if (REXEnvironment.Current == null) { REXEnvironment.Current = this; }
            this.UseService = false;
            this.Reg = new REXRegistry(DedicatedVersionName);
            this.PresentationTechnology = PresentationTechnology;
        }

        /// <summary>
        /// Builds the module path for the Engine type plus Name and ".dll", and the type name
        /// "REX.&lt;Name&gt;.Application"; Name "Foo" gives "...Foo.dll" and "REX.Foo.Application".
        /// The module path is joined with no separator added, so it has to end with one. Returns
        /// null if the file is missing or LoadExtension reports failure.
        /// </summary>
        public REXApplicationInstance LoadStandardExtension(string Name)
        {
            String extensionPath = this.GetModulePath(REXEnvironment.PathType.Engine, Name) + Name + ".dll";
            if (File.Exists(extensionPath))
            {
                REXApplicationInstance extevstandard = new REXApplicationInstance();
                if (extevstandard.LoadExtension(extensionPath, "REX." + Name + ".Application") == true)
                {
                    return extevstandard;
                }
                else
                {
                    return null;
                }
            }
            else
            {
                return null;
            }
        }

        public string GetEngineVersion()
        {
            return this.Reg.GetEngineVersion();
        }

        /// <summary>
        /// Defaults to the versioned user location without the resources subfolder.
        /// </summary>
        public string GetUserLocation()
        {
            return this.GetUserLocation(true, false);
        }

        public string GetUserLocationModules(bool external = false)
        {
            return this.Reg.GetUserLocationModules(external);
        }

        public string GetUserLocation(bool Version, bool Resources)
        {
            return this.Reg.GetUserLocation(Version, Resources);
        }

        public string GetCommonDataLocation()
        {
            return this.GetCommonDataLocation(true, false);
        }

        /// <summary>
        /// With both flags true the result is "%PUBLIC%\Autodesk\REX\&lt;engine
        /// version&gt;\&lt;resources name&gt;" on NT 6 or later, and otherwise the same path under
        /// the common application data folder.
        /// </summary>
        public string GetCommonDataLocation(bool Version, bool Resources)
        {
            // True only on Win32NT with OS major version 6 or above; every other platform keeps
            // the common application data folder.
            bool Win7orUpper = (Environment.OSVersion.Platform == PlatformID.Win32NT) && (!(Environment.OSVersion.Version.Major < 6));
            String appdata = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData);

            if (Win7orUpper)
            {
                appdata = Environment.ExpandEnvironmentVariables("%PUBLIC%");
            }

            appdata += "\\Autodesk\\REX";
            if (Version == true)
            {
                appdata += "\\" + this.GetEngineVersion();
            }
            if (Resources == true)
            {
                appdata += "\\" + this.GetResourcesName();
            }

            // Creates any missing folders and does nothing for ones that already exist; there is
            // no catch here, so an invalid path or an access error reaches the caller.
            DirectoryInfo resultFI = Directory.CreateDirectory(appdata);

            // An empty string, rather than null, signals that the folder is still missing.
            if (resultFI.Exists == true)
            {
                return appdata;
            }
            else
            {
                return "";
            }
        }

        public Int32 GetLanguage()
        {
            return Reg.GetLanguage();
        }

        public void SetLanguage(Int32 Lang)
        {
            Reg.SetLanguage(Lang);
        }

        public String GetCultureInfo()
        {
            return Reg.GetCultureInfo();
        }

        public String GetCultureInfo(bool ForLanguage)
        {
            return Reg.GetCultureInfo(ForLanguage);
        }

        public void SetCultureInfo(String CultureInfo)
        {
            Reg.SetCultureInfo(CultureInfo);
        }

        public String GetResourcesName()
        {
            return Reg.GetResourcesName();
        }

        public String GetVersionName()
        {
            return Reg.GetVersionName();
        }

        public String GetDocumentsLocation()
        {
            return Reg.GetDocumentsPath();
        }

        public void SetDocumentsLocation(String Location)
        {
            Reg.SetDocumentsPath(Location);
        }

        /// <summary>
        /// The PathType value is cast by number to the registry's path type.
        /// </summary>
        public String GetPath(Autodesk.REX.Framework.REXEnvironment.PathType Path)
        {
            return Reg.GetPath((REXRegistry.RegPathType)Path);
        }

        public String GetPath(Autodesk.REX.Framework.REXEnvironment.PathType Path, String ContextName)
        {
            return Reg.GetPath((REXRegistry.RegPathType)Path, ContextName);
        }

        public String GetModulePath(Autodesk.REX.Framework.REXEnvironment.PathType Path, String ModuleName)
        {
           return Reg.GetModulePath((REXRegistry.RegPathType)Path, ModuleName);
        }

        /// <summary>
        /// Stores the path in the registry store, so later module path lookups can find it.
        /// </summary>
        public void RegisterModulePath(String moduleName, String path)
        {
            Reg.RegisterModulePath(moduleName, path);
        }

        /// <summary>
        /// InternalModuleNames is static, so a name registered through any instance is seen by all
        /// of them; repeated registrations add duplicate entries.
        /// </summary>
        public void RegisterInternalModuleName(String moduleName)
        {
            InternalModuleNames.Add(moduleName);
        }

        /// <summary>
        /// List.Contains compares strings ordinally, so "Foo" and "foo" count as different modules.
        /// </summary>
        public bool IsInternalModule(String moduleName)
        {
            return InternalModuleNames.Contains(moduleName);
        }

        public String GetUserModulePath(Autodesk.REX.Framework.REXEnvironment.PathType Path, String ModuleName)
        {
            return Reg.GetUserModulePath((REXRegistry.RegPathType)Path, ModuleName);
        }

        public String[] GetUserModulesPaths()
        {
            return Reg.GetUserModulesPaths();
        }

        public Dictionary<String, String> GetAllModulesList()
        {
            return Reg.GetAllModulesList();
        }

        public Dictionary<String, String>  FindREXModules(String Path)
        {
            return Reg.FindREXModules(Path);
        }


        /// <summary>
        /// This method will display the message to end user through the service log handler,
        /// unless DoNotShowExceptionMessage = 1 is stored in the registry.
        /// </summary>
        public static void ShowLogDialog(String message)
        {
            // With no instance constructed there is no registry to read and no engine path, so the
            // message is dropped.
            if (Current == null)
            {
                return;

            }
            // Any failure, such as a missing service file, type or method, is caught and
            // swallowed, so showing a message never throws to the caller.
            try
            {
                // Read from the per-user engine key. Only an Int32 value of 1 suppresses the
                // dialog; an absent value, another type or another number lets it show.
                Object RetVal = Current.GetRegistryData("DoNotShowExceptionMessage");
                if (RetVal != null)
                {

                    if (RetVal is Int32)
                    {
                        Int32 DoNotShowExceptionMessage = (Int32)Current.GetRegistryData("DoNotShowExceptionMessage");
                        if (DoNotShowExceptionMessage == 1)
                        {
                            return;
                        }
                    }
                }


                // Loads REX.Service.exe from the Engine folder as an assembly. It creates
                // AREXEventLogHandler by name, ignoring case, and calls its ShowDialog method
                // through reflection with the message as the single argument.
                string moduleDir = REXEnvironment.Current.GetPath(REXEnvironment.PathType.Engine);
                string serviceDll = moduleDir + "REX.Service.exe";
                Assembly ServiceAssembly = Assembly.LoadFrom(serviceDll);
                if (ServiceAssembly != null)
                {
                    object ServiceObject = ServiceAssembly.CreateInstance("REX.Service.AREXEventLogHandler", true);
                    if (ServiceObject != null)
                    {
                        object[] Params = new object[1];
                        Params[0] = message;
                        ServiceObject.GetType().InvokeMember("ShowDialog", BindingFlags.InvokeMethod, null, ServiceObject, Params);
                    }
                }
            }
            catch
            {
            }
        }

        /// <summary>
        /// GetEngineUserKey(true, true) opens the versioned per-user engine key and creates it if
        /// needed, so writing never depends on the key already existing.
        /// </summary>
        public void SetRegistryData(String name, Object value)
        {
            RegistryKey key = this.Reg.GetEngineUserKey(true, true);
            key.SetValue(name, value);
        }

        /// <summary>
        /// RegistryKey.GetValue returns null when the name is absent, which is the case
        /// ShowLogDialog checks for.
        /// </summary>
        public Object GetRegistryData(String name)
        {
            RegistryKey key = this.Reg.GetEngineUserKey(true, true);
            return key.GetValue(name);
        }

        /// <summary>
        /// Set to false by every constructor; while it is false, StartService and StopService
        /// return at once.
        /// </summary>
        public bool UseService { get; set; }

        public void StartService()
        {
            if (this.UseService == false)
            {
                return;
            }
            // Any running service processes are ended first, so at most the newly started one is
            // left afterwards.
            this.StopService();
            String servicepath = this.GetPath(Autodesk.REX.Framework.REXEnvironment.PathType.Engine) + "REX.Service.exe";
            try
            {
                // A failed launch is logged with the executable path and is not rethrown.
                Process.Start(servicepath);
            }
            catch (Exception)
            {
                REXLogger.Log(REXErrors.ErrorCode.eSERVICE_START_FAIL, servicepath);
            }
        }

        public void StopService()
        {
            if (this.UseService == false)
            {
                return;
            }
            // Each matching process is ended and this process's handle to it is released.
            // Failures are logged, not thrown.
            Process[] existingproc = Process.GetProcessesByName("REX.Service");
            try
            {
                // The whole loop is inside one try, so an exception on one process skips any
                // remaining matches before it is logged.
                if (existingproc.Length > 0)
                {
                    foreach (Process ev in existingproc)
                    {
                        ev.Kill();
                        ev.Close();
                    }
                }
            }
            catch (Exception)
            {
                REXLogger.Log(REXErrors.ErrorCode.eSERVICE_STOP_FAIL);
            }
        }

        /// <summary>
        /// Load Engine Information
        /// - Version
        /// - Language
        /// </summary>
        public bool LoadEngine(ref REXContext Context)
        {
            // Names the stage reached, for the error log; "Step: EngineVersion" is set outside the
            // try, so only failures from the language step onward are caught and logged.
            String loadStep = "";

            // None in the context takes the environment's technology. Any other value in the
            // context overrides the environment.
            if (Context.Control.PresentationTechnology == REXPresentationTechnologyType.None)
            {
                Context.Control.PresentationTechnology = this.PresentationTechnology;
            }
            else
            {
                this.PresentationTechnology = Context.Control.PresentationTechnology;
            }

            loadStep = "Step: EngineVersion";
            // A null or empty engine version in the context keeps whatever version the registry
            // already has.
            if (Context.Control.EngineVersion != "" && Context.Control.EngineVersion != null)
            {
                Reg.EngineVersion = Context.Control.EngineVersion;
            }

            // The registry's version name is used only when the context has none and the registry
            // has one.
            if (string.IsNullOrEmpty(Context.Product.VersionName) && !string.IsNullOrEmpty(GetVersionName()))
                Context.Product.VersionName = GetVersionName();

            // The sub name gets its first letter upper-cased and is appended; for example, Revit
            // with REX_ProductSubName "structure" gives "RevitStructure". An empty sub name leaves
            // the mapped name as it is.
            String productname = MapTypeForName(Context.Product.Type);
            if (Context.Product.Data.ContainsKey("REX_ProductSubName"))
            {
                String subName = Context.Product.Data["REX_ProductSubName"];
                if (!string.IsNullOrEmpty(subName))
                {
                    subName = subName[0].ToString().ToUpper() + subName.Remove(0, 1);
                    productname += subName;
                }
            }
            Reg.ProductName = productname;

            try
            {
                loadStep = "Step: GetLanguage";
                // Sources in priority order: an explicit language id (-1 means unset), then a
                // culture name, then the values stored in the registry. For example, Language 1 is
                // turned into a culture name through the resources manager, written to the
                // registry, and saved with SetCultureInfo.
                if (Context.Control.Language != -1)
                {
                    Reg.Language = Context.Control.Language;
                    Context.Control.CultureInfoName = Reg.CultureInfo = Autodesk.Common.AResourcesControl.Manager.GetCultureInfoName((Int64)Reg.Language);
                    SetCultureInfo(Context.Control.CultureInfoName);
                }
                else
                    if (!string.IsNullOrEmpty(Context.Control.CultureInfoName))
                    {
                        Reg.CultureInfo = Context.Control.CultureInfoName;
                        Context.Control.Language = Reg.Language = Autodesk.Common.AResourcesControl.Manager.GetLanguage(Reg.CultureInfo);
                        SetCultureInfo(Context.Control.CultureInfoName);
                    }
                    else
                    {
                        Context.Control.Language = GetLanguage();
                        Context.Control.CultureInfoName = GetCultureInfo();
                        if (Context.Control.Language == -1)
                        {
                            Context.Control.Language = GetLanguage();
                        }
                        if (Context.Control.CultureInfoName == "")
                        {
                            Context.Control.CultureInfoName = GetCultureInfo();
                        }
                    }

                // Default used only when the language is -1 and the culture name is exactly ""; a
                // null culture name does not trigger it.
                if (Context.Control.Language == -1 && Context.Control.CultureInfoName == "")
                {
                    Reg.Language = Context.Control.Language = (Int32)1;
                    Reg.CultureInfo = Context.Control.CultureInfoName = "en-US";
                }

                // The Old values remember what the last load used, so cached settings are dropped
                // only when language or culture really change.
                if ((Reg.OldCultureInfo != Reg.CultureInfo) || (Reg.OldLanguage != Reg.Language))
                {
                    Reg.OldCultureInfo = Reg.CultureInfo;
                    Reg.OldLanguage = Reg.Language;
                    REXEnvironment.SettingsRef = null; // Prefs must be reloaded
                }

                String enginepath = this.GetPath(Autodesk.REX.Framework.REXEnvironment.PathType.Engine);
                // An existing REX_EnginePath reference in the context is kept and is not replaced.
                if (!Context.Control.References.ContainsKey("REX_EnginePath"))
                {
                    Context.Control.References.Add("REX_EnginePath", enginepath);
                }
            }
            catch (Exception ex)
            {
                REXLogger.Set("Engine");
                REXLogger.Log(REXErrors.ErrorCode.eENGINE_LOAD_ENGINE, loadStep, ex);
                return false;
            }

            // The result of LoadProduct is not checked; LoadEngine returns true once the language
            // step succeeds.
            LoadProduct(ref Context);
            return true;
        }

        /// <summary>
        /// Load Product Information
        /// - Product Object
        /// - Universal Resources
        /// </summary>
        public bool LoadProduct(ref REXContext Context)
        {
            try
            {
                REXProductData ProductData = new REXProductData();
                // Both start empty, so a product object is created only when product.xml supplies
                // both a Class and a Library.
                ProductData.Object.Class = "";
                ProductData.Object.Library = "";

                // Without a version name in the context, the registry's dedicated version name is
                // used.
                if (string.IsNullOrEmpty(Context.Product.VersionName))
                    Context.Product.VersionName = Reg.DedicatedVersionName;

                if (LoadProductData(ref Context, ref ProductData) == false)
                {
                    return false;
                }

                // LoadProductData may have stored this name already; if it is still "", the raw
                // enum name is used, not the MapTypeForName form.
                String productname = REXContext.GetObject("REX_ProductName", Context.Product.Data);
                if (productname == "")
                {
                    productname = Context.Product.Type.ToString();
                }
                if (ProductData.Object.Class != "" && ProductData.Object.Library != "")
                {
                    // The library is looked up in the Engine path for this product. A null result
                    // leaves REX_ProductObject unset instead of failing the load.
                    Object obj = REXApplicationCaller.CreateAssemblyClass(this.GetPath(Autodesk.REX.Framework.REXEnvironment.PathType.Engine, productname) +
                                                                          ProductData.Object.Library,
                                                                          ProductData.Object.Class);
                    if (obj != null)
                    {
                        Context.Product.References.Set("REX_ProductObject", obj);
                    }
                }
                // Icon, about bitmap and URL are written even when product.xml leaves them at the
                // defaults of REXProductData.
                Context.Product.Resources.Set("REX_Icon", ProductData.Icon);
                Context.Product.Resources.Set("REX_AboutBitmap", ProductData.About);
                Context.Product.Data.Set("REX_URL", ProductData.URL);
                if (ProductData.Data != null)
                {
                    // Each Data entry collected from product.xml is written into the context's
                    // product data under the same key.
                    foreach (String dkey in ProductData.Data.Keys)
                    {
                        Context.Product.Data.Set(dkey, ProductData.Data[dkey]);
                    }
                }

                // Information names an assembly whose version becomes ProductVersion as
                // "Major.Minor", for example 2.5 gives "2.5"; if the assembly cannot be loaded,
                // ProductVersion is simply left unset.
                if (ProductData.Information != "")
                {
                    try
                    {
                        Assembly ConfigurationAssembly = Assembly.LoadFrom(this.GetPath(Autodesk.REX.Framework.REXEnvironment.PathType.Engine, productname) +
                                                                            ProductData.Information);
                        if (!ReferenceEquals(ConfigurationAssembly, null))
                        {
                            Context.Product.Data.Set("ProductVersion", ConfigurationAssembly.GetName().Version.Major + "." + ConfigurationAssembly.GetName().Version.Minor);
                        }
                    }
                    catch (Exception)
                    {
                    }
                }

                return true;
            }
            catch (Exception ex)
            {
                REXLogger.Set("Engine");
                REXLogger.Log(REXErrors.ErrorCode.eENGINE_LOAD_PRODUCT, ex);
                return false;
            }
        }

        public bool LoadProductData(ref REXContext Context, ref REXProductData ProductData)
        {
            try
            {
                String productname = REXContext.GetObject("REX_ProductName", Context.Product.Data);

                // None and Common products have no product.xml, so they succeed with empty
                // data.
                if ((productname == null) || (productname == ""))
                {
                    if ((Context.Product.Type == Autodesk.REX.Framework.REXInterfaceType.None) ||
                        (Context.Product.Type == Autodesk.REX.Framework.REXInterfaceType.Common))
                    {
                        return true;
                    }

                    // For any other type, a name is derived from the type and stored, so
                    // LoadProduct reads the same name back.
                    productname = MapTypeForName(Context.Product.Type);
                    Context.Product.Data.Set("REX_ProductName", productname);
                }

                if ((productname == null) || (productname == ""))
                {
                    return false;
                }

                // An empty folder means the product has no configuration path. This is logged as a
                // warning with the current stack trace and the method returns false.
                string folder = GetPath(Autodesk.REX.Framework.REXEnvironment.PathType.Configuration, productname);
                if (folder == "")
                {
                    REXLogger.Set("Engine");
                    REXLogger.Log(REXWarnings.WarningCode.eENGINE_PRODUCT_NOINFO, productname + "\n" + Environment.StackTrace);
                    return false;
                }

                // product.xml is expected directly in the product's configuration folder.
                string fullpath = folder + "\\product.xml";
                if (!File.Exists(fullpath))
                {
                    REXLogger.Set("Engine");
                    REXLogger.Log(REXWarnings.WarningCode.eENGINE_PRODUCT_NOINFO, productname + " / " + fullpath + "\n" + Environment.StackTrace);
                    return false;
                }

                return LoadProductXML(fullpath, ref ProductData);
            }
            catch (Exception ex)
            {
                REXLogger.Set("Engine");
                REXLogger.Log("Load product xml data exception!", ex);
                return false;
            }
        }

        /// <summary>
        /// Load user and default prefs. That can be called multiple times and preferences
        /// are only loaded once.
        /// </summary>
        public bool LoadSettings()
        {
            if (REXEnvironment.SettingsRef != null)
            {
                return true;
            }

            // SettingsRef is created before parsing because the parse methods add entries to it.
            // With &&, the Resources file is not read if the Configuration file fails.
            REXEnvironment.SettingsRef = new REXSettings();
            return (LoadSettings(GetPath(Autodesk.REX.Framework.REXEnvironment.PathType.Configuration)) &&
                    LoadSettings(GetPath(Autodesk.REX.Framework.REXEnvironment.PathType.Resources)));
        }

        /// <summary>
        /// Load user and default prefs
        /// </summary>
        /// <param name="ReLoad">True will cause preferences to be reloaded</param>
        public bool LoadSettings(bool ReLoad)
        {
            // Clearing the cache makes the call below parse both settings files again.
            if (ReLoad)
            {
                REXEnvironment.SettingsRef = null;
            }
            return LoadSettings();
        }

        private bool LoadSettings(String Folder)
        {
            try
            {
                String folder = Folder;
                // An empty folder path counts as a bad environment and is logged as such.
                if (folder == "")
                {
                    REXLogger.Set("Engine");
                    REXLogger.Log(REXErrors.ErrorCode.eENGINE_BAD_ENV, Environment.StackTrace);
                    return false;
                }

                String fullpath = folder + @"\settings.xml";
                // A missing settings.xml is logged with its full path and makes this folder's load
                // fail.
                if (!File.Exists(fullpath))
                {
                    REXLogger.Set("Engine");
                    REXLogger.Log(REXErrors.ErrorCode.ePREFS_LOAD_UNITS, fullpath + "\n" + Environment.StackTrace);
                    return false;
                }

                return LoadSettingsXML(fullpath);
            }
            catch (Exception ex)
            {
                REXLogger.Set("Engine");
                REXLogger.Log("Load settings xml data exception!", ex);
                return false;
            }
        }

        /// <summary>
        /// Null until LoadSettings has run, and null again after a culture change or a reload until
        /// the next LoadSettings.
        /// </summary>
        public REXSettings Settings
        {
            get
            {
                return REXEnvironment.SettingsRef;
            }
        }

        /// <summary>
        /// On x64 it tries three candidates in turn and returns the first that exists. First, the
        /// whole path lower-cased with "\program files (x86)\" changed to "\program files\". Then
        /// an x64 subfolder, for example C:\App\Foo.dll becomes C:\App\x64\Foo.dll. Then an x64
        /// suffix, C:\App\Foox64.dll. Otherwise the input comes back unchanged.
        /// </summary>
        public static String LocateModuleX86X64(String FullPath)
        {
            if (REXVersionControl.IsX64Architecture)
            {
                String fullPath64 = "";
                if (FullPath.ToLower().IndexOf(@"\program files (x86)\") >= 0)
                {
                    fullPath64 = FullPath.ToLower().Replace(@"\program files (x86)\", @"\program files\");
                    if (File.Exists(fullPath64))
                    {
                        return fullPath64;
                    }
                }

                fullPath64 = System.IO.Path.Combine(System.IO.Path.Combine(System.IO.Path.GetDirectoryName(FullPath), "x64"), System.IO.Path.GetFileName(FullPath));
                if (File.Exists(fullPath64))
                {
                    return fullPath64;
                }

                fullPath64 = System.IO.Path.Combine(System.IO.Path.GetDirectoryName(FullPath), System.IO.Path.GetFileNameWithoutExtension(FullPath) + "x64" + System.IO.Path.GetExtension(FullPath));
                if (File.Exists(fullPath64))
                {
                    return fullPath64;
                }
            }

            return FullPath;
        }

        private bool LoadProductXML(String FileName, ref REXProductData ProductData)
        {
            try
            {
                XmlDocument Document = new XmlDocument();
                // With no resolver, external DTDs and entities are not fetched while the file
                // loads.
                Document.XmlResolver = null;
                Document.Load(FileName);

                if (Document.HasChildNodes == true)
                {
                    // Only top-level nodes named REXProduct are parsed; the first one that fails
                    // to parse stops the load with false.
                    for (int i = 0; i < Document.ChildNodes.Count; i++)
                    {
                        if (Document.ChildNodes[i].Name == "REXProduct")
                        {
                            if (!ParseProductXMLNode(Document.ChildNodes[i], ref ProductData))
                            {
                                return false;
                            }
                        }
                    }
                }
            }
            catch (XmlException ex)
            {
                REXLogger.Set("Engine");
                REXLogger.Log(REXErrors.ErrorCode.eXML_PARSER_FATAL, ex);
                return false;
            }

            return true;
        }

        /// <summary>
        /// Checks the node against each tag it recognizes and then recurses into all children, so
        /// tags may appear at any depth under REXProduct. A later occurrence of a tag overwrites
        /// the earlier value.
        /// </summary>
        private bool ParseProductXMLNode(XmlNode Node, ref REXProductData ProductData)
        {
            try
            {
                if (REXXML.IsNode(Node, "Object"))
                {
                    // A Type attribute other than "Assembly" or "COM", or none at all, leaves the
                    // type at None.
                    ProductData.Object.Type = Autodesk.REX.Framework.REXProductObjectType.None;

                    XmlAttribute Attribute = Node.Attributes["Type"];
                    if (Attribute != null)
                    {
                        if (Attribute.Value == "Assembly")
                        {
                            ProductData.Object.Type = Autodesk.REX.Framework.REXProductObjectType.Assembly;
                        }
                        if (Attribute.Value == "COM")
                        {
                            ProductData.Object.Type = Autodesk.REX.Framework.REXProductObjectType.COM;
                        }
                    }

                    Attribute = Node.Attributes["Library"];
                    if (Attribute != null)
                    {
                        ProductData.Object.Library = Attribute.Value;
                    }

                    Attribute = Node.Attributes["Class"];
                    if (Attribute != null)
                    {
                        ProductData.Object.Class = Attribute.Value;
                    }
                }

                if (REXXML.IsNode(Node, "Icon"))
                {
                    XmlAttribute Attribute = Node.Attributes["Name"];
                    if (Attribute != null)
                    {
                        ProductData.Icon = Attribute.Value;
                    }
                }

                if (REXXML.IsNode(Node, "About"))
                {
                    XmlAttribute Attribute = Node.Attributes["Name"];
                    if (Attribute != null)
                    {
                        ProductData.About = Attribute.Value;
                    }
                }

                if (REXXML.IsNode(Node, "URL"))
                {
                    XmlAttribute Attribute = Node.Attributes["Name"];
                    if (Attribute != null)
                    {
                        ProductData.URL = Attribute.Value;
                    }
                }

                if (REXXML.IsNode(Node, "Information"))
                {
                    XmlAttribute Attribute = Node.Attributes["Library"];
                    if (Attribute != null)
                    {
                        ProductData.Information = Attribute.Value;
                    }
                }


                if (REXXML.IsNode(Node, "Data"))
                {
                    // The dictionary is created only when the first Data node turns up, so
                    // ProductData.Data stays null for products without any.
                    if (ProductData.Data == null)
                    {
                        ProductData.Data = new Dictionary<String, String>();
                    }

                    ProductData.Data.Set(REXXML.GetAttributeAsString(Node, "Name"),
                                            REXXML.GetAttributeAsString(Node, "Object"));
                }

                if (Node.HasChildNodes == true)
                {
                    for (int i = 0; i < Node.ChildNodes.Count; i++)
                    {
                        if (!ParseProductXMLNode(Node.ChildNodes[i], ref ProductData))
                        {
                            return false;
                        }
                    }
                }
            }
            catch (XmlException ex)
            {
                REXLogger.Set("Engine");
                REXLogger.Log(REXErrors.ErrorCode.eXML_PARSER_FATAL, ex);
                return false;
            }

            return true;
        }

        /// <summary>
        /// Walks ROXML, then settings, then languages and regionals, adding to the static
        /// SettingsRef as it goes.
        /// </summary>
        private bool LoadSettingsXML(String FullPath)
        {
            try
            {
                XmlDocument Document = new XmlDocument();
                Document.XmlResolver = null;
                Document.Load(FullPath);

                if (Document.HasChildNodes == true)
                {
                    for (int i = 0; i < Document.ChildNodes.Count; i++)
                    {
                        if (Document.ChildNodes[i].Name == "ROXML")
                        {
                            if (!ParseSettingsXMLROXML(Document.ChildNodes[i]))
                            {
                                return false;
                            }
                        }
                    }
                }
            }
            catch (XmlException ex)
            {
                REXLogger.Set("Engine");
                REXLogger.Log("Parse settings xml data exception!", ex);
                return false;
            }

            return true;
        }

        /// <summary>
        /// Only children named "settings" are handled; other nodes are skipped without error.
        /// </summary>
        private bool ParseSettingsXMLROXML(XmlNode Node)
        {
            if (Node.HasChildNodes == true)
            {
                for (int i = 0; i < Node.ChildNodes.Count; i++)
                {
                    if (Node.ChildNodes[i].Name == "settings")
                    {
                        if (!ParseSettingsXMLSettings(Node.ChildNodes[i]))
                        {
                            return false;
                        }
                    }
                }
            }

            return true;
        }

        private bool ParseSettingsXMLSettings(XmlNode Node)
        {
            if (Node.HasChildNodes == true)
            {
                for (int i = 0; i < Node.ChildNodes.Count; i++)
                {
                    if (Node.ChildNodes[i].Name == "languages")
                    {
                        // Semicolon-separated; "en-US;fr-FR" adds two entries. A trailing ";" adds
                        // an empty string as well, and entries from both settings files build up
                        // in the same list.
                        String languagelist = REXXML.GetAttributeAsString(Node.ChildNodes[i], "list");
                        if (languagelist != null)
                        {
                            if (languagelist != "")
                            {
                                string[] languagetokens = languagelist.Split(';');
                                foreach (string languagetoken in languagetokens)
                                {
                                    REXEnvironment.SettingsRef.Languages.Add(languagetoken);
                                }
                            }
                        }
                    }
                    if (Node.ChildNodes[i].Name == "regionals")
                    {
                        if (!ParseSettingsRegionals(Node.ChildNodes[i]))
                        {
                            return false;
                        }
                    }
                }
            }

            return true;
        }

        /// <summary>
        /// Each "regional" child becomes one REXRegional appended to the shared settings; other
        /// child nodes are ignored and the method always returns true.
        /// </summary>
        private bool ParseSettingsRegionals(XmlNode Node)
        {
            if (Node.HasChildNodes == true)
            {
                for (int i = 0; i < Node.ChildNodes.Count; i++)
                {
                    if (Node.ChildNodes[i].Name == "regional")
                    {
                        REXRegional reg = new REXRegional();
                        reg.Country = REXXML.GetAttributeAsString(Node.ChildNodes[i], "country");
                        reg.Language = REXXML.GetAttributeAsString(Node.ChildNodes[i], "language");
                        reg.Name = REXXML.GetAttributeAsString(Node.ChildNodes[i], "name");
                        reg.CountryCode = REXXML.GetAttributeAsInteger(Node.ChildNodes[i], "countrycode");
                        reg.LCID = REXXML.GetAttributeAsInteger(Node.ChildNodes[i], "LCID");
                        reg.Supported = REXXML.GetAttributeAsBool(Node.ChildNodes[i], "supported");
                        REXEnvironment.SettingsRef.Regionals.Add(reg);
                    }
                }
            }

            return true;
        }

        #region ENGINE_INTERNAL

        /// <summary>
        /// These private wrappers only hand the request to the registry store.
        /// </summary>
        private RegistryKey GetEngineKey()
        {
            return Reg.GetEngineKey();
        }

        private RegistryKey GetEngineKey(bool Version)
        {
            return Reg.GetEngineKey(Version);
        }

        private RegistryKey GetEngineUserKey()
        {
            return Reg.GetEngineUserKey();
        }

        private RegistryKey GetEngineUserKey(bool Version, bool Create)
        {
            return Reg.GetEngineUserKey(Version, Create);
        }

        #endregion

        /// <summary>
        /// Static, so it keeps registrations for the whole process, across every REXEnvironment
        /// instance.
        /// </summary>
        private static List<String> InternalModuleNames = new List<String>();
    }

    /// <summary>
    /// Pairs an event type with an optional object that lets callbacks tell senders apart.
    /// </summary>
    public class REXEvent
    {

        /// <summary>
        /// EventObject by default is null, you need to assign EventObject
        /// yourself with (eventObject).
        /// </summary>
        public REXEvent(REXEventType eventType) : this(eventType, null)
        {
        }

        /// <summary>
        /// Both values stay settable after construction through the public properties.
        /// </summary>
        public REXEvent(REXEventType eventType, object eventObject)
        {
            Event = eventType;
            EventObject = eventObject;
        }

        /// <summary>
        /// Object sent with the event; allows registered callback to clearly
        /// distinct sender.
        /// </summary>
        public object EventObject { get; set; }

        /// <summary>
        /// Defines event enum type.
        /// </summary>
        public REXEventType Event { get; set; }
    }
}
