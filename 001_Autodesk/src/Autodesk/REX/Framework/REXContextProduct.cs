/*
 * Holds what a product interface exposes: its interface type, four string-keyed dictionaries for
 * objects, text data, resources and references, and a version with a name. The copy constructor
 * gives the copy its own four dictionaries and its own Version. Later key changes on either
 * instance therefore stay out of the other, though object values are still shared.
 */
using System;
using System.Collections.Generic;

namespace Autodesk.REX.Framework
{
    public class REXContextProduct
    {
        private REXInterfaceType type;
        public REXInterfaceType Type
        {
            get { return type; }
            set { type = value; }
        }

        private Dictionary<string, object> objects;
        public Dictionary<string, object> Objects
        {
            get { return objects; }
            set { objects = value; }
        }

        private Dictionary<string, string> data;
        public Dictionary<string, string> Data
        {
            get { return data; }
            set { data = value; }
        }

        private Dictionary<string, object> resources;
        public Dictionary<string, object> Resources
        {
            get { return resources; }
            set { resources = value; }
        }

        private Dictionary<string, object> references;
        public Dictionary<string, object> References
        {
            get { return references; }
            set { references = value; }
        }

        private Version version;
        public Version Version
        {
            get { return version; }
            set { version = value; }
        }

        private string versionName;
        public string VersionName
        {
            get { return versionName; }
            set { versionName = value; }
        }

        /// <summary>
        /// All four dictionaries start null here; each must be set before this instance is copied,
        /// because the copy constructor builds new dictionaries from them.
        /// </summary>
        public REXContextProduct()
        {
        }

        public REXContextProduct(REXContextProduct contextProduct)
        {
            Type = contextProduct.Type;
            References = new Dictionary<string, object>(contextProduct.References);
            Objects = new Dictionary<string, object>(contextProduct.Objects);
            // Data holds only strings, so this copy is fully independent; the object-valued
            // dictionaries around it still share their value objects.
            Data = new Dictionary<string, string>(contextProduct.Data);
            Resources = new Dictionary<string, object>(contextProduct.Resources);
            if (contextProduct.Version != null)
                Version = (Version)contextProduct.Version.Clone();
            else
                Version = null;
            VersionName = contextProduct.VersionName;
        }
    }
}
