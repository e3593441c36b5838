/*
 * A procedure call (EXECUTE/CALL): the procedure name, its parameters, the dynamic SQL expressions of an EXECUTE of a string, and the variable that receives the return status.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

/// <summary>
/// Models a procedure call statement. It holds a procedure name, a parameter array, a dynamic SQL
/// expression array and a return-status variable, and each init accessor makes this node the parent
/// of what it is given. AcceptChildren walks the children in that same order, skipping nulls.
/// </summary>
public sealed class ProcedureCall(TextRange textRange) : Statement(textRange)
{
    [Child] public FullName? ProcedureName { get; init { field = value; value?.SetParentNode(this); } }

    /// <summary>
    /// Parameters and DynamicSql are independent arrays, and both are visited whenever they are
    /// non-null. Null elements inside either array are skipped when parents are set and when the
    /// children are visited.
    /// </summary>
    [Child] public ProcedureCallParameter[]? Parameters { get; init { field = value; if (value != null) foreach (var item in value) item?.SetParentNode(this); } }

    [Child] public Expression[]? DynamicSql { get; init { field = value; if (value != null) foreach (var item in value) item?.SetParentNode(this); } }

    [Child] public Identifier? ReturnVariable { get; init { field = value; value?.SetParentNode(this); } }

    public override string NodeName => nameof(ProcedureCall);

    /// <summary>
    /// ReturnVariable is visited last, after both arrays, and only then is the base AcceptChildren
    /// called.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (ProcedureName is not null)
            visitor.Visit(ProcedureName);
        if (Parameters is not null)
            foreach (var item in Parameters)
                if (item is not null)
                    visitor.Visit(item);
        if (DynamicSql is not null)
            foreach (var item in DynamicSql)
                if (item is not null)
                    visitor.Visit(item);
        if (ReturnVariable is not null)
            visitor.Visit(ReturnVariable);

        base.AcceptChildren(ref visitor);
    }
}
