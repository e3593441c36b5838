/*
 * Groups a head DataTypeNode2, an optional argument expression and two owned lists, one of
 * identifiers and one of ColumnDefinition3 clauses, into a single node. Single children are
 * reparented by their setters, while the lists are created lazily with this node as owner. The
 * walk goes head, argument, each element, each clause, then the base class.
 */
using Parser.Base;
using Parser.Teradata.Ast;

internal sealed class ComplexReferenceNode : AstNode
{
    [Child]
    internal DataTypeNode2 Head
    {
        get => head;
        set
        {
            head = value;
            value?.SetParentNode(this);
        }
    }
    
    private DataTypeNode2 head;

    [Child]
    internal Expression Argument
    {
        get => argument;
        set
        {
            argument = value;
            value?.SetParentNode(this);
        }
    }
    
    private Expression argument;

    [Child]
    internal OwnedList<IdentifierNode> Elements => elements ??= new OwnedList<IdentifierNode>(this);
    private OwnedList<IdentifierNode> elements;

    [Child]
    internal OwnedList<ColumnDefinition3> Clauses => clauses ??= new OwnedList<ColumnDefinition3>(this);
    private OwnedList<ColumnDefinition3> clauses;

    public ComplexReferenceNode(TextRange range)
        : base(range)
    {
    }

    public override string NodeName => StringResolver.GetString(-322547467);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Head != null)
            visitor.Visit(Head);
        if (Argument != null)
            visitor.Visit(Argument);
        if (Elements != null)
        {
            foreach (var item in Elements)
                if (item != null)
                    visitor.Visit(item);
        }

        if (Clauses != null)
        {
            foreach (var item in Clauses)
                if (item != null)
                    visitor.Visit(item);
        }

        base.AcceptChildren(ref visitor);
    }
}
