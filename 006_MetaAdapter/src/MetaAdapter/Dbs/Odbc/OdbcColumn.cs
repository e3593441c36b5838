/*
 * Gives ODBC sources a column type built directly on the shared TableColumn.
 */
using Meta;
using Meta.Interfaces;
using Meta.Model;

namespace MetaAdapter.Dbs.Odbc {

    public class OdbcColumn : TableColumn {
        public OdbcColumn(string colName, IEngine engine) : base(colName, engine) { }
    }
}
