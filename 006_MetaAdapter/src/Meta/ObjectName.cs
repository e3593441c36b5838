/*
 * An immutable schema-and-name pair that converts implicitly to and from QualifiedName and
 * FullyQualifiedName, mapping Parent to Schema. Null parts are stored as empty strings. The hash
 * code is computed each time a part is set and then cached. ToString and GetParts leave out an
 * empty schema.
 */
using System;
using System.Diagnostics.CodeAnalysis;
using System.Runtime.CompilerServices;

namespace Meta
{
public record ObjectName : IEquatable<ObjectName>
    {
        /// <summary>
        /// Each init accessor recomputes this, so it stays current when a with expression replaces
        /// Schema or Name.
        /// </summary>
        private readonly int _hashCode;
        private readonly string _schema = string.Empty;
        private readonly string _name = string.Empty;

        public ObjectName(string name)
        {
            Name = name;
        }

        public ObjectName(string schema, string name)
        {
            Schema = schema;
            Name = name;
        }

        public string Schema
        {
            get => _schema;
            init
            {
                _schema = value ?? string.Empty;
                _hashCode = ComputeHashCode();
            }
        }

        public string Name
        {
            get => _name;
            init
            {
                _name = value ?? string.Empty;
                _hashCode = ComputeHashCode();
            }
        }

        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        private int ComputeHashCode()
        {
            return HashCode.Combine(Schema, Name);
        }

        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        public override int GetHashCode()
        {
            return _hashCode;
        }

        /// <summary>
        /// Null in gives null out, and the attribute tells nullable analysis so. A non-null value
        /// gives a new object with Parent as its Schema.
        /// </summary>
        [return: NotNullIfNotNull(nameof(item))]
        public static implicit operator ObjectName?(QualifiedName? item)
        {
            if (item is null)
                return null;

            return new ObjectName(item.Parent, item.Name);
        }

        [return: NotNullIfNotNull(nameof(item))]
        public static implicit operator QualifiedName?(ObjectName? item)
        {
            if (item is null)
                return null;

            return new QualifiedName(item.Schema, item.Name);
        }

        [return: NotNullIfNotNull(nameof(item))]
        public static implicit operator ObjectName?(FullyQualifiedName? item)
        {
            if (item is null)
                return null;

            return new ObjectName(item.Parent, item.Name);
        }

        [return: NotNullIfNotNull(nameof(item))]
        public static implicit operator FullyQualifiedName?(ObjectName? item)
        {
            if (item is null)
                return null;

            return new FullyQualifiedName(item.Schema, item.Name);
        }

        /// <summary>
        /// Looks only at Name, so an object that has a schema but an empty name counts as empty.
        /// </summary>
        public bool IsEmpty()
        {
            return Name == string.Empty;
        }

        public string[] GetParts()
        {
            if (Schema == string.Empty)
                return new string[] { Name };

            return new string[] { Schema, Name };
        }

        /// <summary>
        /// Schema sales with name orders gives sales.orders; an empty schema gives just orders.
        /// </summary>
        public override string ToString()
        {
            if (Schema == string.Empty)
                return Name;

            return Schema + "." + Name;
        }
    }
}
