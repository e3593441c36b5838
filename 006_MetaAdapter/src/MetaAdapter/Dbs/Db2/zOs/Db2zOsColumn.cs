/*
 * A column that adds nothing to Db2Column; its constructor only forwards the name and engine.
 */
using Meta.Interfaces;

namespace MetaAdapter.Dbs.Db2.zOs
{
    public class Db2zOsColumn : Db2.Db2Column
    {
        public Db2zOsColumn(string colName, IEngine engine) : base(colName, engine) { }
    }
}
