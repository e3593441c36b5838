using Parser.Base;
namespace Parser.Omni.Ast;public abstract class Subclause:AstNode{protected Subclause(TextRange textRange):base(textRange){}}
