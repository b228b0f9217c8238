using System;
using System.Reflection;

namespace Autodesk.REX.Framework
{
    /// <summary>
    /// Creates classes from assemblies loaded by path.
    /// </summary>
    public static class REXApplicationCaller
    {
        /// <summary>
        /// Loads the assembly at AssemblyPath and creates ClassName with its public parameterless
        /// constructor; null when either cannot be had.
        /// </summary>
        public static object CreateAssemblyClass(string AssemblyPath, string ClassName)
        {
            try
            {
                return Assembly.LoadFrom(AssemblyPath).CreateInstance(ClassName);
            }
            catch (Exception ex)
            {
                REXLogger.Log(AssemblyPath + " / " + ClassName, ex);
                return null;
            }
        }
    }

    /// <summary>
    /// One extension loaded from its module assembly.
    /// </summary>
    public class REXApplicationInstance
    {
        public object Application { get; private set; }

        public bool LoadExtension(string AssemblyPath, string ClassName)
        {
            Application = REXApplicationCaller.CreateAssemblyClass(AssemblyPath, ClassName);
            return Application != null;
        }
    }
}
