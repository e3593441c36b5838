/*
 * A table function source with its alias (STRING_SPLIT, a full-text table, IDENTITY): the AnnotationNode of the node that holds it.
 */
using Parser.Base;

internal sealed class AssignmentNode3 : AstNode
{
    public AssignmentNode3(TextRange textRange) : base(textRange)
    {
    }

    public override string NodeName => nameof(AssignmentNode3);
}
