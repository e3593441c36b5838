/*
 * Marks a zone map refresh clause; it declares no child nodes and only reports its node name.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class ZonemapRefreshClause : AstNode
{
    public ZonemapRefreshClause(TextRange textRange)
        : base(textRange)
    {
    }

    public override string NodeName => NodeNameProvider.GetString(-322546449);
}
