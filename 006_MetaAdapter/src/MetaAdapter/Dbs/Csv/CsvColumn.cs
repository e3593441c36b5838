/*
 * A CSV source column that adds only a readable ToString, such as "Csv Column: Price".
 */
using MetaAdapter.Meta.Interfaces;
using MetaAdapter.Meta.Model;

namespace MetaAdapter.Dbs.Csv;

public class CsvColumn: TableColumn
{
    public CsvColumn(string colName, IEngine engine) : base(colName, engine) { }
    public override string ToString() => $"Csv Column: {Name}";
}
