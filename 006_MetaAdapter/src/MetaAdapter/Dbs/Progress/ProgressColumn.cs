/*
 * Progress column type that adds nothing to TableColumn; ProgressDatabase.Creator registers it as
 * the Progress column factory.
 */
using Meta;
using Meta.Interfaces;
using Meta.Model;
using MetaAdapter.Dbs.Odbc;
using Util.Extensions;

namespace MetaAdapter.Dbs.Progress
{
    public class ProgressColumn : TableColumn
    {
        public ProgressColumn(string colName, IEngine engine) : base(colName, engine)
        {
        }
    }
}
