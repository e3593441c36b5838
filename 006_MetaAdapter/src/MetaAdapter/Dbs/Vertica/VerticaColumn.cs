/*
 * Vertica column type that adds nothing to TableColumn beyond its constructor.
 */
using System.Text.Json.Serialization;
using Meta.Interfaces;
using Meta.Model;

namespace MetaAdapter.Dbs.Vertica;

public class VerticaColumn : TableColumn
{
    public VerticaColumn(string colName, IEngine engine) : base(colName, engine) { }
}
