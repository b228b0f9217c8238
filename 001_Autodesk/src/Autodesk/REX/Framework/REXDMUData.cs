/*
 * A global flag plus string-keyed per-module flags; Modules starts null.
 */
using System.Collections.Generic;

namespace Autodesk.REX.Framework
{
    public class REXDMUData
    {
        public bool Global;
        public Dictionary<string, bool> Modules;
    }
}
