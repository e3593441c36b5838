/*
 * Represents a function return clause built on Subclause. It holds an optional data type and an
 * optional call specification, each parented on assignment and visited data type first.
 */
using Parser.Base;
namespace Parser.Omni.Ast;

/// <summary>
/// <c>RETURN TABLE ( column_list ) | RETURNS type EXTERNAL [NAME name] LANGUAGE CLR</c>
/// </summary>
public class ReturnClause(TextRange textRange) : Subclause(textRange)
{
    [Child]
    public DataTypeDefinition? DataType
    {
        get;
        init { field = value; value?.SetParentNode(this); }
    }

    [Child]
    public CallSpec? CallSpec
    {
        get;
        init { field = value; value?.SetParentNode(this); }
    }

    public override string NodeName => nameof(ReturnClause);

    /// <summary>
    /// Either child may be absent. When both are null, only the base call runs.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (DataType != null) visitor.Visit(DataType);
        if (CallSpec != null) visitor.Visit(CallSpec);

        base.AcceptChildren(ref visitor);
    }
}
