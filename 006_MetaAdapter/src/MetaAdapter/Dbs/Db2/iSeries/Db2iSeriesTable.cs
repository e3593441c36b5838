/*
 * A table whose AddColumn override wraps the given name in a Db2iSeriesColumn bound to the parent
 * database's engine, then hands it to the base AddColumn overload.
 */
using Meta;
using Meta.Interfaces;
using Meta.Model;
using Util;

namespace MetaAdapter.Dbs.Db2.iSeries
{
    public class Db2iSeriesTable : Table
    {
        public Db2iSeriesTable(QualifiedName name, IDatabase db)
            : base(name, db)
        {

        }

        public override TableColumn AddColumn(string colName)
        {
            return AddColumn(new Db2iSeriesColumn(colName, ParentDatabase.Engine));
        }
    }
}
