using System;
using Meta.Model;

namespace Meta {
    public record SimpleDataType {
        public SimpleDataType() { }

        public SimpleDataType(ColumnType type) {
            this.Type = type;
        }

        /// <summary>
        /// Copies the settings of an existing ColumnDataType. EventualFinalType is
        /// ColumnType.Unknown unless a value is passed.
        /// </summary>
        public SimpleDataType(ColumnDataType dataType, ColumnType eventualFinalType = ColumnType.Unknown) : this(dataType.ColumnType) {
            Precision = dataType.Precision;
            Scale = dataType.Scale;
            Format = dataType.Format;
            TypeName = dataType.TypeName;
            EventualFinalType = eventualFinalType;
        }

        /// <summary>
        /// Unlike the other properties, Type stays settable after construction.
        /// </summary>
        public ColumnType Type { get; set; }
        public string TypeName { get; init; }
        public ColumnType EventualFinalType { get; init; }
        public DataTypeSizeFormat Format { get; init; }
        public int Precision { get; init; }
        public int Scale { get; init; }

        public object DefaultNotNullExpression(EngineType engineType) {
            // Numeric, bit and variant types get 0. Date and datetime types get DateTime.MinValue,
            // except on MySQL and MariaDB, where fixed string literals are used instead. TIME gets
            // TimeSpan.Zero, and fixed-length and variable-length character types get the '\0'
            // char. Binary, array, raw and user-defined types get an empty byte array, and long
            // text types get an empty string. Hierarchy, spatial and all unlisted types get null.
            return Type switch {
                ColumnType.UI1 or ColumnType.I1 or ColumnType.I2 or ColumnType.UI2
                    or ColumnType.I3 or ColumnType.UI3 or ColumnType.I4 or ColumnType.UI4
                    or ColumnType.I8 or ColumnType.UI8 or ColumnType.YEAR or ColumnType.FLOAT or ColumnType.FLOAT_binprecision or ColumnType.DOUBLE
                    or ColumnType.DECIMAL or ColumnType.MONEY_FRAC4 or ColumnType.MONEY_FRAC2 or ColumnType.SMALLMONEY_mssql or ColumnType.BIT or ColumnType.TIMESTAMP_BIN or ColumnType.SQLVARIANT =>
                    0,

                ColumnType.DATE or ColumnType.DATETIME or ColumnType.DATETIME2_mssql or ColumnType.SMALLDATETIME_mssql or ColumnType.TIMESTAMP_WITH_TZ =>
                    engineType is EngineType.MariaDB or EngineType.MySQL
                        ? "1971-01-01"
                        : DateTime.MinValue,
                ColumnType.TIMESTAMP =>
                    engineType is EngineType.MariaDB or EngineType.MySQL
                        ? "1970-01-01 00:00:10"
                        : DateTime.MinValue,
                ColumnType.TIME =>
                    TimeSpan.Zero,
                ColumnType.CHAR or ColumnType.VARCHAR or ColumnType.NCHAR or ColumnType.NVARCHAR =>
                    '\0',
                ColumnType.BOOLEAN =>
                    false,
                ColumnType.BINARY or ColumnType.VARBINARY or ColumnType.VARBINARYMAX_mssql or ColumnType.IMAGE_mssql or ColumnType.BLOB
                    or ColumnType.TINYBLOB_mysql or ColumnType.MEDIUMBLOB_mysql or ColumnType.LONGBLOB_mysql
                    or ColumnType.ARRAY or ColumnType.RAW_ora or ColumnType.LONG_RAW_ora or ColumnType.UserDefinedType =>
                    Array.Empty<byte>(),
                ColumnType.VARCHARMAX_mssql or ColumnType.NVARCHARMAX_mssql or ColumnType.TEXT or ColumnType.TINYTEXT_mysql or ColumnType.MEDIUMTEXT_mysql or ColumnType.LONGTEXT_mysql or ColumnType.NTEXT
                    or ColumnType.XML or ColumnType.JSONB or ColumnType.ENUM or ColumnType.SET_mysql or ColumnType.LONG_ora =>
                    string.Empty,
                ColumnType.GUID =>
                    Guid.Empty,
                ColumnType.HIERARCHYID =>
                    null,
                ColumnType.GEOGRAPHY or ColumnType.GEOMETRY =>
                    null,
                _ =>
                    null,
            };
        }

        public override string ToString() {
            // Gives the type name with precision and scale, for example "DECIMAL(18,2)". A null
            // TypeName leaves only the parenthesised numbers.
            return $"{TypeName}({Precision},{Scale})";
        }
    }
}
