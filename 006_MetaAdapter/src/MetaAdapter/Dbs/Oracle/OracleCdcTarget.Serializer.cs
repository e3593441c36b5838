/*
 * The JSON serializer context of OracleCdcTarget's table descriptions, which OracleDatabase
 * creates at connect time (OracleDatabase.SetSerializerOptions) so that the first CDC use
 * doesn't pay for it.
 */
using System.Text.Json.Serialization;
using Meta.Cdc;

namespace MetaAdapter.Dbs.Oracle;

public partial class OracleCdcTarget
{
    [JsonSerializable(typeof(CdcTargetTableInfo[]))]
    internal partial class TableInfoSerializerContext : JsonSerializerContext
    {
    }
}
