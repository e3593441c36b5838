/*
 * A column type for DBF tables that adds nothing to TableColumn and only forwards the name and
 * engine.
 */
using Meta.Interfaces;
using Meta.Model;

namespace MetaAdapter.Dbs.Dbf
{
    public class DbfColumn : TableColumn
    {
        public DbfColumn(string colName, IEngine engine)
            : base(colName, engine)
        { }
    }
}
