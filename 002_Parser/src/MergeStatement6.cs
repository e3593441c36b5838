/*
 * Represents a merge statement as a target name, a source name, a condition node and an ordered
 * list of clause nodes. Each setter attaches the assigned node to this statement. The clause list
 * is created on first read, with the statement as its owner.
 */
using System.Runtime.CompilerServices;
using Parser.Base;
using Parser.TSQL.Base.Ast;

internal sealed class MergeStatement6 : Statement
{
    private OwnedList<SingleChildNode3>? _clauses;
    private SimpleName? _target;
    private SimpleName? _source;
    private OnOffOptionNode? _condition;

    public MergeStatement6(TextRange textRange) : base(textRange)
    {
    }

    [Child]
    internal SimpleName? Target
    {
        get => _target;
        set
        {
            _target = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal SimpleName? Source
    {
        get => _source;
        set
        {
            _source = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal OnOffOptionNode? Condition
    {
        get => _condition;
        set
        {
            _condition = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal OwnedList<SingleChildNode3> Clauses
    {
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get => _clauses ??= new OwnedList<SingleChildNode3>(this);
    }

    public override string NodeName => StringResolver.GetString(-322553923);

    /// <summary>
    /// Visits the target, source and condition when each is set, then each non-null clause in list
    /// order, then the base class's children. Reading Clauses here creates the list if it was never
    /// used.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Target != null) visitor.Visit(Target);
        if (Source != null) visitor.Visit(Source);
        if (Condition != null) visitor.Visit(Condition);
        if (Clauses != null)
            foreach (var child in Clauses)
            {
                if (child != null) visitor.Visit(child);
            }

        base.AcceptChildren(ref visitor);
    }
}
