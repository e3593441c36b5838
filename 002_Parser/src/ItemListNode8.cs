/*
 * One entry of the item list of the node in ast.cs that holds two names and a list of these.
 */
using Parser.Base;

internal sealed class ItemListNode8 : AstNode
{
    public ItemListNode8(TextRange textRange) : base(textRange)
    {
    }

    public override string NodeName => nameof(ItemListNode8);
}
