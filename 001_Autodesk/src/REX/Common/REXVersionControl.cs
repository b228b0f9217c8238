using System;
using Microsoft.Win32;

namespace REX.Common
{
    /// <summary>
    /// The version this build is dedicated to and the products configured for it in the registry
    /// (HKLM SOFTWARE\Autodesk\Extensions\&lt;version&gt;\Products\&lt;product&gt;).
    /// </summary>
    internal static class REXVersionControl
    {
        public static String ENG_DedicatedVersionName
        {
            get { return typeof(REXVersionControl).Assembly.GetName().Version.Major.ToString(); }
        }

        /// <summary>
        /// Data of the dedicated version is read as is by this version.
        /// </summary>
        public static String ENG_DedicatedCompatibileVersionName
        {
            get { return ENG_DedicatedVersionName; }
        }

        public static String REX_RCadConnection
        {
            get
            {
                Autodesk.REX.Framework.REXConfigurationProduct Prod = GetConfigurationProduct(Autodesk.REX.Framework.REXInterfaceType.RCAD);
                return Prod == null ? "" : Prod.Connection;
            }
        }

        public static bool IsX64Architecture
        {
            get { return Environment.Is64BitProcess; }
        }

        /// <summary>
        /// Null when the product has no key for the dedicated version.
        /// </summary>
        public static Autodesk.REX.Framework.REXConfigurationProduct GetConfigurationProduct(Autodesk.REX.Framework.REXInterfaceType Type)
        {
            string name = Autodesk.REX.Framework.REXEnvironment.MapTypeForName(Type);
            string path = REXConst.ENG_RegKey + "\\" + REXConst.ENG_RegKeyREX + "\\" + ENG_DedicatedVersionName + "\\" +
                          REXConst.ENG_RegKeyValProducts + "\\" + name;
            using (RegistryKey key = Registry.LocalMachine.OpenSubKey(path))
            {
                if (key == null)
                    return null;
                Autodesk.REX.Framework.REXConfigurationProduct Prod = new Autodesk.REX.Framework.REXConfigurationProduct();
                Prod.Name = name;
                Prod.Version = key.GetValue("Version") as string;
                Prod.Versions = key.GetValue("Versions") as string;
                Prod.Connection = key.GetValue("Connection") as string;
                Prod.Platform = key.GetValue("Platform") as string;
                Prod.ProgId = key.GetValue("ProgId") as string;
                return Prod;
            }
        }
    }
}
