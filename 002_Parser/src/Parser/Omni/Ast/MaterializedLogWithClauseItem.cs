using Parser.Base;

namespace Parser.Omni.Ast;

/// <summary>
/// Holds only a MaterializedLogWithClauseItemType value and declares no child nodes, so the
/// inherited child walk applies unchanged.
/// </summary>
public sealed class MaterializedLogWithClauseItem(TextRange textRange) : AstNode(textRange)
{
    public MaterializedLogWithClauseItemType Type { get; init; }
    public override string NodeName => NodeNameProvider.GetString(-322540362);
}
