/*
 * Holds one product's configuration entries as public string fields, with no checks on set.
 */
using System;

namespace Autodesk.REX.Framework
{
    public class REXConfigurationProduct
    {
        public string Name;
        public string Version;
        public string Versions;
        public string Connection;
        public string Platform;
        public string ProgId;
    }
}
