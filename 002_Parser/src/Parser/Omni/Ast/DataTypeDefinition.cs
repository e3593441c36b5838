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
                OmniType.Bit          => ColumnType.BIT,
                OmniType.TinyInt      => ColumnType.UI1,
                OmniType.SmallInt     => ColumnType.I2,
                OmniType.MediumInt     => ColumnType.I3,
                OmniType.Int          => ColumnType.I4,
                OmniType.BigInt       => ColumnType.I8,
                OmniType.Double       => ColumnType.DOUBLE,
                OmniType.Float        => ColumnType.FLOAT,
                OmniType.Decimal      => ColumnType.DECIMAL,
                OmniType.Numeric      => ColumnType.DECIMAL,
                OmniType.Money        => ColumnType.MONEY_FRAC4,
                OmniType.SmallMoney   => ColumnType.SMALLMONEY_mssql,
                OmniType.Date         => ColumnType.DATE,
                OmniType.Time         => ColumnType.TIME,
                OmniType.DateTime     => ColumnType.DATETIME,
                OmniType.DateTime2    => ColumnType.DATETIME2_mssql,
                OmniType.SmallDateTime=> ColumnType.SMALLDATETIME_mssql,
                OmniType.TimeStamp    => ColumnType.TIMESTAMP,
                OmniType.Year         => ColumnType.YEAR,
                OmniType.DateTimeOffset=> ColumnType.TIMESTAMP,
                OmniType.TimeTz       => ColumnType.TIMESTAMP_WITH_TZ,
                OmniType.TimeStampTz  => ColumnType.TIMESTAMP_WITH_TZ,
                OmniType.Char         => ColumnType.CHAR,
                OmniType.Varchar      => ColumnType.VARCHAR,
                OmniType.VarcharMax   => ColumnType.VARCHARMAX_mssql,
                OmniType.NChar        => ColumnType.NCHAR,
                OmniType.NVarchar     => ColumnType.NVARCHAR,
                OmniType.NVarcharMax  => ColumnType.NVARCHARMAX_mssql,
                OmniType.Text         => ColumnType.TEXT,
                OmniType.NText        => ColumnType.NTEXT,
                OmniType.TinyText     => ColumnType.TINYTEXT_mysql,
                OmniType.MediumText   => ColumnType.MEDIUMTEXT_mysql,
                OmniType.LongText     => ColumnType.LONGTEXT_mysql,
                OmniType.VarBit       => ColumnType.VARBIT,
                OmniType.Binary       => ColumnType.BINARY,
                OmniType.VarBinary    => ColumnType.VARBINARY,
                OmniType.VarBinaryMax => ColumnType.VARBINARYMAX_mssql,
                OmniType.Blob         => ColumnType.BLOB,
                OmniType.TinyBlob     => ColumnType.TINYBLOB_mysql,
                OmniType.MediumBlob   => ColumnType.MEDIUMBLOB_mysql,
                OmniType.LongBlob     => ColumnType.LONGBLOB_mysql,
                OmniType.Image        => ColumnType.IMAGE_mssql,
                OmniType.Spatial      => ColumnType.GEOMETRY,
                OmniType.Point        => ColumnType.GEOMETRY,
                OmniType.TsVector     => ColumnType.GEOMETRY,
                OmniType.Geometry     => ColumnType.GEOMETRY,
                OmniType.Geography    => ColumnType.GEOGRAPHY,
                OmniType.Bool         => ColumnType.BOOLEAN,
                OmniType.Enum         => ColumnType.ENUM,
                OmniType.Set          => ColumnType.SET_mysql,
                OmniType.Table        => ColumnType.TABLE,
                OmniType.Interval     => ColumnType.INTERVAL,
                OmniType.Cidr         => ColumnType.CIDR_pg,
                OmniType.Inet         => ColumnType.INET_pg,
                OmniType.Json         => ColumnType.JSON,
                OmniType.JsonB        => ColumnType.JSONB,
                OmniType.Guid         => ColumnType.GUID,
                OmniType.Xml          => ColumnType.XML,
                OmniType.UserDefinedType  => ColumnType.UserDefinedType,
                OmniType.UniqueIdentifier => ColumnType.GUID,
                OmniType.SqlVariant       => ColumnType.SQLVARIANT,
                OmniType.HierarchyId      => ColumnType.HIERARCHYID,
                OmniType.TimeStampRowId   => ColumnType.TIMESTAMP_BIN,
                OmniType.LongOracle       => ColumnType.LONG_ora,
                OmniType.LongRawOracle    => ColumnType.LONG_RAW_ora,
                OmniType.RawOracle        => ColumnType.RAW_ora,
                OmniType.ClobOracle       => ColumnType.TEXT,
                OmniType.NClobOracle      => ColumnType.NTEXT,
                OmniType.BFileOracle      => ColumnType.BFILE_ora,
                OmniType.RowidOracle      => ColumnType.ROWID_ora,
                OmniType.URowidOracle     => ColumnType.UROWID_ora,
                OmniType.Array            => ColumnType.ARRAY,
                OmniType.BinaryFloatOracle  => ColumnType.FLOAT,
                OmniType.BinaryDoubleOracle => ColumnType.DOUBLE,
                OmniType.XmlTypeOracle      => ColumnType.XML,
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
