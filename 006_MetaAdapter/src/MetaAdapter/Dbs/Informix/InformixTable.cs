/*
 * An Informix table whose AddColumn builds InformixColumn objects bound to the parent database's
 * engine.
 */
namespace MetaAdapter.Dbs.Informix
{
	using Meta;
	using Meta.Model;

	public class InformixTable : Table
	{
		public InformixTable(QualifiedName name, InformixDatabase db) : base(name, db) { }
		public override TableColumn AddColumn(string colName) =>
			AddColumn(new InformixColumn(colName, ParentDatabase.Engine));
	}
}
