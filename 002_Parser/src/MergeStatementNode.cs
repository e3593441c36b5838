/*
 * Represents a merge statement whose target, source and filter are SimpleName children, with an
 * owned list of AssignmentNode4 actions. It derives from the T-SQL Statement base. Visitors see
 * target, source, filter and then each action in list order, with null entries skipped, before the
 * base class's children.
 */
using Parser.Base;

internal sealed class MergeStatementNode : Parser.TSQL.Base.Ast.Statement
{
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
    internal SimpleName Filter
    {
        get => filter;
        set
        {
            filter = value;
            value?.SetParentNode(this);
        }
    }
    
    private SimpleName filter;

    [Child]
    internal OwnedList<AssignmentNode4> Actions => actions ??= new OwnedList<AssignmentNode4>(this);
    private OwnedList<AssignmentNode4> actions;

    public MergeStatementNode(TextRange range)
        : base(range)
    {
    }

    public override string NodeName => StringResolver.GetString(-322555157);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Target != null)
            visitor.Visit(Target);
        if (Source != null)
            visitor.Visit(Source);
        if (Filter != null)
            visitor.Visit(Filter);
        if (Actions != null)
        {
            foreach (var item in Actions)
                if (item != null)
                    visitor.Visit(item);
        }

        base.AcceptChildren(ref visitor);
    }
}
