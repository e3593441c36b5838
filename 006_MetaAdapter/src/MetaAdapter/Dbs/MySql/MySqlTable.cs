/*
 * The MySQL table model, whose added columns are MySqlColumn objects.
 */
using Meta;
using Meta.Model;

namespace MetaAdapter.Dbs.MySql;

public class MySqlTable : Table
{
    public MySqlTable(QualifiedName name, MySqlDatabase db) : base(name, db)
    {
    }

    public override TableColumn AddColumn(string colName) => AddColumn(new MySqlColumn(colName, ParentDatabase.Engine));
}
