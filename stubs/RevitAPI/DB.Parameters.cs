// Stands in for the host's API (Autodesk.Revit.DB parameters): parameters holding the values set on them,
// their definitions, and shared parameter files kept in memory for the session.
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text.RegularExpressions;
using static Autodesk.Revit.DB.BuiltInParameter;

namespace Autodesk.Revit.DB
{
    public partial class Definition : APIObject
    {
        internal Definition(string name) { Name = name; ParameterGroup = BuiltInParameterGroup.INVALID; }
        public string Name { get; private set; }
        public BuiltInParameterGroup ParameterGroup { get; internal set; }
        public ParameterType ParameterType { get; internal set; }
    }

    public partial class Parameter : APIObject
    {
        private object value;
        private readonly Element owner;

        internal Parameter(Definition definition, BuiltInParameter builtIn, Element owner)
        {
            Definition = definition;
            BuiltIn = builtIn;
            this.owner = owner;
            StorageType = builtIn == INVALID ? StorageType.None : StorageOf(builtIn);
        }

        // A built-in parameter has its storage type from the start, as the add-in reads and writes it; those not
        // listed hold doubles. The raw numbers are load and load case flags and a load's ETABS GUID.
        private static readonly BuiltInParameter[] Ids = { ELEM_CATEGORY_PARAM, FAMILY_BASE_LEVEL_PARAM, FAMILY_TOP_LEVEL_PARAM,
            INSTANCE_REFERENCE_LEVEL_PARAM, LOAD_CASE_CATEGORY, LOAD_CASE_ID, SCHEDULE_BASE_LEVEL_PARAM, SCHEDULE_TOP_LEVEL_PARAM,
            STRUCTURAL_MATERIAL_PARAM, WALL_BASE_CONSTRAINT, WALL_HEIGHT_TYPE };
        private static readonly BuiltInParameter[] Integers = { ELEM_STRUCTURAL_MATERIAL_CLASS_PARAM, PHY_MATERIAL_PARAM_BEHAVIOR,
            PHY_MATERIAL_PARAM_LIGHT_WEIGHT, PHY_MATERIAL_PARAM_STRUCTURAL_ASSET_CLASS, SLANTED_COLUMN_TYPE_PARAM,
            STRUCTURAL_MATERIAL_PARAM_LIGHT_WEIGHT_CONCRETE, STRUCTURAL_MATERIAL_TYPE_PARAM, YZ_JUSTIFICATION, Y_JUSTIFICATION,
            Z_JUSTIFICATION, (BuiltInParameter)(-1015001), (BuiltInParameter)(-1015003), (BuiltInParameter)(-1015253) };
        private static readonly BuiltInParameter[] Strings = { BEAM_CAMBER_PARAM, BEAM_STUDS_PARAM, STRUCTURAL_CAMBER,
            STRUCTURAL_NUMBER_OF_STUDS, (BuiltInParameter)(-1015083) };

        // The name a built-in parameter goes by where the add-in reads it by name: the analytical releases
        // (written by BuiltInParameter, read as "Start Frame Detailing", "Column Top Fx" ...).
        internal static string NameOf(BuiltInParameter p)
        {
            Match m = Regex.Match(p.ToString(), "^STRUCTURAL_(START|END|TOP)_RELEASE_(TYPE|[FM][XYZ])$");
            if (!m.Success) return p.ToString();
            string end = m.Groups[1].Value, what = m.Groups[2].Value;
            return (end == "START" ? "Start Frame " : end == "END" ? "End Frame " : "Column Top ") + (what == "TYPE" ? "Detailing" : what[0] + what.Substring(1).ToLower());
        }

        internal static readonly Dictionary<string, BuiltInParameter> Named =
            Enum.GetValues(typeof(BuiltInParameter)).Cast<BuiltInParameter>().Where(p => NameOf(p) != p.ToString()).ToDictionary(NameOf);

        private static StorageType StorageOf(BuiltInParameter p)
        {
            if (Ids.Contains(p)) return StorageType.ElementId;
            if (Integers.Contains(p) || p.ToString().Contains("_RELEASE_")) return StorageType.Integer;
            return Strings.Contains(p) ? StorageType.String : StorageType.Double;
        }

        internal BuiltInParameter BuiltIn { get; private set; }
        public Definition Definition { get; private set; }
        /// <summary>
        /// The stub reports every parameter as writable, unlike the host, where IsReadOnly is true
        /// for parameters that cannot be set, such as computed built-in ones.
        /// </summary>
        public bool IsReadOnly { get { return false; } }
        // A named parameter takes the storage type of the first value set on it.
        public StorageType StorageType { get; private set; }

        internal Parameter CopyFor(Element copy) { return new Parameter(Definition, BuiltIn, copy) { value = value, StorageType = StorageType }; }

        public double AsDouble() { return value is double || value is int ? Convert.ToDouble(value) : 0; }
        public int AsInteger() { return value is int ? (int)value : 0; }
        public string AsString() { return value as string; }
        // An element's category parameter gives the id of the category the element belongs to.
        public ElementId AsElementId()
        {
            if (BuiltIn == ELEM_CATEGORY_PARAM) return owner.Category == null ? ElementId.InvalidElementId : owner.Category.Id;
            return value as ElementId ?? ElementId.InvalidElementId;
        }

        private bool Store(object v, StorageType t)
        {
            Parameter p = owner.Hold(this);
            if (p != this) return p.Store(v, t);
            if (StorageType != StorageType.None && StorageType != t) return false;
            StorageType = t;
            value = v;
            return true;
        }

        public bool Set(double value) { return Store(value, StorageType.Double); }
        public bool Set(int value) { return owner.Hold(this).StorageType == StorageType.Double ? Store((double)value, StorageType.Double) : Store(value, StorageType.Integer); }
        public bool Set(string value) { return Store(value, StorageType.String); }
        public bool Set(ElementId value) { return Store(value, StorageType.ElementId); }
    }

    public partial class ParameterSet : APIObject, IEnumerable
    {
        private readonly List<Parameter> items;
        internal ParameterSet(IEnumerable<Parameter> items) { this.items = items.ToList(); }
        public ParameterSetIterator ForwardIterator() { return new ParameterSetIterator(items); }
        public IEnumerator GetEnumerator() { return items.GetEnumerator(); }
    }

    public partial class ParameterSetIterator : APIObject
    {
        private readonly List<Parameter> items;
        private int index = -1;
        internal ParameterSetIterator(List<Parameter> items) { this.items = items; }
        public object Current { get { return index >= 0 && index < items.Count ? items[index] : null; } }
        public bool MoveNext() { return ++index < items.Count; }
        public void Reset() { index = -1; }
    }

    public partial class ExternalDefinitonCreationOptions
    {
        public ExternalDefinitonCreationOptions(string name, ParameterType type) { Name = name; Type = type; }
        internal string Name { get; private set; }
        internal ParameterType Type { get; private set; }
        /// <summary>
        /// The stub keeps UserModifiable and Visible on the options, but Definitions.Create ignores
        /// them, so the new definition records neither. In the host, both are stored on the
        /// external definition it creates.
        /// </summary>
        public bool UserModifiable { get; set; }
        public bool Visible { get; set; }
    }

    // A shared parameter file: its groups live in memory for the session, one set per file path.
    public partial class DefinitionFile : APIObject
    {
        private static readonly Dictionary<string, DefinitionFile> files = new Dictionary<string, DefinitionFile>(StringComparer.OrdinalIgnoreCase);

        private DefinitionFile() { Groups = new DefinitionGroups(); }

        /// <summary>
        /// Open never reads the file's contents and never writes to it. The first time an existing
        /// path is opened, it gets an empty set of groups, whatever the file holds. Groups and
        /// definitions made later last only for this session. The host, by contrast, parses the
        /// shared parameter file and saves new groups and definitions into it.
        /// </summary>
        internal static DefinitionFile Open(string path)
        {
            if (string.IsNullOrEmpty(path) || !File.Exists(path)) return null;
            string key = Path.GetFullPath(path);
            DefinitionFile f;
            if (!files.TryGetValue(key, out f)) files[key] = f = new DefinitionFile();
            return f;
        }

        public DefinitionGroups Groups { get; private set; }
    }

    public partial class DefinitionGroups : APIObject
    {
        private readonly List<DefinitionGroup> items = new List<DefinitionGroup>();
        internal DefinitionGroups() { }

        public DefinitionGroup this[string name] { get { return items.FirstOrDefault(g => g.Name == name); } }

        public DefinitionGroup Create(string name)
        {
            if (this[name] != null) throw new ArgumentException("A group named " + name + " exists.");
            var g = new DefinitionGroup(name);
            items.Add(g);
            return g;
        }
    }

    public partial class DefinitionGroup : APIObject
    {
        internal DefinitionGroup(string name) { Name = name; Definitions = new Definitions(); }
        internal string Name { get; private set; }
        public Definitions Definitions { get; private set; }
    }

    public partial class Definitions : APIObject
    {
        private readonly List<Definition> items = new List<Definition>();
        internal Definitions() { }

        public Definition this[string name] { get { return items.FirstOrDefault(d => d.Name == name); } }

        public Definition Create(ExternalDefinitonCreationOptions option)
        {
            if (this[option.Name] != null) throw new ArgumentException("A definition named " + option.Name + " exists.");
            var d = new Definition(option.Name) { ParameterType = option.Type };
            items.Add(d);
            return d;
        }
    }
}
