/*
 * Represents a parsed data type: an OmniType tag plus optional precision, scale, user type name,
 * XML schema collection, table columns and array element type. ColumnType and TypeName derive a
 * neutral column type and a type name from the tag, and each throws ArgumentOutOfRangeException
 * for tags it doesn't list. Child nodes are attached through setters that call SetParentNode, and
 * AcceptChildren visits them in a fixed order before the base class. The static Build helpers make
 * synthetic definitions with an empty text range. IsTableOfNestedType follows the bound user type
 * name to a table type's nested type.
 */
using System;
using System.Diagnostics.CodeAnalysis;
using Parser.Base;
using Meta;
using ColumnType = Meta.ColumnType;
using Parser.Base.Binding;
using Util.Extensions;

namespace Parser.Omni.Ast{
    public class DataTypeDefinition : AstNode
    {
        private readonly OmniType _type;
        /// <summary>
        /// Precision is always an integer literal, but scale is a general expression so that a
        /// signed scale can be held.
        /// </summary>
        private IntegerLiteral _precision;
        private Expression _scale;
        private readonly DateTimeZone _with;
        private FullName _userTypeName;
        private FullName _xmlSchemaCollection;
        /// <summary>
        /// These two XML flags start false and change only through their public setters.
        /// </summary>
        private bool _xmlIsDocument = false;
        private bool _xmlIsContent = false;
        private ColumnDefinition[] _tableColumns;
        /// <summary>
        /// Set only through the init accessor of IntervalRestriction, so it is fixed after
        /// construction.
        /// </summary>
        private readonly IntervalRestrictionType _intervalRestrictionType ;
        private readonly SuffixCast _suffixCast;

        private DataTypeArray _dataTypeArray;

        public DataTypeDefinition(TextRange textRange) : base(textRange)
        {
        }
        
        public OmniType Type { get => _type; init => _type = value; }

        /// <summary>
        /// Several tags collapse onto one column type: Numeric goes to Decimal, UniqueIdentifier
        /// and Guid go to Guid, ClobOracle goes to Text and DateTimeOffset goes to TimeStamp.
        /// Invalid and None give Unknown instead of throwing, and any tag not listed here throws
        /// ArgumentOutOfRangeException.
        /// </summary>
        public Meta.ColumnType ColumnType =>
            (Type) switch
            {
                OmniType.Invalid      => ColumnType.Unknown,
                OmniType.None         => ColumnType.Unknown,
                OmniType.Bit          => ColumnType.Bit,
                OmniType.TinyInt      => ColumnType.TinyInt,
                OmniType.SmallInt     => ColumnType.SmallInt,
                OmniType.MediumInt     => ColumnType.MediumInt,
                OmniType.Int          => ColumnType.Int,
                OmniType.BigInt       => ColumnType.BigInt,
                OmniType.Double       => ColumnType.Double,
                OmniType.Float        => ColumnType.Float,
                OmniType.Decimal      => ColumnType.Decimal,
                OmniType.Numeric      => ColumnType.Decimal,
                OmniType.Money        => ColumnType.Money,
                OmniType.SmallMoney   => ColumnType.SmallMoney,
                OmniType.Date         => ColumnType.Date,
                OmniType.Time         => ColumnType.Time,
                OmniType.DateTime     => ColumnType.DateTime,
                OmniType.DateTime2    => ColumnType.DateTime2,
                OmniType.SmallDateTime=> ColumnType.SmallDateTime,
                OmniType.TimeStamp    => ColumnType.TimeStamp,
                OmniType.Year         => ColumnType.Year,
                OmniType.DateTimeOffset=> ColumnType.TimeStamp,
                OmniType.TimeTz       => ColumnType.TimeTz,
                OmniType.TimeStampTz  => ColumnType.TimeTz,
                OmniType.Char         => ColumnType.Char,
                OmniType.Varchar      => ColumnType.VarChar,
                OmniType.VarcharMax   => ColumnType.VarCharMax,
                OmniType.NChar        => ColumnType.NChar,
                OmniType.NVarchar     => ColumnType.NVarChar,
                OmniType.NVarcharMax  => ColumnType.NVarCharMax,
                OmniType.Text         => ColumnType.Text,
                OmniType.NText        => ColumnType.NText,
                OmniType.TinyText     => ColumnType.TinyText,
                OmniType.MediumText   => ColumnType.MediumText,
                OmniType.LongText     => ColumnType.LongText,
                OmniType.VarBit       => ColumnType.VarBit,
                OmniType.Binary       => ColumnType.Binary,
                OmniType.VarBinary    => ColumnType.VarBinary,
                OmniType.VarBinaryMax => ColumnType.VarBinaryMax,
                OmniType.Blob         => ColumnType.Blob,
                OmniType.TinyBlob     => ColumnType.TinyBlob,
                OmniType.MediumBlob   => ColumnType.MediumBlob,
                OmniType.LongBlob     => ColumnType.LongBlob,
                OmniType.Image        => ColumnType.Image,
                OmniType.Spatial      => ColumnType.Geometry,
                OmniType.Point        => ColumnType.Geometry,
                OmniType.TsVector     => ColumnType.Geometry,
                OmniType.Geometry     => ColumnType.Geometry,
                OmniType.Geography    => ColumnType.Geography,
                OmniType.Bool         => ColumnType.Bool,
                OmniType.Enum         => ColumnType.Enum,
                OmniType.Set          => ColumnType.Set,
                OmniType.Table        => ColumnType.Table,
                OmniType.Interval     => ColumnType.Interval,
                OmniType.Cidr         => ColumnType.Cidr,
                OmniType.Inet         => ColumnType.Inet,
                OmniType.Json         => ColumnType.Json,
                OmniType.JsonB        => ColumnType.JsonB,
                OmniType.Guid         => ColumnType.Guid,
                OmniType.Xml          => ColumnType.Xml,
                OmniType.UserDefinedType  => ColumnType.UserDefinedType,
                OmniType.UniqueIdentifier => ColumnType.Guid,
                OmniType.SqlVariant       => ColumnType.Variant,
                OmniType.HierarchyId      => ColumnType.HierarchyId,
                OmniType.TimeStampRowId   => ColumnType.TimeStampRowId,
                OmniType.LongOracle       => ColumnType.LongOracle,
                OmniType.LongRawOracle    => ColumnType.LongRawOracle,
                OmniType.RawOracle        => ColumnType.RawOracle,
                OmniType.ClobOracle       => ColumnType.Text,
                OmniType.NClobOracle      => ColumnType.NText,
                OmniType.BFileOracle      => ColumnType.BFileOracle,
                OmniType.RowidOracle      => ColumnType.RowidOracle,
                OmniType.URowidOracle     => ColumnType.URowidOracle,
                OmniType.Array            => ColumnType.Array,
                OmniType.BinaryFloatOracle  => ColumnType.Float,
                OmniType.BinaryDoubleOracle => ColumnType.Double,
                OmniType.XmlTypeOracle      => ColumnType.Xml,
                _ => throw new ArgumentOutOfRangeException("mapping", Type, null),
            };

        /// <summary>
        /// The setter makes this node the parent of the new literal. Assigning null only clears the
        /// field.
        /// </summary>
        [Child] public IntegerLiteral Precision { get => _precision;
            set {
                _precision = value;
                value?.SetParentNode(this);
            }
        }
        
        /// <summary>
        /// Scale is an Expression rather than an IntegerLiteral so that a negative scale, parsed as
        /// a unary minus over a literal, can be stored. ScaleValue unwraps it.
        /// </summary>
        [Child] public Expression Scale { get => _scale;
            set {
                _scale = value;
                value?.SetParentNode(this);
            }
        }

        /// <summary>
        /// Returns null when no precision was given; otherwise it returns the literal's 64-bit
        /// value.
        /// </summary>
        public long? PrecisionValue() => Precision?.AsInt64();
        /// <summary>
        /// Only two shapes yield a number. A bare IntegerLiteral 4 gives 4. A UnaryExpression with
        /// Negative over the literal 2 gives -2, while any other unary operator over 3 gives 3. Any
        /// other expression, or a null Scale, gives null.
        /// </summary>
        public long? ScaleValue() => Scale is IntegerLiteral l ? 
                                        l.AsInt64() : Scale is UnaryExpression u && u.Expression is IntegerLiteral i ?
                                        (u.OperatorType == UnaryOperatorType.Negative ? -i.AsInt64() :  i.AsInt64() ) : null;
        

        public DateTimeZone With { get => _with; init => _with = value; }

       
        [Child] public FullName UserTypeName { get => _userTypeName;
            set {
                _userTypeName = value;
                value?.SetParentNode(this);
            }
        }

        [Child] public FullName XmlSchemaCollection { get => _xmlSchemaCollection;
            set  { 
                _xmlSchemaCollection = value;
                value?.SetParentNode(this);
            }
        }

        public bool XmlIsDocument { get => _xmlIsDocument; set => _xmlIsDocument = value; }
        public bool XmlIsContent { get => _xmlIsContent; set => _xmlIsContent = value; }

        /// <summary>
        /// Each non-null column is parented to this node. Null entries stay in the array, and
        /// AcceptChildren skips them as well.
        /// </summary>
        [Child] public ColumnDefinition[] TableColumns { get => _tableColumns;
            set
            {
                _tableColumns = value;
                if (value != null)
                {
                    foreach (var item in value)
                    {
                        item?.SetParentNode(this);
                    }
                }
            }
        }

        public IntervalRestrictionType IntervalRestriction { get => _intervalRestrictionType; init => _intervalRestrictionType = value; }
        
        /// <summary>
        /// The array element's own type lives on the DataTypeArray node, while Type on this node is
        /// Array. The init accessor parents it.
        /// </summary>
        [Child] public DataTypeArray Array { 
            get => _dataTypeArray; 
            init {
                _dataTypeArray = value;
                value?.SetParentNode(this);
            }
        }

        public SuffixCast SuffixCast { get => _suffixCast; init => _suffixCast = value; }

        /// <summary>
        /// Only the tags listed here have a name; MediumInt, Json or Array, for example, throw.
        /// VarcharMax yields "VARCHAR(MAX)", with the length suffix included. Numeric yields
        /// "NUMERIC" even though its ColumnType is Decimal. For UserDefinedType, UserTypeName must
        /// be set, and its AsString text is upper-cased with the invariant culture.
        /// </summary>
        public string TypeName => Type  switch 
        {
            OmniType.BigInt             => "BIGINT",
            OmniType.Decimal            => "DECIMAL",
            OmniType.Numeric            => "NUMERIC",
            OmniType.Int                => "INT",
            OmniType.SmallInt           => "SMALLINT",
            OmniType.Money              => "Money",
            OmniType.TinyInt            => "TINYINT",
            OmniType.SmallMoney         => "SMALLMONEY",
            OmniType.Bit                => "BIT",
            OmniType.Float              => "FLOAT",
            OmniType.DateTime           => "DATETIME",
            OmniType.SmallDateTime      => "SMALLDATETIME",
            OmniType.DateTime2          => "DATETIME2",
            OmniType.Date               => "DATE",
            OmniType.Time               => "TIME",
            OmniType.DateTimeOffset     => "DATETIMEOFFSET",
            OmniType.HierarchyId        => "HIERARCHYID",
            OmniType.Geometry           => "GEOMETRY",
            OmniType.Geography          => "GEOGRAPHY",
            OmniType.Char               => "CHAR",
            OmniType.Varchar            => "VARCHAR",
            OmniType.Text               => "TEXT",
            OmniType.NChar              => "NCHAR",
            OmniType.NVarchar           => "NVARCHAR",
            OmniType.NText              => "NTEXT",
            OmniType.Binary             => "BINARY",
            OmniType.VarBinary          => "VARBINARY",
            OmniType.Image              => "IMAGE",
            OmniType.TimeStampRowId     => "ROWVERSION",
            OmniType.SqlVariant         => "SQL_VARIANT", 
            OmniType.UniqueIdentifier   => "UNIQUEIDENTIFIER",
            OmniType.Table              => "TABLE",
            OmniType.Xml                => "XML",
            OmniType.VarcharMax         => "VARCHAR(MAX)",
            OmniType.NVarcharMax        => "NVARCHAR(MAX)",
            OmniType.VarBinaryMax       => "VARBINARY(MAX)",
            OmniType.UserDefinedType    => UserTypeName.AsString.ToUpperInvariant(),
            _ => throw new ArgumentOutOfRangeException("mapping", Type ,null),
        };

        /// <summary>
        /// Creates a synthetic node with an empty text range and only the type tag set; precision,
        /// scale and names stay null.
        /// </summary>
        public static DataTypeDefinition Build(OmniType type)
        {
            return new DataTypeDefinition(TextRange.Empty){
                Type = type,
            };
        }

        /// <summary>
        /// BuildArrayDataTypeDef(OmniType.Int) gives a node whose ColumnType is Array, with Int
        /// recorded on the child DataTypeArray. TypeName on the result throws, because Array is not
        /// in its switch.
        /// </summary>
        public static DataTypeDefinition BuildArrayDataTypeDef(OmniType type){
            var result = new DataTypeDefinition(TextRange.Empty){
                Type = OmniType.Array,
                Array = new DataTypeArray(TextRange.Empty){ Type = type}
            };
            return  result;
        }

        /// <summary>
        /// For an array of a user type, the element node is tagged UserDefinedType, but the name is
        /// stored on this outer node's UserTypeName, not on the array node.
        /// </summary>
        public static DataTypeDefinition BuildArrayDataTypeDef(FullName name){
            var result =  new DataTypeDefinition(TextRange.Empty){
                Type = OmniType.Array,
                UserTypeName = name,
                Array = new DataTypeArray(TextRange.Empty){ Type = OmniType.UserDefinedType}
            };
            return  result;
        }

        /// <summary>
        /// A null or empty parent becomes null, so the name is built without a qualifier. The given
        /// ContextInfo is attached to the name before the node is made; IsTableOfNestedType reads
        /// this binding later.
        /// </summary>
        public static DataTypeDefinition BuildUserDefinedType(string name,string? parent = null,ContextInfo? info = null){
            var userTypeName = FullName.Build(parent.IsNullOrEmpty() ? null : parent, name);
            userTypeName.Info = info;
            return BuildUserDefinedType(userTypeName);
        }
        /// <summary>
        /// Normalizes an empty parent the same way, but attaches no ContextInfo to the new name.
        /// </summary>
        public static DataTypeDefinition BuildUserDefinedType(FullyQualifiedName fqn){
            return BuildUserDefinedType(FullName.Build(fqn.Parent.IsNullOrEmpty() ? null : fqn.Parent, fqn.Name));
        }
        /// <summary>
        /// The overloads above all end here. The name is parented to the new node through the
        /// UserTypeName setter.
        /// </summary>
        public static DataTypeDefinition BuildUserDefinedType(FullName name){
            return new DataTypeDefinition(TextRange.Empty){
                Type = OmniType.UserDefinedType,
                UserTypeName = name
            };
        }

        /// <summary>
        /// Returns false when the type is not user-defined, when the name has no Info or its
        /// EndReference is not a TypeContextInfo, or when that info's TypeType is not Table; the
        /// out value is then null. A table type whose NestedTypeInfo is null throws
        /// TranspilationException instead of returning false.
        /// </summary>
        public bool IsTableOfNestedType([MaybeNullWhen(false)] out TypeContextInfo nestedTypeInfo)
        {
            nestedTypeInfo = null;
            if(Type != OmniType.UserDefinedType){
                return false;
            }            
            var tableTypeInfo = UserTypeName?.Info?.EndReference as TypeContextInfo;
            
            if (tableTypeInfo is not { TypeType: TypeType.Table })
            {
                return false;
            }

            var udtt = tableTypeInfo.NestedTypeInfo 
                ?? throw new TranspilationException("Cannot locate user defined type.");
            nestedTypeInfo = udtt;
            return true;
        }

        /// <summary>
        /// The reported node name is "DataTypeReference", not the class name.
        /// </summary>
        public override string NodeName => "DataTypeReference";

        /// <summary>
        /// The visiting order is Precision, Scale, UserTypeName, XmlSchemaCollection, Array, then
        /// each non-null table column, then the base children. Null children are skipped. The
        /// visitor is passed by ref so that a struct visitor keeps its state across these calls.
        /// </summary>
        public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
        {
            if (Precision != null)
            {
                visitor.Visit(Precision);
            }
            if (Scale != null)
            {
                visitor.Visit(Scale);
            }
            if (UserTypeName != null)
            {
                visitor.Visit(UserTypeName);
            }
            if (XmlSchemaCollection != null)
            {
                visitor.Visit(XmlSchemaCollection);
            }
            if (Array != null)
            {
                visitor.Visit(Array);
            }
            if (TableColumns != null)
            {
                foreach (var item in TableColumns)
                {
                    if (item != null)
                    {
                        visitor.Visit(item);
                    }
                }
            }
            base.AcceptChildren(ref visitor);
        }
    }
    
}
