/*
 * Synapse context manager, built either from an engine and comparison mode plus a resolved string,
 * or from a parent manager.
 */
using Parser.Base.Binding;
using Parser.Base.Interfaces;
using Meta;

namespace Parser.TSQL.Synapse.Binding
{
public sealed class SynapseContextManager : BaseContextManager
	{
		public SynapseContextManager(ISemanticSqlEngine engine, IdentifierComparisonMode cmpMode) : base(engine, cmpMode, StringResolver.GetString(-322566374))
		{
		}

		public SynapseContextManager(SynapseContextManager parent) : base(parent)
		{
		}
	}
}
