/*
 * One index option of a CREATE INDEX (Statement.CreateIndex ExtraItems).
 */
using Parser.Base;

internal sealed class IndexOptions : AstNode
{
    public IndexOptions(TextRange textRange) : base(textRange)
    {
    }

    public override string NodeName => nameof(IndexOptions);
}
