/*
 * Describes the DB2 dialect to the shared engine: double quotes open and close identifiers, names
 * may be up to 255 characters long, and schemas are supported.
 */
using Meta;
using Parser.Base.Interfaces;

namespace Parser.Db2
{
	public class Db2SemanticSqlEngine: BaseEngine, ISemanticSqlEngine
	{
		public Db2SemanticSqlEngine()
		{
			
		}

		public override char	OpeningDelimiter	=> '"';
		public override char	ClosingDelimiter	=> '"';
		public override int		MaxIdentifierLength	=> 255;
		public override EngineType Type				=> EngineType.DB2Luw;
		public override bool SupportsSchemas		=> true;
		
		/// <summary>
		/// These explicit interface members are reachable only through an ISemanticSqlEngine
		/// reference, and each forwards to the BaseEngine method of the same name.
		/// </summary>
		string ISemanticSqlEngine.ExpandedIfNeeded(ObjectName objectName)					=> base.ExpandedIfNeeded(objectName);
		string ISemanticSqlEngine.ExpandedIfNeeded(FullyQualifiedName name)			=> base.ExpandedIfNeeded(name);
		string ISemanticSqlEngine.ExpandedIfNeeded(string identifier)						=> base.ExpandedIfNeeded(identifier);
		bool ISemanticSqlEngine.NamesMatch(FullyQualifiedName first, FullyQualifiedName second)			=> base.NamesMatch(first, second);

	}
}
