/*
 * Holds an update statement's source name and predicate expression, an owned list of PairNode8
 * columns and an owned list of FullyQualifiedNameNode assignments. Both lists are created lazily
 * with this node as owner. The visitor sees source, predicate, every column and then every
 * assignment, skipping nulls, before the base class.
 */
using Parser.Base;

internal sealed class UpdateStatementNode : AstNode
{
    [Child]
    internal FullyQualifiedNameNode Source
    {
        get => source;
        set
        {
            source = value;
            value?.SetParentNode(this);
        }
    }
    
    private FullyQualifiedNameNode source;

    [Child]
    internal SqlExpression Predicate
    {
        get => predicate;
        set
        {
            predicate = value;
            value?.SetParentNode(this);
        }
    }
    
    private SqlExpression predicate;

    [Child]
    internal OwnedList<PairNode8> Columns => columns ??= new OwnedList<PairNode8>(this);
    private OwnedList<PairNode8> columns;

    [Child]
    internal OwnedList<FullyQualifiedNameNode> Assignments => assignments ??= new OwnedList<FullyQualifiedNameNode>(this);
    private OwnedList<FullyQualifiedNameNode> assignments;

    public UpdateStatementNode(TextRange range)
        : base(range)
    {
    }

    public override string NodeName => StringResolver.GetString(-322559140);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Source != null)
            visitor.Visit(Source);
        if (Predicate != null)
            visitor.Visit(Predicate);
        if (Columns != null)
        {
            foreach (var item in Columns)
                if (item != null)
                    visitor.Visit(item);
        }

        if (Assignments != null)
        {
            foreach (var item in Assignments)
                if (item != null)
                    visitor.Visit(item);
        }

        base.AcceptChildren(ref visitor);
    }
}
