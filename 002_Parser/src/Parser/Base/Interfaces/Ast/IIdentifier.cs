/*
 * A single-part name node that the binder resolves: its name as written, its parent node, plus the
 * name-node members (binding info, range).
 */
namespace Parser.Base.Interfaces.Ast;

public interface IIdentifier : INameNode
{
    string Name { get; }

    AstNode ParentNode { get; }
}
