/*
 * Helpers for LINQ to XML code: get and set an element's value or an attribute's value, build
 * attributes, and strip or collect namespace declarations. The sequence getters and setters act
 * only on the first element and stop enumerating after it. CreateNamespaceAttribute tags each
 * declaration it builds with its XNamespace, and RemoveNamespaceAttributes handles only
 * declarations carrying that tag. Those declarations are checked against parallel arrays of
 * in-scope prefixes and namespaces and against a shared list of collected attributes; each one is
 * removed, left in place, or moved into that list. Sequences go through a closure that applies the
 * element logic lazily, item by item.
 */
namespace XMLPlugInFile.My {
    using System;
    using System.Collections;
    using System.Collections.Generic;
    using System.ComponentModel;
    using System.Diagnostics;
    using System.Linq;
    using System.Runtime.CompilerServices;
    using System.Xml.Linq;

    [EditorBrowsable(EditorBrowsableState.Never), DebuggerNonUserCode]
    internal sealed class InternalXmlHelper {
        /// <summary>
        /// Captures the three RemoveNamespaceAttributes arguments so the element logic can be
        /// handed to Select as a one-argument function.
        /// </summary>
        [EditorBrowsable(EditorBrowsableState.Never), DebuggerNonUserCode]
        private sealed class RemoveNamespaceAttributesClosure
        {
            [EditorBrowsable(EditorBrowsableState.Never)]
            internal XElement ProcessXElement(XElement elem)
            {
                return InternalXmlHelper.RemoveNamespaceAttributes(this.m_inScopePrefixes, this.m_inScopeNs, this.m_attributes, elem);
            }

            [EditorBrowsable(EditorBrowsableState.Never)]
            internal object ProcessObject(object obj)
            {
                // Items that are not elements, such as text nodes, pass through unchanged.
                XElement elem = obj as XElement;
                if (elem != null)
                {
                    return InternalXmlHelper.RemoveNamespaceAttributes(this.m_inScopePrefixes, this.m_inScopeNs, this.m_attributes, elem);
                }
                return obj;
            }

            [EditorBrowsable(EditorBrowsableState.Never)]
            internal RemoveNamespaceAttributesClosure(string[] inScopePrefixes, XNamespace[] inScopeNs, List<XAttribute> attributes)
            {
                // Stores references, so the list is shared: attributes added while processing one
                // element are seen when later elements are processed.
                this.m_inScopePrefixes = inScopePrefixes;
                this.m_inScopeNs = inScopeNs;
                this.m_attributes = attributes;
            }

            private readonly string[] m_inScopePrefixes;
            private readonly XNamespace[] m_inScopeNs;
            private readonly List<XAttribute> m_attributes;
        }


        /// <summary>
        /// Only static members exist, so the private constructor blocks instances.
        /// </summary>
        [EditorBrowsable(EditorBrowsableState.Never)]
        private InternalXmlHelper()
        {
        }

        /// <summary>
        /// Returns the first element's Value and stops enumerating; an empty sequence gives null.
        /// </summary>
        public static string get_Value(IEnumerable<XElement> source)
        {
            foreach (XElement element in source)
            {
                return element.Value;
            }
            return null;
        }
        /// <summary>
        /// Only the first element is changed; an empty sequence changes nothing.
        /// </summary>
        public static void set_Value(IEnumerable<XElement> source, string value)
        {
            foreach (XElement element in source)
            {
                element.Value = value;
                break;
            }
        }
        /// <summary>
        /// The explicit string conversion of a null XAttribute yields null, so a missing attribute
        /// on the first element and an empty sequence both return null.
        /// </summary>
        public static string get_AttributeValue(IEnumerable<XElement> source, XName name)
        {
            foreach (XElement element in source)
            {
                return (string) element.Attribute(name);
            }
            return null;
        }
        /// <summary>
        /// SetAttributeValue with a null value removes the attribute rather than setting it.
        /// </summary>
        public static void set_AttributeValue(IEnumerable<XElement> source, XName name, string value)
        {
            foreach (XElement element in source)
            {
                element.SetAttributeValue(name, value);
                break;
            }
        }
        public static string get_AttributeValue(XElement source, XName name)
        {
            return (string) source.Attribute(name);
        }
        public static void set_AttributeValue(XElement source, XName name, string value)
        {
            source.SetAttributeValue(name, value);
        }
        [EditorBrowsable(EditorBrowsableState.Never)]
        public static XAttribute CreateAttribute(XName name, object value)
        {
            // A null attribute can be passed straight into element content, where LINQ to XML
            // ignores null, so a null value leaves the attribute out.
            if (value == null)
            {
                return null;
            }
            return new XAttribute(name, RuntimeHelpers.GetObjectValue(value));
        }

        [EditorBrowsable(EditorBrowsableState.Never)]
        public static XAttribute CreateNamespaceAttribute(XName name, XNamespace ns)
        {
            XAttribute attribute = new XAttribute(name, ns.NamespaceName);
            // The annotation marks the attribute as built here; RemoveNamespaceAttributes skips
            // declarations that lack it.
            attribute.AddAnnotation(ns);
            return attribute;
        }

        [EditorBrowsable(EditorBrowsableState.Never)]
        public static object RemoveNamespaceAttributes(string[] inScopePrefixes, XNamespace[] inScopeNs, List<XAttribute> attributes, object obj)
        {
            // Elements go to the element overload, other enumerables to the lazy sequence
            // overload; anything else, including null, is returned as is.
            if (obj != null)
            {
                XElement elem = obj as XElement;
                if (elem != null)
                {
                    return RemoveNamespaceAttributes(inScopePrefixes, inScopeNs, attributes, elem);
                }
                IEnumerable source = obj as IEnumerable;
                if (source != null)
                {
                    return RemoveNamespaceAttributes(inScopePrefixes, inScopeNs, attributes, source);
                }
            }
            return obj;
        }
        [EditorBrowsable(EditorBrowsableState.Never)]
        public static XElement RemoveNamespaceAttributes(string[] inScopePrefixes, XNamespace[] inScopeNs, List<XAttribute> attributes, XElement e)
        {
            if (e != null)
            {
                // The next attribute is read before any change because a removed attribute no
                // longer has a parent, and its NextAttribute is then null.
                XAttribute attribute = e.FirstAttribute;
                while (attribute != null)
                {
                    XAttribute nextAttribute = attribute.NextAttribute;
                    if (attribute.IsNamespaceDeclaration)
                    {
                        XNamespace annotation = attribute.Annotation<XNamespace>();
                        string localName = attribute.Name.LocalName;
                        if (annotation != null)
                        {
                            // inScopePrefixes and inScopeNs are parallel arrays, so index i in
                            // both names one prefix and its namespace.
                            if ((inScopePrefixes != null) && (inScopeNs != null))
                            {
                                int upperBound = inScopePrefixes.Length - 1;
                                for (int i = 0; i <= upperBound; i++)
                                {
                                    string prefix = inScopePrefixes[i];
                                    XNamespace ns = inScopeNs[i];
                                    // A match on prefix ends the search either way: the same
                                    // namespace makes the declaration redundant, so it is removed;
                                    // a different namespace keeps it on the element. Example:
                                    // in-scope {"p"} with {urn:a}, and the element declares
                                    // xmlns:p="urn:a", so it is removed; with xmlns:p="urn:b" it
                                    // stays.
                                    if (localName.Equals(prefix))
                                    {
                                        if (annotation == ns)
                                        {
                                            attribute.Remove();
                                        }
                                        attribute = null;
                                        break;
                                    }
                                }
                            }
                            if (attribute != null)
                            {
                                // Second check against the shared list; only entries carrying an
                                // XNamespace annotation count, and a matching prefix again ends
                                // the search.
                                if (attributes != null)
                                {
                                    int lastIndex = attributes.Count - 1;
                                    for (int i = 0; i <= lastIndex; i++)
                                    {
                                        XAttribute existing = attributes[i];
                                        string existingName = existing.Name.LocalName;
                                        XNamespace existingNs = existing.Annotation<XNamespace>();
                                        if (existingNs != null)
                                        {
                                            if (localName.Equals(existingName))
                                            {
                                                if (annotation == existingNs)
                                                {
                                                    attribute.Remove();
                                                }
                                                attribute = null;
                                                break;
                                            }
                                        }
                                    }
                                }
                                // Found in neither place: the declaration is detached from the
                                // element and collected in the list. Example: two elements each
                                // declaring annotated xmlns:q="urn:c" move the first into the
                                // list, and the second is then removed by the list check.
                                if (attribute != null)
                                {
                                    attribute.Remove();
                                    attributes.Add(attribute);
                                }
                            }
                        }
                    }
                    attribute = nextAttribute;
                }
            }
            // The same element instance is returned, changed in place.
            return e;
        }

        [EditorBrowsable(EditorBrowsableState.Never)]
        public static IEnumerable<object> RemoveNamespaceAttributes(string[] inScopePrefixes, XNamespace[] inScopeNs, List<XAttribute> attributes, IEnumerable obj)
        {
            // Select is deferred, so removals and list additions happen only while the result is
            // enumerated, and a second enumeration processes the items again.
            return obj.Cast<object>().Select<object, object>(new Func<object, object>(new RemoveNamespaceAttributesClosure(inScopePrefixes, inScopeNs, attributes).ProcessObject));
        }
    }
}
