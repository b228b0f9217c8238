/*
 * Holds language names and regional entries in lists that start empty, so callers can add to them
 * without a null check unless a setter has replaced a list.
 */
using System.Collections.Generic;

namespace Autodesk.REX.Framework
{
    public class REXSettings
    {
        private List<string> languages = new List<string>();
        public List<string> Languages
        {
            get { return languages; }
            set { languages = value; }
        }

        private List<REXRegional> regionals = new List<REXRegional>();
        public List<REXRegional> Regionals
        {
            get { return regionals; }
            set { regionals = value; }
        }
    }
}
