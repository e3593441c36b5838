/*
 * Table for JSON files; columns added by name become JsonColumn objects of the parent database's
 * engine.
 */
using Meta;
using Meta.Model;

namespace MetaAdapter.Dbs.Json;

public class JsonTable : Table
{
    public JsonTable(QualifiedName name, JsonDatabase db)
        : base(name, db) { }

    public override TableColumn AddColumn(string colName) => AddColumn(new JsonColumn(colName, ParentDatabase.Engine));
}
