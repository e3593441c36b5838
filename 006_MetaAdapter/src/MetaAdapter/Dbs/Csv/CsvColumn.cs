/*
 * A CSV source column that adds only a readable ToString, such as "Csv Column: Price".
 */

using Meta.Interfaces;
using Meta.Model;
namespace MetaAdapter.Dbs.Csv;

public class CsvColumn: TableColumn
{
    public CsvColumn(string colName, IEngine engine) : base(colName, engine) { }
    public override string ToString() => $"Csv Column: {Name}";
}
