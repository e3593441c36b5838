/*
 * A table whose AddColumn override builds a Db2zOsColumn on the parent database's engine and
 * passes it to the base AddColumn overload.
 */
using Meta;
using Meta.Interfaces;
using Meta.Model;
using Util;

namespace MetaAdapter.Dbs.Db2.zOs
{
    public class Db2zOsTable : Table
    {
        public Db2zOsTable(QualifiedName name, IDatabase db)
            : base(name, db)
        {

        }

        public override TableColumn AddColumn(string colName)
        {
            return AddColumn(new Db2zOsColumn(colName, ParentDatabase.Engine));
        }
    }
}
