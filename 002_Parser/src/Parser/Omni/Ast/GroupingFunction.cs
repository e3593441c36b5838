/*
 * Names the GROUPING call node; its single argument and its traversal come entirely from
 * SingleParameterFunction.
 */
namespace Parser.Omni.Ast;

/// <summary>
/// GROUPING function.
/// </summary>
public sealed class GroupingFunction : SingleParameterFunction
{
    public GroupingFunction(TextRange textRange)
        : base(textRange)
    {
    }

    public override string NodeName => nameof(GroupingFunction);
}
