/*
 * Redshift column type that reuses PostgresColumn unchanged.
 */
using Meta;
using Meta.Interfaces;
using Meta.Model;
using MetaAdapter.Dbs.Postgres;

namespace MetaAdapter.Dbs.RedShift
{
    public class RedShiftColumn : PostgresColumn
    {
        public RedShiftColumn(string colName, IEngine engine) : base(colName, engine)
        {
        }
    }
}
