/*
 * The file clause of ALTER EXTERNAL LANGUAGE ... SET | ADD (the Version and Platform slots of
 * AlterExternalLanguageStatement). Its callers read nothing from it but its range.
 */
using Parser.Base;

internal sealed class ClauseNode : AstNode
{
    public ClauseNode(TextRange textRange) : base(textRange)
    {
    }

    public override string NodeName => nameof(ClauseNode);
}
