/*
 * Describes a SQL data type as an OmniType with optional precision and scale, plus a qualified
 * name for user-defined types, and renders it in NAME(p,s) form.
 */
using System;
using Meta;
using Parser.Base.Interfaces.Ast;
using Parser.Omni;
using Util;

namespace Parser.Base.Binding
{
    public class MetaDataType
    {
        /// <summary>
        /// The constructors chain from most to fewest arguments, so every value not passed stays
        /// null.
        /// </summary>
        public MetaDataType(OmniType type, int? precision, int? scale, FullyQualifiedName userDefinedName = null) : this(type, precision)
        {
            Scale = scale;
            UserDefinedName = userDefinedName;
        }

        public MetaDataType(OmniType type, int? precision) : this(type)
        {
            Type = type;
            Precision = precision;
        }

        public MetaDataType(OmniType type)
        {
            Type = type;
        }

        public MetaDataType()
        {
        }

        public OmniType Type { get; init; }

        public FullyQualifiedName UserDefinedName { get; init; }

        public int? Precision { get; init; }

        public int? Scale { get; init; }

        public bool IsUserDefined => Type == OmniType.UserDefinedType;

        /// <summary>
        /// A set scale gives name(precision,scale), a precision alone gives name(precision), and
        /// neither gives the bare name; for example, precision 10 and scale 2 append (10,2).
        /// User-defined types take their name from UserDefinedName.AsString instead of the enum
        /// name.
        /// </summary>
        public override string ToString()
        {
            var typeString = Type == OmniType.UserDefinedType ? UserDefinedName?.AsString : Type.ToString();

            if (Scale.HasValue)
                return $"{typeString}({Precision!.Value},{Scale!.Value})";

            return Precision.HasValue ? $"{typeString}({Precision})" : typeString;
        }
    }
}
