/*
 * Describes an extension by name and description and carries its result value and a string-keyed
 * reference bag. The copy constructor duplicates these, so a caller can change the copy's
 * references without touching the source's key set.
 */
using System.Collections.Generic;


namespace Autodesk.REX.Framework
{
    public class REXContextExtension
    {
        private string name;
        public string Name
        {
            get { return name; }
            set { name = value; }
        }

        private string description;
        public string Description
        {
            get { return description; }
            set { description = value; }
        }

        private REXResultType result;
        public REXResultType Result
        {
            get { return result; }
            set { result = value; }
        }

        private Dictionary<string, object> references;
        public Dictionary<string, object> References
        {
            get { return references; }
            set { references = value; }
        }

        public REXContextExtension()
        {
        }

        public REXContextExtension(REXContextExtension contextExtension)
        {
            Name = contextExtension.Name;
            Description = contextExtension.Description;
            Result = contextExtension.Result;
            // Same shallow dictionary copy as the other context types; the source must have
            // non-null References.
            References = new Dictionary<string, object>(contextExtension.References);
        }
    }
}
