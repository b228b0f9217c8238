/*
 * Resolves the engine's settings and folders from the registry in layers: first a value set on
 * this instance for the run, then the user's key under HKCU, then the machine key under HKLM, and
 * fixed defaults last. EngineVersion, Language and CultureInfo go through these layers on each
 * get. The Set methods write the user key and also pin the run value. Folder lookups start from
 * the engine, product or module root, which ends with a separator, and pass it to SubPath, which
 * appends the folder for a RegPathType. Keys are disposed where they are opened, except those
 * returned to callers, who then own them.
 */
using System;
using System.Collections.Generic;
using System.IO;
using Microsoft.Win32;

using REX.Common;

namespace Autodesk.REX.Framework
{
    /// <summary>
    /// The engine's registration, as the installer writes it:
    /// HKLM SOFTWARE\Autodesk\Extensions\&lt;version&gt; holds Version, VersionName, Language and
    /// CultureInfo, with subkeys Directories (Root, Engine, Framework, Documents), Modules
    /// (name = folder) and Products\&lt;name&gt; (Root = folder). The same key under HKCU holds the
    /// user's Language, CultureInfo, Documents, data and UserModules (name = folder).
    /// Engine and module paths end with a separator; the other folders do not.
    /// </summary>
    internal class REXRegistry
    {
        /// <summary>
        /// Where SubPath has no dedicated constant for a member, the member's name becomes the
        /// folder name: Data resolves to Root + "Data". GetUserLocationModules also appends
        /// External by name.
        /// </summary>
        public enum RegPathType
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
        /// Platform separator. WithSep also accepts a trailing backslash, so folders stored either
        /// way do not get a second separator.
        /// </summary>
        private static readonly string Sep = Path.DirectorySeparatorChar.ToString();
        /// <summary>
        /// Run-only overrides. Null, "" or -1 mean unset, and the getters then fall back to the
        /// registry.
        /// </summary>
        private string engineVersion;
        private int language = -1;
        private string cultureInfo;

        public REXRegistry(string DedicatedVersionName)
        {
            this.DedicatedVersionName = DedicatedVersionName;
            // These start at the same unset markers the getters use, -1 and "".
            OldLanguage = -1;
            OldCultureInfo = "";
        }

        public string DedicatedVersionName { get; private set; }
        public string ProductName { get; set; }
        public int OldLanguage { get; set; }
        public string OldCultureInfo { get; set; }

        /// <summary>
        /// The version set for this run, else the registered one, else the dedicated version name.
        /// </summary>
        public string EngineVersion
        {
            get
            {
                // An empty string counts as unset, so setting EngineVersion to "" brings back the
                // registry lookup.
                if (!string.IsNullOrEmpty(engineVersion))
                    return engineVersion;
                // Read from the machine key named by DedicatedVersionName, so that name chooses
                // the key while the Version value inside it may differ. A value that is not a
                // string counts as absent.
                string registered = MachineValue(null, REXConst.ENG_RegKeyVersion) as string;
                return string.IsNullOrEmpty(registered) ? DedicatedVersionName : registered;
            }
            set { engineVersion = value; }
        }

        /// <summary>
        /// The language set for this run, else the user's, else the machine's, else -1.
        /// </summary>
        public int Language
        {
            get
            {
                // Only -1 means unset; any other id set for the run, including 0, wins over the
                // registry.
                if (language != -1)
                    return language;
                object stored = StoredValue(REXConst.ENG_RegKeyValLang);
                // Convert.ToInt32 accepts the DWord written by SetLanguage as well as a numeric
                // string value.
                return stored == null ? -1 : Convert.ToInt32(stored);
            }
            set { language = value; }
        }

        /// <summary>
        /// The culture set for this run, else the user's, else the machine's, else "".
        /// </summary>
        public string CultureInfo
        {
            get
            {
                if (!string.IsNullOrEmpty(cultureInfo))
                    return cultureInfo;
                object stored = StoredValue(REXConst.ENG_RegKeyCultureInfo);
                return stored == null ? "" : stored.ToString();
            }
            set { cultureInfo = value; }
        }

        public string GetEngineVersion()
        {
            return EngineVersion;
        }

        public int GetLanguage()
        {
            return Language;
        }

        public void SetLanguage(int Lang)
        {
            // Create is true, so the user key is made if it is missing. The value is stored as a
            // DWord and the run value is set too, so the getter returns Lang without reading the
            // registry.
            using (RegistryKey key = GetEngineUserKey(true, true))
                key.SetValue(REXConst.ENG_RegKeyValLang, Lang, RegistryValueKind.DWord);
            Language = Lang;
        }

        public string GetCultureInfo()
        {
            return CultureInfo;
        }

        /// <summary>
        /// ForLanguage gives the culture of the language id instead of the culture setting.
        /// </summary>
        public string GetCultureInfo(bool ForLanguage)
        {
            // Maps the language id through the resources manager. When Language is -1 the culture
            // setting is used instead, which may be "".
            if (ForLanguage && Language != -1)
                return Autodesk.Common.AResourcesControl.Manager.GetCultureInfoName(Language);
            return CultureInfo;
        }

        public void SetCultureInfo(string CultureInfo)
        {
            using (RegistryKey key = GetEngineUserKey(true, true))
                key.SetValue(REXConst.ENG_RegKeyCultureInfo, CultureInfo);
            this.CultureInfo = CultureInfo;
        }

        /// <summary>
        /// The culture whose resources folder the engine has, else the default culture.
        /// </summary>
        public string GetResourcesName()
        {
            // Example: culture "fr-FR" is kept only if <engine>Resources\fr-FR exists. With no
            // culture set and language 2, the culture name of language 2 is tried instead.
            // Otherwise, or with no engine registered, the default culture constant is returned.
            string name = CultureInfo;
            if (name == "" && Language != -1)
                name = Autodesk.Common.AResourcesControl.Manager.GetCultureInfoName(Language);
            string engine = EnginePath();
            // EnginePath ends with a separator, so "Resources" is appended directly.
            if (name == "" || engine == "" || !Directory.Exists(engine + "Resources" + Sep + name))
                name = REXConst.ENG_ResDefaultCulture;
            return name;
        }

        public string GetVersionName()
        {
            object name = MachineValue(null, REXConst.ENG_RegKeyVersionName);
            return name == null ? "" : name.ToString();
        }

        public string GetDocumentsPath()
        {
            // Opened without Create, so a missing user key gives null. Then the machine's
            // Directories value is used, and after it the user's Documents folder.
            using (RegistryKey key = GetEngineUserKey(true, false))
            {
                object user = key == null ? null : key.GetValue(REXConst.ENG_RegKeyValDoc);
                if (user != null)
                    return user.ToString();
            }
            object machine = MachineValue(REXConst.ENG_RegKeyValDir, REXConst.ENG_RegKeyValDoc);
            return machine != null ? machine.ToString() : Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments);
        }

        public void SetDocumentsPath(string Location)
        {
            // Writes only the user key; the machine value remains the fallback for other users.
            using (RegistryKey key = GetEngineUserKey(true, true))
                key.SetValue(REXConst.ENG_RegKeyValDoc, Location);
        }

        public string GetUserLocationModules(bool External)
        {
            // Lives under the roaming application data folder, with one level per engine version.
            // External adds a level named after the enum member, giving ...\<version>\External.
            // The folder is created on every call, which does nothing if it exists, so callers
            // always get a folder that exists.
            string path = Location(Environment.SpecialFolder.ApplicationData, REXConst.ENG_UserLocationModules) + Sep + EngineVersion;
            if (External)
                path += Sep + RegPathType.External;
            Directory.CreateDirectory(path);
            return path;
        }

        public string GetUserLocation(bool Version, bool Resources)
        {
            // Version adds a per-version level and Resources then adds a culture level from
            // GetResourcesName, in that order.
            string path = Location(Environment.SpecialFolder.ApplicationData, REXConst.ENG_UserLocationBase);
            if (Version)
                path += Sep + EngineVersion;
            if (Resources)
                path += Sep + GetResourcesName();
            Directory.CreateDirectory(path);
            return path;
        }

        public string GetPath(RegPathType Type)
        {
            string engine = EnginePath();
            // Without a registered engine folder no path is built at all, not even for Framework.
            if (engine == "")
                return "";
            // Framework can be registered separately under Directories. When it is not, it falls
            // back to Root + "Framework" like the other types.
            if (Type == RegPathType.Framework)
            {
                object framework = MachineValue(REXConst.ENG_RegKeyValDir, REXConst.ENG_RegKeyValFramework);
                if (framework != null)
                    return WithSep(framework.ToString());
            }
            return SubPath(engine, Type);
        }

        /// <summary>
        /// A folder of the product registered as ContextName; "" when it is not registered.
        /// </summary>
        public string GetPath(RegPathType Type, string ContextName)
        {
            // A null or empty name means the engine itself.
            if (string.IsNullOrEmpty(ContextName))
                return GetPath(Type);
            using (RegistryKey engine = GetEngineKey(true))
            using (RegistryKey product = engine == null ? null : engine.OpenSubKey(REXConst.ENG_RegKeyValProducts + "\\" + ContextName))
            {
                // Only products that have their own key under Products are resolved.
                if (product == null)
                    return "";
                object root = product.GetValue(REXConst.ENG_RegKeyValRoot);
                // Without a Root value the product is expected under the engine's Products folder,
                // as <engine>Products\<name>.
                string folder = root != null ? root.ToString() : GetPath(RegPathType.Products) + Sep + ContextName;
                return SubPath(WithSep(folder), Type);
            }
        }

        /// <summary>
        /// The module's folder as the installer registered it, else as the user registered it,
        /// else under the engine's Modules folder.
        /// </summary>
        public string GetModulePath(RegPathType Type, string ModuleName)
        {
            // The installer's Modules subkey maps a module name to its folder, and its entries
            // take precedence over the user's.
            object folder = MachineValue(REXConst.ENG_RegKeyValMod, ModuleName);
            if (folder == null)
            {
                using (RegistryKey user = UserModulesKey(false))
                    folder = user == null ? null : user.GetValue(ModuleName);
            }
            if (folder == null)
            {
                string modules = GetPath(RegPathType.Modules);
                if (modules == "")
                    return "";
                // Default location: the engine's Modules folder plus the module name, the same
                // layout FindREXModules scans for.
                folder = modules + Sep + ModuleName;
            }
            return SubPath(WithSep(folder.ToString()), Type);
        }

        public string GetUserModulePath(RegPathType Type, string ModuleName)
        {
            // The per-version user modules folder is created by GetUserLocationModules, but the
            // module's own folder below it is not.
            return SubPath(GetUserLocationModules(false) + Sep + ModuleName + Sep, Type);
        }

        public void RegisterModulePath(string ModuleName, string Path)
        {
            // Creates the user key and its UserModules subkey as needed. An existing entry of the
            // same name is overwritten.
            using (RegistryKey user = UserModulesKey(true))
                user.SetValue(ModuleName, Path);
        }

        public string[] GetUserModulesPaths()
        {
            List<string> paths = new List<string>();
            using (RegistryKey user = UserModulesKey(false))
            {
                // Each value is converted with ToString. A missing key gives an empty array.
                if (user != null)
                    foreach (string name in user.GetValueNames())
                        paths.Add(user.GetValue(name).ToString());
            }
            return paths.ToArray();
        }

        /// <summary>
        /// Modules registered by the installer, then those the user registered under other names.
        /// </summary>
        public Dictionary<string, string> GetAllModulesList()
        {
            Dictionary<string, string> modules = new Dictionary<string, string>();
            using (RegistryKey engine = GetEngineKey(true))
            using (RegistryKey machine = engine == null ? null : engine.OpenSubKey(REXConst.ENG_RegKeyValMod))
            {
                if (machine != null)
                    foreach (string name in machine.GetValueNames())
                        modules[name] = machine.GetValue(name).ToString();
            }
            using (RegistryKey user = UserModulesKey(false))
            {
                if (user != null)
                    foreach (string name in user.GetValueNames())
                        if (!modules.ContainsKey(name))
                            modules[name] = user.GetValue(name).ToString();
            }
            return modules;
        }

        /// <summary>
        /// The module folders under Path: each subfolder holding an assembly of its own name.
        /// </summary>
        public Dictionary<string, string> FindREXModules(string Path)
        {
            Dictionary<string, string> modules = new Dictionary<string, string>();
            if (!Directory.Exists(Path))
                return modules;
            // Only direct subfolders are checked, and an empty dictionary comes back when Path
            // does not exist.
            foreach (string folder in Directory.GetDirectories(Path))
            {
                string name = System.IO.Path.GetFileName(folder);
                // Example: a folder named Sample counts only if it holds Sample.dll, and it is
                // mapped to its path with a trailing separator.
                if (File.Exists(System.IO.Path.Combine(folder, name + ".dll")))
                    modules[name] = WithSep(folder);
            }
            return modules;
        }

        public RegistryKey GetEngineKey()
        {
            return GetEngineKey(true);
        }

        /// <summary>
        /// The machine key of all versions, or with Version of this one; null when not installed.
        /// </summary>
        public RegistryKey GetEngineKey(bool Version)
        {
            // With Version false, the parent key that holds every installed version is opened.
            string sub = REXConst.ENG_RegKeyREX + (Version ? "\\" + DedicatedVersionName : "");
            RegistryKey key = Registry.LocalMachine.OpenSubKey(REXConst.ENG_RegKey + "\\" + sub);
            // The first base path is tried before the alternate 64-bit one. The caller disposes
            // the returned key, which is null when neither exists.
            return key ?? Registry.LocalMachine.OpenSubKey(REXConst.ENG_RegKey64 + "\\" + sub);
        }

        public RegistryKey GetEngineUserKey()
        {
            return GetEngineUserKey(true, false);
        }

        /// <summary>
        /// The user's key, writable; Create makes it when missing, else null is returned for it.
        /// </summary>
        public RegistryKey GetEngineUserKey(bool Version, bool Create)
        {
            string path = REXConst.ENG_RegKey + "\\" + REXConst.ENG_RegKeyREX + (Version ? "\\" + DedicatedVersionName : "");
            // CreateSubKey creates the key if needed and opens it for writing. OpenSubKey with
            // true opens it writable but returns null when it is absent.
            return Create ? Registry.CurrentUser.CreateSubKey(path) : Registry.CurrentUser.OpenSubKey(path, true);
        }

        private RegistryKey UserModulesKey(bool Create)
        {
            // The parent user key is disposed on return. The subkey opened from it has its own
            // handle, stays usable and belongs to the caller.
            using (RegistryKey user = GetEngineUserKey(true, Create))
            {
                if (user == null)
                    return null;
                return Create ? user.CreateSubKey(REXConst.ENG_RegKeyValUserMod) : user.OpenSubKey(REXConst.ENG_RegKeyValUserMod, true);
            }
        }

        private object MachineValue(string SubKey, string Name)
        {
            using (RegistryKey engine = GetEngineKey(true))
            {
                if (engine == null)
                    return null;
                // A null SubKey reads from the version key itself.
                if (SubKey == null)
                    return engine.GetValue(Name);
                using (RegistryKey sub = engine.OpenSubKey(SubKey))
                    return sub == null ? null : sub.GetValue(Name);
            }
        }

        private object StoredValue(string Name)
        {
            using (RegistryKey user = GetEngineUserKey(true, false))
            {
                object value = user == null ? null : user.GetValue(Name);
                // The user's value wins. The machine's value of the same name is the fallback, so
                // an installer default applies until the user stores one.
                return value ?? MachineValue(null, Name);
            }
        }

        private string EnginePath()
        {
            // The Directories value named ENG_RegKeyVal is preferred, and Root is the second
            // choice.
            object engine = MachineValue(REXConst.ENG_RegKeyValDir, REXConst.ENG_RegKeyVal) ??
                            MachineValue(REXConst.ENG_RegKeyValDir, REXConst.ENG_RegKeyValRoot);
            return engine == null ? "" : WithSep(engine.ToString());
        }

        private string SubPath(string Root, RegPathType Type)
        {
            switch (Type)
            {
                case RegPathType.Engine: return Root;
                // Resources are per culture: Root + "Resources" + separator + GetResourcesName().
                case RegPathType.Resources: return Root + Type + Sep + GetResourcesName();
                case RegPathType.Configuration: return Root + REXConst.ENG_LocConfiguration;
                case RegPathType.AssemblyCache: return Root + REXConst.ENG_LocAssemblyCache;
                case RegPathType.Components: return Root + REXConst.ENG_LocComponents;
                case RegPathType.Interop: return Root + REXConst.ENG_LocInterop;
                case RegPathType.Foundation: return Root + REXConst.ENG_LocFoundation;
                case RegPathType.Modules: return Root + REXConst.ENG_RegKeyValMod;
                case RegPathType.Products: return Root + REXConst.ENG_RegKeyValProducts;
                // Other types append the enum name with no trailing separator, so SDKSources gives
                // Root + "SDKSources".
                default: return Root + Type;
            }
        }

        private static string Location(Environment.SpecialFolder Folder, string Name)
        {
            // Backslashes in the constant are mapped to the platform separator, so a nested
            // relative name still forms one path.
            return Environment.GetFolderPath(Folder) + Sep + Name.Replace('\\', Path.DirectorySeparatorChar);
        }

        private static string WithSep(string Folder)
        {
            // Both separators are checked, so a folder read from the registry with a trailing
            // backslash gets nothing added.
            return Folder.EndsWith(Sep) || Folder.EndsWith("\\") ? Folder : Folder + Sep;
        }
    }
}
