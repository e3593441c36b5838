/*
 * Table whose AddColumn creates InterbaseColumn instances from the parent database's engine, so
 * its columns render with Firebird DDL rules.
 */
namespace MetaAdapter.Dbs.InterBase;

using Meta;
using Meta.Model;

public class InterbaseTable(QualifiedName name, InterbaseDatabase db) : Table(name, db)
{
    public override TableColumn AddColumn(string colName)
    {
        return AddColumn(new InterbaseColumn(colName, ParentDatabase.Engine));
    }
}
