using System.Collections.Generic;

namespace Autodesk.REX.Framework
{
    /// <summary>
    /// The calling context passed to the engine and to extensions: the split form of
    /// REXApplicationContext, with the same starting values and every dictionary empty.
    /// </summary>
    public class REXContext
    {
        public REXContextControl Control { get; set; }
        public REXContextProduct Product { get; set; }
        public REXContextEngine Engine { get; set; }
        public REXContextExtension Extension { get; set; }

        public REXContext()
        {
            Control = new REXContextControl();
            Control.EngineVersion = "";
            Control.Language = -1;
            Control.CultureInfoName = "";
            Control.UnitsSystem = REXUnitsSystemType.Metric;
            Control.Mode = REXMode.Dialog;
            Control.ControlMode = REXControlMode.ModalDialog;
            Control.References = new Dictionary<string, object>();

            Product = new REXContextProduct();
            Product.Type = REXInterfaceType.None;
            Product.Objects = new Dictionary<string, object>();
            Product.Data = new Dictionary<string, string>();
            Product.Resources = new Dictionary<string, object>();
            Product.References = new Dictionary<string, object>();

            Engine = new REXContextEngine();
            Engine.References = new Dictionary<string, object>();

            Extension = new REXContextExtension();
            Extension.Name = "";
            Extension.Description = "";
            Extension.Result = REXResultType.None;
            Extension.References = new Dictionary<string, object>();
        }

        /// <summary>
        /// The value stored under Key, or "" when the key is absent.
        /// </summary>
        public static string GetObject(string Key, Dictionary<string, string> Data)
        {
            string value;
            return (Data != null && Data.TryGetValue(Key, out value)) ? value : "";
        }
    }
}
