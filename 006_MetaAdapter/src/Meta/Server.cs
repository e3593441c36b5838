/*
 * Represents one database server. It holds version text, the engine, a connection and a set of
 * databases keyed by name, and links back to its owning ServerCollection through Meta.
 * SqlParameter turns a value into an SQL literal for its column type. It quotes text through
 * Engine.Escape and sends dates through the overridable formatters. Subclasses can override
 * FriendlyVersion, Name, Connection and the formatters. MajorVersion and VersionAtLeast are both
 * read from the dotted Version string, while MinorVersion and BuildVersion are stored separately
 * and never derived from it.
 */
using System;
using System.Collections.Generic;
using System.Globalization;

namespace Meta {
    /// <summary>
    /// A Meta.Conversion server reference
    /// </summary>
    [Serializable]
    public abstract partial class Server {
        protected System.Lazy<Conn> _connectionLazy;
        private Conn mConnection;
        private string mNativeVersion;
        private string mVersion;
        private int mMinorVersion = 0;
        private int mBuildVersion = 0;

        /// <summary>
        /// DatabaseAdd, DatabaseFind and DatabaseClear all work on this map. It uses the default
        /// case-sensitive string comparer, so names that differ only in case are separate entries.
        /// </summary>
        protected readonly IDictionary<string, Database> databases;
        private readonly Meta.Interfaces.IEngine mEngine;
        private string mName;
        private ServerCollection mMeta;

        protected Server(Meta.Interfaces.IEngine engine) {
            this.databases = new Dictionary<string, Database>();
            this.mEngine = engine;
        }

        public virtual Conn Connection {
            get { return mConnection; }
            set { mConnection = value; }
        }

        public string NativeVersion {
            get { return mNativeVersion; }
            set { mNativeVersion = value; }
        }

        public string Version {
            get { return mVersion; }
            set { mVersion = value; }
        }

        /// <summary>
        /// The base returns Version as it is; Description builds its text from this.
        /// </summary>
        public virtual string FriendlyVersion {
            get {
                return Version;
            }
        }

        /// <summary>
        /// Parses only the text before the first dot, so "15.0.2000" gives 15. A null or
        /// non-numeric prefix gives 0 instead of throwing.
        /// </summary>
        public int MajorVersion {
            get {
                if (Version == null) {
                    return 0;
                }
                string v = Version;
                int p = Version.IndexOf('.');
                if (p >= 0) {
                    v = Version.Remove(p);
                }
                if (!Int32.TryParse(v, out int x)) {
                    return 0;
                }
                return x;
            }
        }

        /// <summary>
        /// Set on its own and not taken from Version, so it can differ from the second part of that
        /// string.
        /// </summary>
        public int MinorVersion {
            get { return mMinorVersion; }
            set { mMinorVersion = value; }
        }

        public int BuildVersion {
            get { return mBuildVersion; }
            set { mBuildVersion = value; }
        }

        /// <summary>
        /// Compare the current version with another to determine 
        /// if we are at all greater than a minimum version
        /// </summary>
        public bool VersionAtLeast(string minVersion) {
            // Version and minVersion must be non-null, and their first one or two dot-separated
            // parts must be integers, or Convert.ToInt32 throws. A missing minor part counts as 0.
            // Only major and minor are compared, so "10.5.1" and "10.5.9" rank as equal.
            var vParts = Version.Split('.');
            int major = Convert.ToInt32(vParts[0]);
            int minor = (vParts.Length >= 2) ? Convert.ToInt32(vParts[1]) : 0;
            vParts = minVersion.Split('.');
            int minMajor = Convert.ToInt32(vParts[0]);
            int minMinor = (vParts.Length >= 2) ? Convert.ToInt32(vParts[1]) : 0;
            // Major decides first. For Version "9" against "10.0", 9 < 10 returns false. For
            // "10.5" against "10.2", the majors tie and 5 > 2 returns true.
            if (major > minMajor) {
                return true;
            }
            else if (major < minMajor) {
                return false;
            }
            if (minor > minMinor) {
                return true;
            }
            else if (minor < minMinor) {
                return false;
            }
            // This is reached only when major and minor both match, so equal versions count as at
            // least the minimum.
            return (minor >= minMinor);
        }

        public System.Collections.Generic.ICollection<Database> Databases {
            get {
                // Returns the dictionary's live value view, so it reflects later adds and clears.
                return this.databases.Values;
            }
        }

        public int DatabaseCount {
            get { return databases.Count; }
        }

        /// <summary>
        /// Adds a new database to this server reference
        /// </summary>
        /// <param name="dbName">Name of the database to add.</param>
        /// <param name="database">A database reference to add.</param>
        public void DatabaseAdd(string dbName, Database database) {
            ArgumentException.ThrowIfNullOrEmpty(dbName);
            // The indexer replaces any database already stored under the same name instead of
            // throwing.
            databases[dbName] = database;
        }

        /// <summary>
        /// Clears the list of databases
        /// </summary>
        public void DatabaseClear() {
            this.databases.Clear();
        }


        public Database DatabaseFind(string dbName) {
            // Returns null when no database has that name.
            databases.TryGetValue(dbName, out Database database);
            return database;
        }

        public Meta.Interfaces.IEngine Engine {
            get {
                return mEngine;
            }
        }

        public virtual string Name {
            get { return mName; }
            protected set { mName = value; }
        }

        public ServerCollection Meta {
            get {
                return mMeta;
            }
            set {
                mMeta = value;
            }
        }

        public string Description {
            get {
                // Trim removes the space left by a null or empty FriendlyVersion, so the result is
                // just the engine name in parentheses.
                return "(" + (Engine.Name + " " + FriendlyVersion).Trim() + ")";
            }
        }

        /// <summary>
        /// Formats data for proper sql
        /// </summary>
        public virtual string SqlParameter(ColumnType columnType, object data) {
            // Null and DBNull both become the unquoted NULL keyword before any type-specific
            // handling.
            if (data is null || data is DBNull) {
                return "NULL";
            }

            switch (columnType) {
                case ColumnType.UI1:
                case ColumnType.I1:
                case ColumnType.I2:
                case ColumnType.UI2:
                case ColumnType.I3:
                case ColumnType.UI3:
                case ColumnType.I4:
                case ColumnType.UI4:
                case ColumnType.I8:
                case ColumnType.UI8:
                    // Text such as "True" or "false" in an integer column becomes 1 or 0. The
                    // other accepted literals ("0", "1", "-1", "NULL") are written unchanged, and
                    // any other value is written with ToString.
                    return IsBooleanLiteral(data) ? EnsureProperBitFormat(data) : data.ToString();

                case ColumnType.DATE:
                    return SqlFormatDate(data);

                case ColumnType.DATETIME:
                case ColumnType.DATETIME2_mssql:
                case ColumnType.TIMESTAMP:
                case ColumnType.SMALLDATETIME_mssql:
                    return this.SqlFormatDateTime(data);

                case ColumnType.TIME:
                    // The value must be a TimeSpan, or the cast throws. It is written in
                    // TimeSpan's default text form inside single quotes.
                    return "'" + ((TimeSpan)data).ToString() + "'";

                case ColumnType.GUID:
                    // A byte array is first turned into a Guid so the literal holds the dashed
                    // Guid text rather than raw bytes.
                    if (data is byte[] guidBytes) {
                        Guid bytesGuid = default;
                        _ = Util.Helper.GuidTryParse(guidBytes, ref bytesGuid);
                        return "'" + bytesGuid.ToString() + "'";
                    }
                    else {
                        return "'" + this.Engine.Escape(data.ToString()) + "'";
                    }

                case ColumnType.CHAR:
                case ColumnType.VARCHAR:
                case ColumnType.VARCHARMAX_mssql:
                case ColumnType.NCHAR:
                case ColumnType.NVARCHAR:
                case ColumnType.NVARCHARMAX_mssql:
                case ColumnType.TEXT:
                case ColumnType.TINYTEXT_mysql:
                case ColumnType.MEDIUMTEXT_mysql:
                case ColumnType.LONGTEXT_mysql:
                case ColumnType.NTEXT:
                case ColumnType.HIERARCHYID:
                case ColumnType.GEOGRAPHY:
                case ColumnType.GEOMETRY:
                case ColumnType.XML:
                case ColumnType.ENUM:
                case ColumnType.SET_mysql:
                    // All text-like, spatial, XML and enum values are written through ToString,
                    // escaped by the engine, and wrapped in single quotes.
                    return $"'{this.Engine.Escape(data.ToString())}'";

                case ColumnType.BINARY:
                case ColumnType.VARBINARY:
                case ColumnType.VARBINARYMAX_mssql:
                case ColumnType.IMAGE_mssql:
                case ColumnType.BLOB:
                case ColumnType.TINYBLOB_mysql:
                case ColumnType.MEDIUMBLOB_mysql:
                case ColumnType.LONGBLOB_mysql:
                case ColumnType.SQLVARIANT:
                case ColumnType.LONG_ora:
                    // The value must be a byte array, or the cast throws. Hex text that is empty
                    // or whitespace becomes NULL; any other result gets the 0x prefix.
                    string hex = Util.Helper.AsBytesHexString((byte[])data);
                    return Util.Extensions.StringExtensions.IsNullOrWhiteSpace(hex) ? "NULL" : $"0x{hex}";

                case ColumnType.FLOAT:
                case ColumnType.DOUBLE:
                case ColumnType.DECIMAL:
                case ColumnType.MONEY_FRAC4:
                case ColumnType.MONEY_FRAC2:
                case ColumnType.SMALLMONEY_mssql:
                    // These types are written through EnsureProperNumberFormat, so they keep at
                    // least one fractional digit.
                    return EnsureProperNumberFormat(data);

                case ColumnType.RAW_ora:
                case ColumnType.LONG_RAW_ora:
                    byte[] byteData;
                    Guid result = default;
                    // When the value's text parses as a Guid, the Guid's own byte order from
                    // ToByteArray is used. Otherwise the value itself must be a byte array.
                    if (Util.Helper.GuidTryParse(Util.Helper.AsString(data), ref result)) {
                        byteData = result.ToByteArray();
                    }
                    else {
                        byteData = (byte[])data;
                    }
                    string guid = Util.Helper.AsBytesHexString(byteData);
                    return $"HEXTORAW('{guid}')";

                default:
                    // Any type not listed is written unquoted through ToString.
                    return data.ToString();
            }
        }

        /// <summary>
        /// Formats date and time data for sql
        /// </summary>
        protected virtual string SqlFormatDateTime(object data) {
            // Any value that Convert.ToDateTime accepts is allowed; a value it cannot convert
            // throws.
            var dateValue = Convert.ToDateTime(data);
            DateTimeFormatInfo provider = new DateTimeFormatInfo {
                DateSeparator = "-",
                TimeSeparator = ":",
                ShortDatePattern = "yyyy-MM-dd",
                ShortTimePattern = "HH:mm:ss"
            };

            // Years before 1753 are clamped to 1753-01-01 00:00:00. The custom DateTimeFormatInfo
            // supplies dash and colon separators.
            return $"'{Convert.ToString(dateValue.Year < 1753 
                ? (new DateTime(1753, 1, 1, 0, 0, 0, 0)) 
                : dateValue, provider)}'";
        }

        protected virtual string SqlFormatDate(object data) {
            // The value must support custom date formatting; the pattern's dashes are written as
            // they are.
            return $"'{data:yyyy-MM-dd}'";
        }


        public static string EnsureProperNumberFormat(object number) {
            // Keeps at least one fractional digit in the current culture and then swaps a decimal
            // comma for a dot. For example, 2.345 becomes "2.345" and 12 becomes "12.0".
            return Convert.ToDouble(number).ToString("0.0################").Replace(',', '.');
        }

        /// <summary>
        /// This only cleans up data going to the database.
        /// It does not alter the working Conversion.DataFile class
        /// </summary>
        public static string EnsureProperBitFormat(object data) {
            // The match ignores case: "TRUE" becomes "1" and "false" becomes "0", and any other
            // text is returned unchanged. The result is null only when ToString returned null.
            string value = data.ToString();
            string newValue = null;
            if (value != null) {
                string v = value.ToLowerInvariant();
                if (v == "true") {
                    newValue = "1";
                }
                else if (v == "false") {
                    newValue = "0";
                }
                else {
                    newValue = value;
                }
            }
            return newValue;
        }

        public virtual bool IsSameAs(Server other) {
            // Two servers match when they are the same instance, or when they share engine type,
            // Name and connection port. Because && binds tighter than ||, all three of those must
            // agree. If both servers lack a connection or port, the ports compare as equal.
            return other is not null
                && (ReferenceEquals(this, other)
                    || this.Engine.Type == other.Engine.Type
                    && this.Name == other.Name
                    && this.Connection?.ConnectionInfo?.Port == other.Connection?.ConnectionInfo?.Port);
        }

        internal static bool IsBooleanLiteral(object data) {
            // The data must not be null, since ToString is called on it; SqlParameter checks for
            // null before calling this. The comparison ignores case.
            string sData = data.ToString()?.ToUpperInvariant();
            return sData is "TRUE" or "FALSE" or "NULL" or "0" or "1" or "-1";
        }
    }
}
