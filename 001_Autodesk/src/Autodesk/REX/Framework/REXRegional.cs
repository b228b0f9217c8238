/*
 * Describes one regional entry through plain properties: name, country and language strings, two
 * numeric codes stored as long, and a support flag.
 */
namespace Autodesk.REX.Framework
{
    public class REXRegional
    {
        private string name;
        public string Name
        {
            get { return name; }
            set { name = value; }
        }

        private string country;
        public string Country
        {
            get { return country; }
            set { country = value; }
        }

        private string language;
        public string Language
        {
            get { return language; }
            set { language = value; }
        }

        private long countryCode;
        public long CountryCode
        {
            get { return countryCode; }
            set { countryCode = value; }
        }

        /// <summary>
        /// Stored as long, like CountryCode, and starts at 0 until set.
        /// </summary>
        private long lCID;
        public long LCID
        {
            get { return lCID; }
            set { lCID = value; }
        }

        /// <summary>
        /// Defaults to false, so a freshly created entry reads as not supported until this is set.
        /// </summary>
        private bool supported;
        public bool Supported
        {
            get { return supported; }
            set { supported = value; }
        }
    }
}
