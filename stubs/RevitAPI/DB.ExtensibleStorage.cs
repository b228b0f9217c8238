// Stands in for the host's API (Autodesk.Revit.DB.ExtensibleStorage): schemas registered for the session and
// entities holding field values on elements.
using System;
using System.Collections.Generic;

namespace Autodesk.Revit.DB.ExtensibleStorage
{
    public enum AccessLevel { Public, Vendor, Application }

    public partial class Field
    {
        internal Field(string name, Type type) { Name = name; ValueType = type; }
        internal string Name { get; private set; }
        internal Type ValueType { get; private set; }
    }

    public partial class FieldBuilder
    {
        internal readonly Field Field;
        internal FieldBuilder(Field field) { Field = field; }
        public FieldBuilder SetDocumentation(string documentation) { return this; }
    }

    public partial class Schema
    {
        private static readonly Dictionary<Guid, Schema> registered = new Dictionary<Guid, Schema>();
        private readonly Dictionary<string, Field> fields = new Dictionary<string, Field>();

        internal Schema(Guid guid, IEnumerable<Field> fields)
        {
            GUID = guid;
            foreach (Field f in fields) this.fields[f.Name] = f;
        }

        internal Guid GUID { get; private set; }

        public static Schema Lookup(Guid guid)
        {
            Schema s;
            return registered.TryGetValue(guid, out s) ? s : null;
        }

        internal static Schema Register(Schema s)
        {
            if (registered.ContainsKey(s.GUID)) throw new InvalidOperationException("A schema with this GUID exists.");
            return registered[s.GUID] = s;
        }

        public Field GetField(string fieldName)
        {
            Field f;
            return fields.TryGetValue(fieldName, out f) ? f : null;
        }
    }

    public partial class SchemaBuilder
    {
        private readonly Guid guid;
        private readonly List<Field> fields = new List<Field>();

        public SchemaBuilder(Guid guid) { this.guid = guid; }

        public FieldBuilder AddSimpleField(string fieldName, Type fieldType) { return Add(new Field(fieldName, fieldType)); }

        // An array field holds an IList of the element type.
        public FieldBuilder AddArrayField(string fieldName, Type elementType)
        {
            return Add(new Field(fieldName, typeof(IList<>).MakeGenericType(elementType)));
        }

        private FieldBuilder Add(Field f) { fields.Add(f); return new FieldBuilder(f); }

        public Schema Finish() { return Schema.Register(new Schema(guid, fields)); }
        /// <summary>
        /// In this stub, the access levels, schema name and vendor id are discarded, so a finished
        /// Schema holds none of them. Revit's Schema keeps these settings and exposes them.
        /// </summary>
        public SchemaBuilder SetReadAccessLevel(AccessLevel readAccessLevel) { return this; }
        public SchemaBuilder SetSchemaName(string schemaName) { return this; }
        public SchemaBuilder SetVendorId(string vendorId) { return this; }
        public SchemaBuilder SetWriteAccessLevel(AccessLevel writeAccessLevel) { return this; }
    }

    public partial class Entity
    {
        private readonly Dictionary<Field, object> values = new Dictionary<Field, object>();

        // An entity of no schema: what an element without stored data gives.
        internal Entity() { }
        public Entity(Schema schema) { Schema = schema; }

        public Schema Schema { get; private set; }

        public FieldType Get<FieldType>(Field field)
        {
            object v;
            if (Schema == null || field == null) throw new InvalidOperationException("The entity holds no such field.");
            return values.TryGetValue(field, out v) ? (FieldType)v : default(FieldType);
        }

        public void Set<FieldType>(Field field, FieldType value)
        {
            if (Schema == null || field == null || !field.ValueType.IsAssignableFrom(typeof(FieldType)))
                throw new ArgumentException("The value does not fit the field.");
            values[field] = value;
        }
    }
}
