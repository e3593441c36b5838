/*
 * Synapse semantic engine that only reports EngineType.Synapse and inherits everything else from
 * the T-SQL base.
 */
using Meta;
using Parser.TSQL.Base;

namespace Parser.TSQL.Synapse.Binding
{
public sealed class SynapseSemanticSqlEngine : BaseTSqlSemanticEngine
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
