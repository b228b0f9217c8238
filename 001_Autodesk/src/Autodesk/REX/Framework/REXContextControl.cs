/*
 * Carries the settings a control starts with, plus a string-keyed reference bag, as plain
 * properties that store whatever is assigned without checks or conversion. The copy constructor
 * hands a context on as a new instance. That copy shares the same parent and reference value
 * objects but gets its own References dictionary, so keys added or removed on one side stay out of
 * the other.
 */
using System.Collections.Generic;

namespace Autodesk.REX.Framework
{
    public class REXContextControl
    {
        private string engineVersion;
        public string EngineVersion
        {
            get { return engineVersion; }
            set { engineVersion = value; }
        }

        /// <summary>
        /// Typed as object, so any owner can be stored here; the copy constructor passes on this
        /// same instance rather than duplicating it.
        /// </summary>
        private object parent;
        public object Parent
        {
            get { return parent; }
            set { parent = value; }
        }

        private REXUnitsSystemType unitsSystem;
        public REXUnitsSystemType UnitsSystem
        {
            get { return unitsSystem; }
            set { unitsSystem = value; }
        }

        private REXMode mode;
        public REXMode Mode
        {
            get { return mode; }
            set { mode = value; }
        }

        private REXControlMode controlMode;
        public REXControlMode ControlMode
        {
            get { return controlMode; }
            set { controlMode = value; }
        }

        private Dictionary<string, object> references;
        public Dictionary<string, object> References
        {
            get { return references; }
            set { references = value; }
        }

        private int language;
        public int Language
        {
            get { return language; }
            set { language = value; }
        }

        private string cultureInfoName;
        public string CultureInfoName
        {
            get { return cultureInfoName; }
            set { cultureInfoName = value; }
        }

        private REXPresentationTechnologyType presentationTechnology;
        public REXPresentationTechnologyType PresentationTechnology
        {
            get { return presentationTechnology; }
            set { presentationTechnology = value; }
        }

        /// <summary>
        /// Leaves References null and every other property at its default, so References must be
        /// assigned before this instance is given to the copy constructor.
        /// </summary>
        public REXContextControl()
        {
        }

        public REXContextControl(REXContextControl contextControl)
        {
            EngineVersion = contextControl.EngineVersion;
            Parent = contextControl.Parent;
            Language = contextControl.Language;
            CultureInfoName = contextControl.CultureInfoName;
            UnitsSystem = contextControl.UnitsSystem;
            Mode = contextControl.Mode;
            ControlMode = contextControl.ControlMode;
            PresentationTechnology = contextControl.PresentationTechnology;
            // Builds a new dictionary with the same keys and value objects, so the key sets of
            // copy and source can diverge while the values stay shared; a null References on the
            // source makes the Dictionary constructor throw ArgumentNullException.
            References = new Dictionary<string, object>(contextControl.References);
        }
    }
}
