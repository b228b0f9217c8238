// Stand-in for Autodesk.Common.AResourcesControl.Manager (an outside assembly that cannot be had
// here): maps the framework's language ids to culture names and back. Id 1 is "en-US", as the
// framework's defaults pair them; an unknown id or culture falls back to that pair.
using System;
using System.Globalization;

namespace Autodesk.Common.AResourcesControl
{
    public static class Manager
    {
        private static readonly string[] Cultures =
        {
            "en-US", "fr-FR", "de-DE", "it-IT", "es-ES", "pl-PL", "ru-RU", "cs-CZ",
            "ja-JP", "ko-KR", "zh-CN", "zh-TW", "pt-BR", "hu-HU", "nl-NL", "sv-SE",
        };

        public static string GetCultureInfoName(long Language)
        {
            return (Language >= 1 && Language <= Cultures.Length) ? Cultures[Language - 1] : Cultures[0];
        }

        public static int GetLanguage(string CultureName)
        {
            int exact = Array.FindIndex(Cultures, c => string.Equals(c, CultureName, StringComparison.OrdinalIgnoreCase));
            if (exact >= 0)
                return exact + 1;
            // A culture of a listed language but another region (fr-CA) takes that language's id.
            string lang = string.IsNullOrEmpty(CultureName) ? "" : CultureName.Split('-')[0];
            int neutral = Array.FindIndex(Cultures, c => c.StartsWith(lang + "-", StringComparison.OrdinalIgnoreCase));
            return neutral >= 0 ? neutral + 1 : 1;
        }
    }
}
