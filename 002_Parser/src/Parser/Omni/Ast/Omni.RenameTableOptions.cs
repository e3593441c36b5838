/*
 * Empty class with no members, not derived from AstNode, and holding no state.
 */
namespace Parser.Omni.Ast;

public sealed class RenameTableOptions()
{
}
