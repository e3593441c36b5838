/*
 * Column type for the Teradata engine that adds nothing to TableColumn.
 */
using Meta.Interfaces;
using Meta.Model;

namespace MetaAdapter.Dbs.Teradata
{
    public class TeradataColumn : TableColumn
    {
        public TeradataColumn(string colName, IEngine engine) : base(colName, engine)
        {
        }
    }
}
