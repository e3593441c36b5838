/*
 * Column type for the SybaseIq engine that takes all its behaviour from SybaseAsaColumn.
 */
using Meta.Interfaces;
using MetaAdapter.Dbs.SybaseAsa;

namespace MetaAdapter.Dbs.SybaseIq
{
    public class SybaseIqColumn : SybaseAsaColumn
    {
        public SybaseIqColumn(string colName, IEngine engine) : base(colName, engine)
        {
        }
    }
}
