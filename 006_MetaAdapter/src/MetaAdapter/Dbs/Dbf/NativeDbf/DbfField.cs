/*
 * Turns a field header record into a field description and back again. Populate reads a
 * DbfInternalField5, choosing the letter table by whether the version is extended, or reads a
 * DbfInternalField7. AsInternal5 and AsInternal7 build the records to write. The LoaderColumnInfo
 * constructor maps a target column's type for writing. Type letters are decoded to DbfColumnType
 * and then, through DecodedType, to Meta.ColumnType; AutoIncrement maps to I4, and General and
 * Picture map to BLOB. Unmapped letters or types throw SwitchExpressionException. Written lengths
 * come from DataType.Precision and Scale, not from the stored length.
 */
using System;
using System.Runtime.CompilerServices;
using Meta.Loader;

namespace MetaAdapter.Dbs.Dbf.NativeDbf
{
    using Meta;

    /// <summary>
    /// This class implements the representation of a Dbf field structure as described in Visual FoxPro Fundamentals Guide\Appendix A: Table File Structure of Foxpro help.
    /// This object is the abstraction layer between the Dbf file and the caller such that the caller does not have to deal with byte-oriented structure. It is also a bit like a "native" or "c like" struct.
    /// </summary>
    public class DbfField
    {
        /// <summary>
        /// The length is taken from the column's precision, and DataType is kept as given, so
        /// AsInternal5 and AsInternal7 later write its Precision and Scale. The offset stays 0
        /// until SetOffset is called.
        /// </summary>
        public DbfField(LoaderColumnInfo column)
        {
            this.ColumnName = column.Name;
            this.ColumnType = ToDbfColumnType(column.DataType.Type);
            SetLength(column.DataType.Precision);
            this.DataType = column.DataType;
        }

        /// <summary>
        /// Leaves every field unset; Populate fills them in afterwards.
        /// </summary>
        public DbfField()
        {
        }

        /// <summary>
        ///Returns a user friendly description of the field
        /// </summary>
        /// <returns></returns>
        public override string ToString()
        {
            // The end position is offset plus InternalLength; offset 1 with length 10 prints 1-11.
            return $@"{ColumnName}: 0x{GetOffset()}-0x{(GetOffset() + InternalLength)} ({InternalLength} Bytes) Type: 0x";
        }

        /// <summary>
        /// Nothing in this class computes the offset; callers set it through SetOffset.
        /// </summary>
        private int offset;

        /// <summary>
        /// Set from the column precision in the writing constructor, or from the header length in
        /// Populate.
        /// </summary>
        private int length;

        internal int GetOffset() => offset;

        internal void SetOffset(int value)
        {
            offset = value;
        }

        /// <summary>
        ///Returns the length of the field in bytes
        /// </summary>
        public int InternalLength => length;

        private void SetLength(int value)
        {
            length = value;
        }

        internal String ColumnName;


        internal DbfColumnType ColumnType;

        internal SimpleDataType DataType;

        /// <summary>
        /// The precision is the stored length, which already holds an N field's decimals, so N with
        /// length 10 and 2 decimals gives 10, and C with length 254 gives 254; the writer takes it
        /// back as the length.
        /// </summary>
        private static int ComputePrecision(int col, int scale)
        {
            return col;
        }

        /// <summary>
        /// Fills the field from a header record read from disk; ColumnType must be set before
        /// DataType because DecodedType reads it.
        /// </summary>
        public void Populate(DbfInternalField5 field5, DbfVersion version)
        {
            ColumnName = field5.FieldName;
            // Extended versions use the letter table that honours the binary flag, and others use
            // the older table, where for example 'B' means VarBinary rather than Double.
            ColumnType = (DbfHeader.IsExtendedVersion(version)) 
                ? DecodeDbfColumnType(field5.TypeCode, field5.IsBinary) 
                : DecodeDbfIIColumnType(field5.TypeCode);
            SetLength(field5.Length);
            DataType = new SimpleDataType(DecodedType) {Precision = ComputePrecision(field5.Length, field5.DecimalCount), Scale = field5.DecimalCount};
        }

        public DbfInternalField5 AsInternal5(DbfVersion version)
        {
            // Precision and Scale are cast to byte, which keeps only their low 8 bits.
            return new DbfInternalField5(){
                FieldName = ColumnName,
                TypeCode = (DbfHeader.IsExtendedVersion(version)) ? EncodeDbfColumnType() : EncodeDbfIIColumnType(),
                Length = (byte)DataType.Precision,
                DecimalCount = (byte)DataType.Scale
            };
        }

        public void Populate(DbfInternalField7 field7)
        {
            ColumnName = field7.Name;
            // Field7 records always use the older letter table, whatever the file version.
            ColumnType = DecodeDbfIIColumnType(field7.Type);
            SetLength(field7.Length);
            DataType = new SimpleDataType(DecodedType) { Precision = ComputePrecision(field7.Length, field7.DecimalCount), Scale = field7.DecimalCount };
        }

        public DbfInternalField7 AsInternal7 =>
             new DbfInternalField7(){
                Name = ColumnName,
                Type = EncodeDbfIIColumnType(),
                Length = (byte)DataType.Precision,
                DecimalCount = (byte)DataType.Scale
                };

        /// <summary>
        /// Only these types have a letter in the extended table; Float, Timestamp and AutoIncrement
        /// throw here.
        /// </summary>
        private char EncodeDbfColumnType()
        {
            switch (ColumnType)
            {
                case DbfColumnType.Char:
                    return 'C';
                case DbfColumnType.Date:
                    return 'D';
                case DbfColumnType.Numeric:
                    return 'N';
                case DbfColumnType.Logical:
                    return 'L';
                case DbfColumnType.Memo:
                    return 'M';
                case DbfColumnType.Blob:
                    return 'W';
                case DbfColumnType.Integer:
                    return 'I';
                case DbfColumnType.Double:
                    return 'B';
                case DbfColumnType.Currency:
                    return 'Y';
                case DbfColumnType.DateTime:
                    return 'T';
                case DbfColumnType.General:
                    return 'G';
                case DbfColumnType.Picture:
                    return 'P';
                case DbfColumnType.VarBinary:
                    return 'Q';
                default:
                    throw new SwitchExpressionException(ColumnType);
            }
        }

        private static DbfColumnType DecodeDbfColumnType(char type, bool isBinary)
        {
            switch (type)
            {
                case 'C'   :
                    return DbfColumnType.Char;
                // 'V' also decodes to Char, so encoding that field writes 'C'.
                case 'V'   : // Deprecated VARCHAR column.
                    return DbfColumnType.Char;
                case 'Y'   :
                    return DbfColumnType.Currency;
                case 'B'   :
                    return DbfColumnType.Double;
                case 'D'   :
                    return DbfColumnType.Date;
                case 'T'   :
                    return DbfColumnType.DateTime;
                case 'F'   :
                    return DbfColumnType.Float;
                case 'G'   :
                    return DbfColumnType.General;
                case 'I'   :
                    return DbfColumnType.Integer;
                case 'L'   :
                    return DbfColumnType.Logical;
                case 'M'   :
                    // The binary flag is bit 0x4 of the flags byte. With it set, 'M' becomes Blob,
                    // which encodes back as 'W'; without it, 'M' stays Memo.
                    return isBinary ? DbfColumnType.Blob : DbfColumnType.Memo;
                case 'N'   :
                    return DbfColumnType.Numeric;
                case 'P'   :
                    return DbfColumnType.Picture;
                case 'Q'   :
                    return DbfColumnType.VarBinary;
                case 'W'   :
                    return DbfColumnType.Blob;
                default:
                    throw new SwitchExpressionException(type);
            }
        }

        /// <summary>
        /// In the older table, Blob, Currency, DateTime, Picture and VarChar-style letters have no
        /// code, so Blob, Currency, DateTime and Picture fields throw here.
        /// </summary>
        private char EncodeDbfIIColumnType()
        {
            switch (ColumnType) 
            {
                case DbfColumnType.VarBinary    :
                    return 'B';
                case DbfColumnType.Char         :
                    return 'C';
                case DbfColumnType.Date         :
                    return 'D';
                case DbfColumnType.Numeric      :
                    return 'N';
                case DbfColumnType.Logical      :
                    return 'L';
                case DbfColumnType.Memo         :
                    return 'M';
                case DbfColumnType.Timestamp    :
                    return '@';
                case DbfColumnType.Integer      :
                    return 'I';
                case DbfColumnType.AutoIncrement:
                    return '+';
                case DbfColumnType.Float        :
                    return 'F';
                case DbfColumnType.Double       :
                    return 'O';
                case DbfColumnType.General      :
                    return 'G';
                default:
                    throw new SwitchExpressionException(ColumnType);
            }
        }

        private static DbfColumnType DecodeDbfIIColumnType(char type)
        {
            // Letters outside this set, such as 'Y', 'T', 'W', 'P', 'Q' and 'V', throw.
            switch (type)
            {
                case 'B':
                    return DbfColumnType.VarBinary;
                case 'C':
                    return DbfColumnType.Char;
                case 'D':
                    return DbfColumnType.Date;
                case 'N':
                    return DbfColumnType.Numeric;
                case 'L':
                    return DbfColumnType.Logical;
                case 'M':
                    return DbfColumnType.Memo;
                case '@':
                    return DbfColumnType.Timestamp;
                case 'I':
                    return DbfColumnType.Integer;
                case '+':
                    return DbfColumnType.AutoIncrement;
                case 'F':
                    return DbfColumnType.Float;
                case 'O':
                    return DbfColumnType.Double;
                case 'G':
                    return DbfColumnType.General;
                default:
                    throw new SwitchExpressionException(type);
            }
        }

        //
        // translation between the two representations of column types
        //

        private static DbfColumnType ToDbfColumnType(ColumnType columnType)
        {
            // Both money types map to Currency, and DecodedType maps Currency back to MONEY_FRAC2.
            // Any type not listed throws.
            switch (columnType)
            {
                case Meta.ColumnType.BLOB:// a blob
                    return DbfColumnType.Blob;
                case Meta.ColumnType.VARCHAR:
                    return DbfColumnType.Char;
                case Meta.ColumnType.MONEY_FRAC2:
                    return DbfColumnType.Currency;
                case Meta.ColumnType.MONEY_FRAC4:
                    return DbfColumnType.Currency;
                case Meta.ColumnType.DATE:
                    return DbfColumnType.Date;
                case Meta.ColumnType.DECIMAL:
                    return DbfColumnType.Numeric;
                case Meta.ColumnType.BOOLEAN:
                    return DbfColumnType.Logical;
                case Meta.ColumnType.TEXT      :
                    return DbfColumnType.Memo;
                case Meta.ColumnType.TIMESTAMP:
                    return DbfColumnType.Timestamp;
                case Meta.ColumnType.I4        :
                    return DbfColumnType.Integer;
                case Meta.ColumnType.FLOAT     :
                    return DbfColumnType.Float;
                case Meta.ColumnType.DOUBLE    :
                    return DbfColumnType.Double;
                case Meta.ColumnType.DATETIME  :
                    return DbfColumnType.DateTime;
                case Meta.ColumnType.VARBINARY :
                    return DbfColumnType.VarBinary;
                default:
                    throw new SwitchExpressionException(columnType);
            }
        }
        
        // "reverse" the above
        public ColumnType DecodedType =>
            ColumnType switch
            {
                DbfColumnType.Blob => Meta.ColumnType.BLOB,
                DbfColumnType.Char => Meta.ColumnType.VARCHAR,
                DbfColumnType.Currency => Meta.ColumnType.MONEY_FRAC2,
                DbfColumnType.Date => Meta.ColumnType.DATE,
                DbfColumnType.Numeric => Meta.ColumnType.DECIMAL,
                DbfColumnType.Logical => Meta.ColumnType.BOOLEAN,
                DbfColumnType.Memo => Meta.ColumnType.TEXT,
                DbfColumnType.Timestamp => Meta.ColumnType.TIMESTAMP,
                DbfColumnType.Integer => Meta.ColumnType.I4,
                DbfColumnType.AutoIncrement => Meta.ColumnType.I4,
                DbfColumnType.Float => Meta.ColumnType.FLOAT,
                DbfColumnType.Double => Meta.ColumnType.DOUBLE,
                DbfColumnType.DateTime => Meta.ColumnType.DATETIME,
                DbfColumnType.General => Meta.ColumnType.BLOB,
                DbfColumnType.Picture => Meta.ColumnType.BLOB,
                DbfColumnType.VarBinary => Meta.ColumnType.VARBINARY,
                _ => throw new SwitchExpressionException(ColumnType),
            };
    }
}
