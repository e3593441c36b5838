/*
 * Warehouse semantic engine that only reports EngineType.FabricWarehouse and inherits everything
 * else from the T-SQL base (written after the Synapse engine for FabricWarehouseBinder's master
 * context, which names it).
 */
using Meta;
using Parser.Base.Interfaces;
using Parser.TSQL.Base;

namespace Parser.TSQL.FabricWarehouse.Binding;

public sealed class FabricWarehouseSemanticSqlEngine : BaseTSqlSemanticEngine, ISemanticSqlEngine
{
    public override EngineType Type => EngineType.FabricWarehouse;
}
