/*
 * A table or index option given as name = identifier (the index option, the LOCK option).
 */
using Parser.Base;

internal sealed class AssignedIdentifierOption : AstNode
{
    public AssignedIdentifierOption(TextRange textRange) : base(textRange)
    {
    }

    public override string NodeName => nameof(AssignedIdentifierOption);
}
