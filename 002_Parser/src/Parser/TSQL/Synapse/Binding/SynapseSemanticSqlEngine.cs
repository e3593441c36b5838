/*
 * Synapse semantic engine that only reports EngineType.Synapse and inherits everything else from
 * the T-SQL base.
 */
using Meta;
using Parser.Base.Interfaces;
using Parser.TSQL.Base;

namespace Parser.TSQL.Synapse.Binding
{
public sealed class SynapseSemanticSqlEngine : BaseTSqlSemanticEngine, ISemanticSqlEngine
	{
		public override EngineType Type
		{
			get
			{
				return EngineType.Synapse;
			}
		}
	}
}
