/*
 * Declaration node whose items are visited in order before the base declaration's children.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class VariableDeclaration(TextRange textRange) : ItemDeclaration(textRange)
{
    /// <summary>
    /// Defaults to an empty array, so a node built without items visits none of its own. Each
    /// non-null item is linked to this node; null entries are skipped.
    /// </summary>
    [Child] public VariableDeclarationItem[] Items { get; init { field = value; if (value is not null) foreach (var i in value) i?.SetParentNode(this); } } = [];
    public override string NodeName { get; } = nameof(VariableDeclaration).ToUpper();

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Items is not null)
            foreach (var c in Items)
                if (c is not null)
                    visitor.Visit(c);

        base.AcceptChildren(ref visitor);
    }
}
