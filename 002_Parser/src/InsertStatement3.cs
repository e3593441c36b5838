/*
 * Groups an insert target name, a source name and an ordered list of value items, each of which is
 * an AlterServiceOptionNode. The target and the source are single children that take this node as
 * their parent when assigned. The values list is created on first read. Visitors see the target,
 * then the source, then each non-null value.
 */
using System.Runtime.CompilerServices;
using Parser.Base;
using Parser.TSQL.Base.Ast;

internal sealed class InsertStatement3 : Statement
{
    /// <summary>
    /// Stays null until InsertValues is first read, so an insert with no values never allocates a
    /// list.
    /// </summary>
    private OwnedList<AlterServiceOptionNode> insertValues;
    private SimpleName insertTarget;
    private FullyQualifiedNameNode insertSource;

    [Child]
    internal SimpleName InsertTarget
    {
        get => insertTarget;
        set
        {
            insertTarget = value;
            value?.SetParentNode(this);
        }
    }
    [Child]
    internal FullyQualifiedNameNode InsertSource
    {
        get => insertSource;
        set
        {
            insertSource = value;
            value?.SetParentNode(this);
        }
    }
    [Child]
    internal OwnedList<AlterServiceOptionNode> InsertValues
    {
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get => insertValues ??= new(this);
    }

    public override string NodeName => StringResolver.GetString(-322552359);

    public InsertStatement3(TextRange range) : base(range)
    {
    }

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (insertTarget != null)
            visitor.Visit(insertTarget);
        if (insertSource != null)
            visitor.Visit(insertSource);
        if (insertValues != null)
            foreach (var child in insertValues)
                if (child != null)
                    visitor.Visit(child);
        base.AcceptChildren(ref visitor);
    }
}
