/*
 * Db2 context manager, built either from an engine and comparison mode or from a parent manager,
 * as the other dialects' context managers are.
 */
using Parser.Base.Binding;
using Parser.Base.Interfaces;
using Meta;

namespace Parser.Db2.Binding;

internal sealed class DB2BindingContext : BaseContextManager
{
	public DB2BindingContext(ISemanticSqlEngine engine, IdentifierComparisonMode cmpMode) : base(engine, cmpMode)
	{
	}

	public DB2BindingContext(DB2BindingContext parent) : base(parent)
	{
	}
}
