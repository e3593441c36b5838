/*
 * A Teradata GRANT: the grant items in order.
 */
using Parser.Base;
using Parser.Teradata;

/// <summary>
/// Holds ComplexReferenceNode children in an owned list made on first read. It visits the non-null
/// ones in order, then the base class.
/// </summary>
internal sealed class StatementBlockNode2 : Parser.Teradata.Ast.Statement
{
    private OwnedList<ComplexReferenceNode> _statements;

    public StatementBlockNode2(TextRange range) : base(range)
    {
    }

    [Child]
    internal OwnedList<ComplexReferenceNode> Statements => _statements ??= new OwnedList<ComplexReferenceNode>(this);

    public override string NodeName => nameof(StatementBlockNode2);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        // Reads the property, so walking a node without items allocates an empty list.
        foreach (var item in Statements)
            if (item != null)
                visitor.Visit(item);

        base.AcceptChildren(ref visitor);
    }
}
