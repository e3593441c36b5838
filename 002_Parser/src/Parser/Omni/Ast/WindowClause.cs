/*
 * Clause node whose items live in an OwnedList created on first read, with this node passed to it.
 * Items are added through the list because the property has no setter.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

using System.Runtime.CompilerServices;

public sealed class WindowClause(TextRange textRange) : AstNode(textRange)
{
    [Child] public OwnedList<WindowClauseItem> Items { [MethodImpl(MethodImplOptions.AggressiveInlining)]get=>field??=new(this); }

    
    public override string NodeName { get; } = nameof(WindowClause).ToUpper();

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        // Reading Items here allocates an empty list when none existed yet.
        if (Items is not null)
            foreach (var c in Items)
                if (c is not null)
                    visitor.Visit(c);

        base.AcceptChildren(ref visitor);
    }
}
