using Parser.Base;

namespace Parser.Omni.Ast;public class StorageClause:AstNode{public StorageClause(TextRange textRange):base(textRange){}[Child]public StorageClauseItem[] Items{get;init{field=value;if(value!=null){foreach(StorageClauseItem item in value){item?.SetParentNode(this);}}}}public override string NodeName=>nameof(StorageClause);public override void AcceptChildren<TVisitor>(ref TVisitor visitor){if(Items!=null){foreach(StorageClauseItem item in Items){if(item!=null){visitor.Visit(item);}}}base.AcceptChildren(ref visitor);}}
