// Stands in for the host's API (Autodesk.Revit.ApplicationServices): the application's version, language,
// library paths and shared parameter file, as the host's side gives them.
using System.Collections.Generic;
using Autodesk.Revit.DB;

namespace Autodesk.Revit.ApplicationServices
{
    public enum LanguageType { English_USA, Chinese_Simplified }

    public partial class Application
    {
        private readonly Dictionary<string, string> libraryPaths = new Dictionary<string, string>();

        public Application(string versionNumber, string versionName, string versionBuild, LanguageType language)
        {
            VersionNumber = versionNumber;
            VersionName = versionName;
            VersionBuild = versionBuild;
            Language = language;
            Create = new Creation.Application();
        }

        public Creation.Application Create { get; private set; }
        public LanguageType Language { get; private set; }
        public string SharedParametersFilename { get; set; }
        public string VersionBuild { get; private set; }
        public string VersionName { get; private set; }
        public string VersionNumber { get; private set; }

        // The host's side adds library folders by name.
        public IDictionary<string, string> GetLibraryPaths() { return new Dictionary<string, string>(libraryPaths); }
        public void SetLibraryPaths(IDictionary<string, string> paths)
        {
            libraryPaths.Clear();
            foreach (var p in paths) libraryPaths[p.Key] = p.Value;
        }

        public DefinitionFile OpenSharedParameterFile() { return DefinitionFile.Open(SharedParametersFilename); }
    }
}
