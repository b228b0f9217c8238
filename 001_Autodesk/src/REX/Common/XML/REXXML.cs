/*
 * Reads typed values from XML node attributes and compares loosely typed values. Each attribute
 * reader tries the given name and then its lower-case form, and returns a fallback (empty string,
 * 0, false or null) when the attribute is missing or does not parse. GetAttributeAsObject yields
 * either a nonzero int or a nonempty string, the kinds of value CompareObjectsValues matches,
 * optionally by substring.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Xml;

namespace REX.Common.XML
{
    class REXXML
    {
        public static bool IsNode(XmlNode Node, string Name)
        {
            // Both names are lower-cased with the current culture, so "Item" matches "ITEM".
            return (Node.Name.ToLower() == Name.ToLower());
        }

        public static XmlAttribute GetAttribute(XmlNode Node, string Name)
        {
            // Attributes is null for nodes that are not elements, so Node must be an element. For
            // "Width" the lookup tries "Width" and then "width", but never "WIDTH".
            XmlAttribute Attributes = Node.Attributes[Name];

            if (Attributes == null)
                Attributes = Node.Attributes[Name.ToLower()];

            return Attributes;
        }

        public static string GetAttributeAsString(XmlNode Node, string Name)
        {
            XmlAttribute Attributes = Node.Attributes[Name];

            if (Attributes == null)
                Attributes = Node.Attributes[Name.ToLower()];

            if (Attributes != null)
                return Attributes.Value;

            return "";
        }

        public static int GetAttributeAsInteger(XmlNode Node, string Name)
        {
            XmlAttribute Attributes = Node.Attributes[Name];

            if (Attributes == null)
                Attributes = Node.Attributes[Name.ToLower()];

            int Result;
            // A missing attribute and an unparsable one both give 0; parsing uses the current
            // culture, so "12.0" fails and returns 0.
            if (Attributes != null && int.TryParse(Attributes.Value, out Result))
                return Result;

            return 0;
        }

        public static double GetAttributeAsDouble(XmlNode Node, string Name)
        {
            XmlAttribute Attributes = Node.Attributes[Name];

            if (Attributes == null)
                Attributes = Node.Attributes[Name.ToLower()];

            double Result;
            // The fixed en-US format with NumberStyles.Any reads "1,234.5" as 1234.5 whatever the
            // machine's culture.
            if (Attributes != null && double.TryParse(Attributes.Value, NumberStyles.Any, new CultureInfo("en-US", false).NumberFormat, out Result))
                return Result;

            return 0;
        }

        public static bool GetAttributeAsBool(XmlNode Node, string Name)
        {
            XmlAttribute Attributes = Node.Attributes[Name];

            if (Attributes == null)
                Attributes = Node.Attributes[Name.ToLower()];

            if(Attributes != null)
            {
                string Value = Attributes.Value;
                // Only the exact lower-case "true" counts; "True" or "1" return false.
                if (Value == "true")
                    return true;
            }

            return false;
        }

        public static Object GetAttributeAsObject(XmlNode Node, string Name)
        {
            XmlAttribute Attributes = Node.Attributes[Name];

            if (Attributes == null)
                Attributes = Node.Attributes[Name.ToLower()];

            if (Attributes != null)
            {
                int Result;
                if (int.TryParse(Attributes.Value, out Result))
                {
                    // An attribute of "0" returns null, the same as a missing one.
                    if (Result != 0)
                        return Result;
                }
                else
                {
                    if (Attributes.Value != "")
                        return Attributes.Value;
                }
            }

            return null;
        }

        public static bool CompareObjectsValues(Object V1, Object V2)
        {
            return CompareObjectsValues(V1, V2, false);
        }

        public static bool CompareObjectsValues(Object V1, Object V2, bool List)
        {
            // Both values must be non-null because GetType is called on each. Values of different
            // runtime types never match, so 5 and "5" compare false, and types other than int and
            // string always give false.
            if (V1.GetType().Equals(V2.GetType()))
            {
                if (V1.GetType().Equals(typeof(int)))
                    if ((int)V1 == (int)V2)
                        return true;

                if (V1.GetType().Equals(typeof(string)))
                    if ((string)V1 == (string)V2)
                        return true;
                    else if(List)
                    {
                        // In list mode strings match when either contains the other, e.g. "A;B"
                        // and "B" compare true.
                        if (((string)V1).IndexOf((string)V2) >= 0)
                            return true;

                        if (((string)V2).IndexOf((string)V1) >= 0)
                            return true;
                    }

            }

            return false;
        }
    }
}
