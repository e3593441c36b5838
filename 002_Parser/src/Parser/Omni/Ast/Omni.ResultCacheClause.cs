/*
 * Node with no children or fields beyond its base node name.
 */
using Parser.Base;
namespace Parser.Omni.Ast;

public class ResultCacheClause(TextRange textRange) : AstNode(textRange)
{
    public override string NodeName => nameof(ResultCacheClause);
}
