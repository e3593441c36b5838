/*
 * Holds a Teradata identifier target and an owned list of argument expressions that is created on
 * first access.
 */
using Parser.Base;
using Parser.Teradata.Ast;

internal sealed class ExpressionListNode2 : AstNode
{
    public ExpressionListNode2(TextRange location) : base(location) {}

    [Child]
    internal OwnedList<Expression> Arguments => field ?? (field = new(this));

    [Child]
    internal IdentifierNode? Target { get; set { field = value; value?.SetParentNode(this); } }

    public override string NodeName => StringResolver.GetString(-322620093);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if(Target != null) visitor.Visit(Target);
        // The target is visited before the arguments, even though the arguments are declared
        // first. Null list entries are skipped.
        if(Arguments != null) foreach(var child in Arguments)
        {
            if(child != null) visitor.Visit(child);
        }

        base.AcceptChildren(ref visitor);
    }
}
