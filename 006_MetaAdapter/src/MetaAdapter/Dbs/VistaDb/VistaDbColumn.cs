/*
 * Represents a table column for the VistaDB engine and adds nothing beyond the base TableColumn
 * constructor.
 */
using Meta;
using Meta.Interfaces;

namespace MetaAdapter.Dbs.VistaDb
{
    public class VistaDbColumn : Meta.Model.TableColumn
    {
        public VistaDbColumn(string colName, IEngine engine) : base(colName, engine)
        {}
    }
}
