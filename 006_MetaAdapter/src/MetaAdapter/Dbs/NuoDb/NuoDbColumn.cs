/*
 * Column type for the NuoDB engine that adds nothing to TableColumn.
 */
using Meta.Interfaces;
using Meta.Model;

namespace MetaAdapter.Dbs.NuoDb
{
    public class NuoDbColumn : TableColumn
    {
        public NuoDbColumn(string colName, IEngine engine)  : base(colName, engine)
        {

        }
    }
}
