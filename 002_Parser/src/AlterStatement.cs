/*
 * A T-SQL statement node pairing an optional simple-name target with an ordered list of
 * ConditionListNode actions. The target setter makes this statement the new node's parent, and the
 * action list is created and owned on first read. Visitors see the target first, then each
 * non-null action in list order.
 */
using Parser.Base;
using System.Runtime.CompilerServices;

internal sealed class AlterStatement(TextRange range) : Parser.TSQL.Base.Ast.Statement(range)
{
    private OwnedList<ConditionListNode>? _actions;
    private SimpleName? _target;

    [Parser.Base.Child]
    internal SimpleName? Target
    {
        get { return _target; }
        set
        {
            _target = value;
            value?.SetParentNode(this);
        }
    }

    [Parser.Base.Child]
    internal OwnedList<ConditionListNode> Actions
    {
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get { return _actions ??= new OwnedList<ConditionListNode>(this); }
    }

    public override string NodeName => StringResolver.GetString(-322555062);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Target != null)
            visitor.Visit(Target);

        if (Actions != null)
        {
            foreach (var child in Actions)
            {
                if (child is not null)
                    visitor.Visit(child);
            }
        }

        base.AcceptChildren(ref visitor);
    }
}
