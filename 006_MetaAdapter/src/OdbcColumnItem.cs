/*
 * An ODBC column type that only forwards its name and engine.
 */
using Meta.Interfaces;
using MetaAdapter.Dbs.Odbc;

internal sealed class OdbcColumnItem : OdbcColumn
{
    public OdbcColumnItem(string name, IEngine engine) : base(name, engine)
    {
    }
}
