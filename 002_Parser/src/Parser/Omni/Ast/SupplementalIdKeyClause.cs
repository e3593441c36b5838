using Parser.Base;
namespace Parser.Omni.Ast;public sealed class SupplementalIdKeyClause:AstNode{public SupplementalIdKeyClause(TextRange textRange):base(textRange){}public bool All{get;init;}public bool PrimaryKey{get;init;}public bool Unique{get;init;}public bool ForeignKey{get;init;}public override string NodeName=>nameof(SupplementalIdKeyClause);}
