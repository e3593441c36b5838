/*
 * Uses the SQL Server type mapping unchanged, except that NTEXT results become NVARCHARMAX_mssql;
 * the engine also reports that it always uses encryption.
 */
using System;
using Meta;

namespace Meta.Engines {
    public class SqlAzureEngine : SqlServerEngine {
        public SqlAzureEngine() {
        }
        
        public override EngineType Type {
            get {
                return EngineType.SqlAzure;
            }
        }
        
        public override bool AlwaysUsesEncryption { get { return true; } }
        
        public override ColumnDataType SanitizedDataType(ColumnDataType dataType, DatabaseAttributes attributes = null) {
            ColumnDataType t = base.SanitizedDataType(dataType, attributes);
            // The check runs on the base result, so every path that ends in NTEXT is replaced.
            if (t.ColumnType == ColumnType.NTEXT) {
                t.ColumnType = ColumnType.NVARCHARMAX_mssql;
            }
            return t;
        }
    }
}
