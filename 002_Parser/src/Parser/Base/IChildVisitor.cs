/*
 * Contract of the struct visitors that AstNode.AcceptChildren hands each direct child to.
 */
namespace Parser.Base;

public interface IChildVisitor
{
    void Visit(AstNode child);
}
