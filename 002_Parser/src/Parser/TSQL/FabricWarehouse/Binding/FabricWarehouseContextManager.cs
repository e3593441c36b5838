/*
 * Supplies the warehouse context manager, which adds nothing to BaseContextManager beyond passing
 * "tsql" to it and offering a constructor that builds from a parent manager.
 */
using Meta;
using Parser.Base.Binding;
using Parser.Base.Interfaces;

namespace Parser.TSQL.FabricWarehouse.Binding;

public sealed class FabricWarehouseContextManager : BaseContextManager
{
    // ---------------------------------------------------------------------
    // Construction
    // ---------------------------------------------------------------------

    public FabricWarehouseContextManager(ISemanticSqlEngine engine, IdentifierComparisonMode cmpMode)
        : base(engine, cmpMode, "tsql")
    {
    }

    /// <summary>
    /// Builds a manager from an existing one through the base parent constructor.
    /// </summary>
    public FabricWarehouseContextManager(FabricWarehouseContextManager parent) : base(parent)
    { }
}
