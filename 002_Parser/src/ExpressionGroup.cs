/*
 * A Teradata expression node that holds up to ten optional argument expressions in fixed numbered
 * slots. Each slot makes the assigned expression a child of this node. A walk visits the filled
 * slots from Argument1 to Argument10, skipping empty ones, and then hands off to the base
 * expression's children.
 */
using Parser.Base;

internal sealed class ExpressionGroup(TextRange range) : TeradataExpressionBase(range)
{
    /// <summary>
    /// Slots are independent: Argument2 may be null while Argument3 is set, and a visitor then sees
    /// Argument1 and Argument3 only, so the slot, not the visit index, identifies an argument.
    /// </summary>
    [Child] internal Parser.Teradata.Ast.Expression? Argument1 { get => field; set { field = value; value?.SetParentNode(this); } }
    [Child] internal Parser.Teradata.Ast.Expression? Argument2 { get => field; set { field = value; value?.SetParentNode(this); } }
    [Child] internal Parser.Teradata.Ast.Expression? Argument3 { get => field; set { field = value; value?.SetParentNode(this); } }
    [Child] internal Parser.Teradata.Ast.Expression? Argument4 { get => field; set { field = value; value?.SetParentNode(this); } }
    [Child] internal Parser.Teradata.Ast.Expression? Argument5 { get => field; set { field = value; value?.SetParentNode(this); } }
    [Child] internal Parser.Teradata.Ast.Expression? Argument6 { get => field; set { field = value; value?.SetParentNode(this); } }
    [Child] internal Parser.Teradata.Ast.Expression? Argument7 { get => field; set { field = value; value?.SetParentNode(this); } }
    [Child] internal Parser.Teradata.Ast.Expression? Argument8 { get => field; set { field = value; value?.SetParentNode(this); } }
    [Child] internal Parser.Teradata.Ast.Expression? Argument9 { get => field; set { field = value; value?.SetParentNode(this); } }
    [Child] internal Parser.Teradata.Ast.Expression? Argument10 { get => field; set { field = value; value?.SetParentNode(this); } }

    public override string NodeName => StringResolver.GetString(-322619760);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Argument1 != null) visitor.Visit(Argument1);
        if (Argument2 != null) visitor.Visit(Argument2);
        if (Argument3 != null) visitor.Visit(Argument3);
        if (Argument4 != null) visitor.Visit(Argument4);
        if (Argument5 != null) visitor.Visit(Argument5);
        if (Argument6 != null) visitor.Visit(Argument6);
        if (Argument7 != null) visitor.Visit(Argument7);
        if (Argument8 != null) visitor.Visit(Argument8);
        if (Argument9 != null) visitor.Visit(Argument9);
        if (Argument10 != null) visitor.Visit(Argument10);
        // The base class's children are visited after all ten slots, so they always come last in a
        // walk.
        base.AcceptChildren(ref visitor);
    }
}
