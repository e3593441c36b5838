/*
 * More of the types that the files of this part use and no file declared: the
 * settings enums of single engines and formats, and small contracts with only the members their
 * callers use.
 */
using System.Data;
using Meta.FileStorage;

namespace Meta
{
    public enum OracleConnectionMode { Default, SysDba, SysOper }

    public enum OracleServiceSidMode { ServiceName, Sid }

    /// <summary>One entry of BaseEngine's catalogue: engine type, connection-string code and display name.</summary>
    public sealed record DatabaseInfo(EngineType Type, string Code, string Name);

    /// <summary>A message under examination (an identifier or SQL error text).</summary>
    public struct ErrorContext
    {
        public string? Message;
    }

    /// <summary>An error with the message to report for it.</summary>
    public struct ExceptionContext
    {
        public Exception? Exception;
        public string? Message;
    }

    /// <summary>The host (Name2) and port (Index) that an SSH tunnel must lead to.</summary>
    public struct CursorState
    {
        public string? Name2;
        public long Index;
    }
}

namespace Meta.Interfaces
{
    /// <summary>A reader that counts the bytes it read.</summary>
    public interface IDataStats
    {
        long BytesRead { get; }
    }

    public enum HierarchyToken { Property, ObjectStart, ObjectEnd, ArrayStart, ArrayEnd, BeginElement }

    /// <summary>A reader of nested data (JSON) that walks the hierarchy token by token.</summary>
    public interface IDataReaderHierarchical : IDataReader
    {
        (HierarchyToken state, string hierarchyName, object value, bool isArray) CurrentHierarchy { get; }

        bool ReadHierarchy();
    }
}

namespace Meta.Model
{
    /// <summary>A constraint on columns of a table.</summary>
    public interface IColumnConstraint
    {
        ConstraintType Type { get; }
        string[] Columns { get; }
    }
}

namespace Meta.Cdc
{
    /// <summary>One change event read from a change-data-capture source.</summary>
    public interface ICdcEvent
    {
    }

    /// <summary>The old and new value of one column in a changed row.</summary>
    public sealed record ColumnDataChange(string ColumnName, object? OldValue, object? NewValue);
}

namespace Meta.ConnInfos
{
    /// <summary>Connection settings that export their data through a storage.</summary>
    public interface IExportStorage
    {
        StorageConnInfo? ExportStorageInfo { get; }
    }

    public partial interface IImportStorage
    {
        StorageConnInfo? ImportStorageInfo { get; set; }
    }
}

namespace Meta.Interfaces
{
    public partial interface IImportDatabase
    {
        /// <summary>The storage an import reads from.</summary>
        Meta.ConnInfos.StorageConnInfo ImportInfo { get; set; }
    }
}

namespace Meta.FileStorage
{
    public abstract partial class Storage
    {
        /// <summary>The storage settings given to the constructor, which validation checks.</summary>
        private readonly Meta.ConnInfos.StorageConnInfo _storageInfo;
    }
}

namespace Meta.Databases.Postgres
{
    // Optional, Required and Verify name the same modes as Prefer, Require and VerifyFull.
    public enum PostgresSslMode { Disable, Allow, Prefer, Require, VerifyCA, VerifyFull, Optional = Prefer, Required = Require, Verify = VerifyFull }
}

namespace Meta.Databases.Google
{
    public enum GoogleCredentialType { Application, Json, JsonFile }
}

namespace Meta.Databases.Siard
{
    public enum SiardVersion { V10, V21, V22 }

    public enum SiardCompressionLevel { Optimal, Fastest, NoCompression }

    public enum SiardDigestType { Unknown, Md5, Sha1, Sha256 }
}

namespace Meta.Seeder.DataGenerator
{
    /// <summary>What a generated column's values stand for; picks the generator of its values.</summary>
    public enum SemanticKind
    {
        None, Unknown, FirstName, LastName, FullName, Email, Phone, Address, City, State, Country, PostalCode, Company, JobTitle,
        Url, IpAddress, MacAddress, Uuid, CreditCard, Iban, Ssn, DateOfBirth, CurrencyCode, IsoLanguageCode, TimeZone, HexColor,
        Latitude, Longitude
    }
}

namespace MetaAdapter.Dbs.Csv.NativeCsv
{
    public enum CsvQuoting { Default, None, All, Text }

    /// <summary>How a quote inside a quoted value is written: doubled or escaped.</summary>
    public enum CsvInnerQuoting { Duplicate, Escape }

    public enum CsvRecordStatus { Complete, Incomplete, Invalid }
}

namespace MetaAdapter.Dbs.Dbf.NativeDbf
{
    public enum DbfVersion
    {
        FoxBase, DBase3, DBase3Memo, DBase4Table, DBase4TableMemo, DBase4System, DBase4Memo, DBase7, DBase7Memo, DBase7NoMemo,
        VisualFoxPro, VisualFoxProAutoInc, VisualFoxProVar, VisualFoxProVarAutoInc, FoxProMemo, HyperSix, AlphaFive
    }

    public enum DbfMemoType { Dbt, Fpt, Dbv }

    public enum DbfColumnType
    {
        Char, Numeric, Float, Double, Integer, Currency, Logical, Date, DateTime, Timestamp, Memo, General, Picture, Blob,
        VarBinary, AutoIncrement
    }
}

namespace MetaAdapter.Dbs.Advantage.NativeAdt
{
    /// <summary>Field type codes of the ADT table format, as the field descriptor stores them.</summary>
    public enum AdtColumnType : byte
    {
        Logical = 1, Numeric = 2, Date = 3, Character = 4, Memo = 5, Binary = 6, Image = 7, CString = 8, Double = 10,
        Integer = 11, Short = 12, Time = 13, TimeStamp = 14, Autoinc = 15, Raw = 16, Currency = 17, Money = 18,
        CiCharacter = 20, RowVersion = 21, ModTime = 22, VarcharFox = 23, NChar = 26, NVarchar = 27, NMemo = 28
    }
}

namespace MetaAdapter.Dbs.Paradox.NativeParadox
{
    /// <summary>Field type codes of the Paradox table format, as the field descriptor stores them.</summary>
    public enum ParadoxColumnType : byte
    {
        Alpha = 0x01, Date = 0x02, Short = 0x03, Long = 0x04, Currency = 0x05, Number = 0x06, Logical = 0x09,
        MemoBlob = 0x0C, Blob = 0x0D, FmtMemoBlob = 0x0E, Ole = 0x0F, Graphic = 0x10, Time = 0x14, Timestamp = 0x15,
        AutoInc = 0x16, Bcd = 0x17, Bytes = 0x18
    }
}
