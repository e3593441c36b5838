using Parser.Base;

namespace Parser.Omni.Ast;public class SubstitutableColumnClause:AstNode{public SubstitutableColumnClause(TextRange textRange):base(textRange){}[Child]public Identifier OnlyType{get;init{field=value;value?.SetParentNode(this);}}public SubstitutableColumnClauseType Type{get;init;}public bool HasElement{get;init;}public bool HasType{get;init;}public override string NodeName=>nameof(SubstitutableColumnClause);public override void AcceptChildren<TVisitor>(ref TVisitor visitor){if(OnlyType!=null){visitor.Visit(OnlyType);}base.AcceptChildren(ref visitor);}}
