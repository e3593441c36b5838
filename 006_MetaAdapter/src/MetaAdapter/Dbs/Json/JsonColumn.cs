/*
 * JSON source column type that only overrides ToString, showing the name, column type and
 * precision.
 */
namespace MetaAdapter.Dbs.Json;

using Meta.Interfaces;
using Meta.Model;

public class JsonColumn(string colName, IEngine engine) : TableColumn(colName, engine)
{
    public override string ToString()
    {
        return $"[{Name}]:{DataType.ColumnType}:{DataType.Precision}";
    }
}
