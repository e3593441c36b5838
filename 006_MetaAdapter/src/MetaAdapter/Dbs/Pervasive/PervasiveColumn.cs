/*
 * TableColumn subtype for Pervasive tables that passes the name and engine to the base.
 */
#nullable enable
using Meta.Interfaces;
using Meta.Model;
using System.Data.Common;

namespace MetaAdapter.Dbs.Pervasive;

public class PervasiveColumn : TableColumn
{
    public PervasiveColumn(string colName, IEngine engine) : base(colName, engine)
    {
    }
}
