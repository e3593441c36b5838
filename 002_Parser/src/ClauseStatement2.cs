/*
 * A T-SQL statement node with an optional simple-name target and a list of ConditionalNode2
 * clauses. Setting Target makes this statement the new node's parent, and the clause list is
 * created and owned on first read. Visiting goes target, then each non-null clause, then the base
 * statement's children.
 */
using Parser.Base;
using System.Runtime.CompilerServices;

internal sealed class ClauseStatement2(TextRange range) : Parser.TSQL.Base.Ast.Statement(range)
{
    private OwnedList<ConditionalNode2>? _clauses;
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
    internal OwnedList<ConditionalNode2> Clauses
    {
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get { return _clauses ??= new OwnedList<ConditionalNode2>(this); }
    }

    public override string NodeName => StringResolver.GetString(-322555760);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Target != null)
            visitor.Visit(Target);

        // The getter creates the list when it is missing, so this reads an empty list rather than
        // skipping when no clauses were added.
        if (Clauses != null)
        {
            foreach (var child in Clauses)
            {
                if (child is not null)
                    visitor.Visit(child);
            }
        }

        base.AcceptChildren(ref visitor);
    }
}
