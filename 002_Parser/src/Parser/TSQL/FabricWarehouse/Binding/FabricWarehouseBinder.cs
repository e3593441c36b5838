/*
 * Builds a binder whose context is either the one passed in or a new one over the shared master
 * context, then takes the binder's scope from that context.
 */
using System.Collections.Generic;
using Parser.Base.Binding;

namespace Parser.TSQL.FabricWarehouse.Binding;

/// <summary>
/// FabricWarehouse specific binder for semantic analysis.
/// Extends the base binder with a FabricWarehouse specific context.
/// </summary>
public partial class FabricWarehouseBinder : Parser.Base.Binding.BaseBinder
{
    /// <summary>
    /// Starts empty for each binder, even when the context is reused.
    /// </summary>
    private readonly List<SemanticError> semanticErrors = new List<SemanticError>();

    /// <summary>
    /// Initializes a new instance of the FabricWarehouseBinder class.
    /// </summary>
    /// <param name="context">Optional existing FabricWarehouse context manager to reuse.</param>
    public FabricWarehouseBinder(FabricWarehouseContextManager context = null)
    {
        Context = context ?? new FabricWarehouseContextManager(SharedMasterContext);
        // Must run after Context is assigned, since it reads Context.Scope.
        Scope = Context.Scope;
    }
}
