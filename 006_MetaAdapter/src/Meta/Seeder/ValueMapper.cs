/*
 * Adjusts a column value so the target engine accepts it. Map runs two steps in order. First, a
 * SqlHierarchyId becomes its text form for any engine other than SQL Server. Then, for PostgreSQL
 * engines only, a user-defined GEOGRAPHY column value is rewritten as path text.
 */
using Microsoft.SqlServer.Types;
using System;
using static Meta.EngineTypeExtensions;

namespace Meta.Seeder {
    public static class ValueMapper {
        public static object Map(object value, ColumnDataType dataType, EngineType engine) {
            value = MapValueForEngine(value, engine);
            return MapValueForNpgsql(value, dataType, engine);
            
        }
        private static object MapValueForEngine(object value, EngineType engine) {
            return value switch {
                SqlHierarchyId hid when engine != EngineType.SQLServer => hid.ToString(),
                _ => value
            };
        }
        private static object MapValueForNpgsql(object value, ColumnDataType dataType, EngineType engine) {
            return engine.IsPostgresEngine() ? HandleGeographyData(value, dataType) : value;
        }
        private static object HandleGeographyData(object value, ColumnDataType dataType) {
            // The type name check ignores case, and a null TypeName counts as no match.
            if (dataType.ColumnType == ColumnType.UserDefinedType && (dataType.TypeName?.Equals("GEOGRAPHY", StringComparison.OrdinalIgnoreCase) ?? false)) {
                return ConvertGeographyFormat(Convert.ToString(value));
            }

            return value;
        }

        private static string ConvertGeographyFormat(string geographyStr) {
            // Convert.ToString gives an empty string for null, and the null-conditional also
            // covers a direct null, so both end up returning empty.
            string cleaned = geographyStr?.Replace("SRID=4326;", string.Empty).Trim();
            if (cleaned == "NULL" || string.IsNullOrEmpty(cleaned)) {
                return string.Empty;
            }
            // Strips the outer slashes and joins the inner segments with dots, so "/1/3/" becomes
            // "1.3".
            return cleaned.Trim('/').Replace('/', '.');
        }
    }
}
