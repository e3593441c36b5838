/*
 * The FileMaker table that FileMakerDatabase.NewTable builds; its columns are
 * FileMakerColumn objects.
 */
using Meta;
using Meta.Model;
using MetaAdapter.Dbs.Odbc;

namespace MetaAdapter.Dbs.FileMaker;

public class FileMakerTable(QualifiedName name, FileMakerDatabase db) : OdbcTable(name, db)
{
    public override TableColumn AddColumn(string colName) => AddColumn(new FileMakerColumn(colName, ParentDatabase.Engine));
}
