/*
 * Represents a create-queue statement with source and target names, an on/off condition and an
 * owned list of ColumnAlterStatement options. Single children are reparented by their setters, and
 * the list is created lazily with this node as owner. Visitors see source, target, condition and
 * then each non-null option before the base class.
 */
using Parser.Base;

internal sealed class CreateQueueStatementNode : Parser.TSQL.Base.Ast.Statement
{
    [Child]
    internal SimpleName Source
    {
        get => source;
        set
        {
            source = value;
            value?.SetParentNode(this);
        }
    }
    
    private SimpleName source;

    [Child]
    internal SimpleName Target
    {
        get => target;
        set
        {
            target = value;
            value?.SetParentNode(this);
        }
    }
    
    private SimpleName target;

    [Child]
    internal OnOffOptionNode Condition
    {
        get => condition;
        set
        {
            condition = value;
            value?.SetParentNode(this);
        }
    }
    
    private OnOffOptionNode condition;

    [Child]
    internal OwnedList<ColumnAlterStatement> Options => options ??= new OwnedList<ColumnAlterStatement>(this);
    private OwnedList<ColumnAlterStatement> options;

    public CreateQueueStatementNode(TextRange range)
        : base(range)
    {
    }

    public override string NodeName => StringResolver.GetString(-322573201);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Source != null)
            visitor.Visit(Source);
        if (Target != null)
            visitor.Visit(Target);
        if (Condition != null)
            visitor.Visit(Condition);
        if (Options != null)
        {
            foreach (var item in Options)
                if (item != null)
                    visitor.Visit(item);
        }

        base.AcceptChildren(ref visitor);
    }
}
