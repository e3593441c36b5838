/*
 * Informix column type that adds nothing to TableColumn.
 */
using Meta.Interfaces;
using Meta.Model;

namespace MetaAdapter.Dbs.Informix;

public class InformixColumn : TableColumn
{
    public InformixColumn(string colName, IEngine engine) : base(colName, engine)
    {
    }
}
