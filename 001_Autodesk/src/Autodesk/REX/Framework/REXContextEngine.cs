/*
 * Bundles the engine-side service interfaces and a string-keyed reference bag so they travel as
 * one object. Copying shares each service instance with the source and gives the copy its own
 * References dictionary.
 */
using System.Collections.Generic;

namespace Autodesk.REX.Framework
{
    public class REXContextEngine
    {
        private IREXPreferences preferences;
        public IREXPreferences Preferences
        {
            get { return preferences; }
            set { preferences = value; }
        }

        private IREXUnits units;
        public IREXUnits Units
        {
            get { return units; }
            set { units = value; }
        }

        private IREXSystem system;
        public IREXSystem System
        {
            get { return system; }
            set { system = value; }
        }

        private IREXManager manager;
        public IREXManager Manager
        {
            get { return manager; }
            set { manager = value; }
        }

        private Dictionary<string, object> references;
        public Dictionary<string, object> References
        {
            get { return references; }
            set { references = value; }
        }

        /// <summary>
        /// References stays null here, so it must be set before this object is copied.
        /// </summary>
        public REXContextEngine()
        {
        }

        public REXContextEngine(REXContextEngine contextEngine)
        {
            Preferences = contextEngine.Preferences;
            Units = contextEngine.Units;
            System = contextEngine.System;
            Manager = contextEngine.Manager;
            // Only References becomes a new dictionary: keys can diverge afterwards, values remain
            // shared objects, and a null source References throws ArgumentNullException.
            References = new Dictionary<string, object>(contextEngine.References);
        }
    }
}
