/*
 * Syntax tree node for CREATE SYNONYM, holding the new synonym's qualified name and the qualified
 * name of the object it points to. It exposes the synonym name as the declared object with the
 * Synonym metadata type, and visits the synonym name before the target.
 */
using Meta;
using Parser.Base;
using Parser.Base.Interfaces.Ast;
using Parser.TSQL.Base.Ast;

internal sealed class CreateSynonymStatement : Statement, ICreateSynonym, IObjectDeclaration, IStatement
{
   private FullyQualifiedNameNode? _synonymName;
   private FullyQualifiedNameNode? _targetName;

   public CreateSynonymStatement(TextRange range) : base(range)
   {
   }

   [Child]
   internal FullyQualifiedNameNode? SynonymName
   {
      get => _synonymName;
      set
      {
         _synonymName = value;
         value?.SetParentNode(this);
      }
   }

   [Child]
   internal FullyQualifiedNameNode? TargetName
   {
      get => _targetName;
      set
      {
         _targetName = value;
         value?.SetParentNode(this);
      }
   }

   /// <summary>
   /// Returns the raw property, so the declared name is null until SynonymName has been set.
   /// </summary>
   public IFullName DeclaredName => SynonymName;
   public MetadataObjectType ObjectType => MetadataObjectType.Synonym;

   public override string NodeName => "Create Synonym";

   public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
   {
      if (SynonymName is not null)
         visitor.Visit(SynonymName);

      if (TargetName is not null)
         visitor.Visit(TargetName);

      base.AcceptChildren(ref visitor);
   }
}
