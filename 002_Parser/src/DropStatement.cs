/*
 * Represents a DROP statement, exposed through IDrop: an if-exists flag plus an ordered list of
 * fully qualified target names. The flag is plain state and is never visited; only the targets
 * reach a visitor, in list order.
 */
using System.Runtime.CompilerServices;
using Parser.Base;
using Parser.Base.Interfaces.Ast;
using Parser.TSQL.Base.Ast;

internal sealed class DropStatement : Statement, IDrop
{
    private bool ifExists;
    /// <summary>
    /// Allocated lazily by DropTargets and stays null until the first read.
    /// </summary>
    private OwnedList<FullyQualifiedNameNode> dropTargets;

    internal bool IsIfExists() => ifExists;
    internal void SetIfExists(bool value) => ifExists = value;

    [Child]
    internal OwnedList<FullyQualifiedNameNode> DropTargets
    {
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get => dropTargets ??= new(this);
    }

    public override string NodeName => StringResolver.GetString(-322536559);

    public DropStatement(TextRange range) : base(range)
    {
    }

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (dropTargets != null)
            foreach (var child in dropTargets)
                if (child != null)
                    visitor.Visit(child);
        base.AcceptChildren(ref visitor);
    }
}
