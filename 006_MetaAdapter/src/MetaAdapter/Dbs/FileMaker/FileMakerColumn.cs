/*
 * Gives FileMaker columns their own type without changing the ODBC column behaviour.
 */
namespace MetaAdapter.Dbs.FileMaker;

using Meta.Model;
using Meta.Interfaces;
using MetaAdapter.Dbs.Odbc;

public class FileMakerColumn : OdbcColumn
{
    public FileMakerColumn(string colName, IEngine engine) : base(colName, engine) { }
}
