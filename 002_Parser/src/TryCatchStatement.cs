/*
 * Teradata syntax tree node with two identifier children, TryBlock and CatchBlock, and an ordered
 * list of body statements that is created on first access and owned by this node. AcceptChildren
 * visits the two identifiers before the statements, skipping unset or null entries, and then the
 * base children.
 */
using System.Runtime.CompilerServices;
using Parser.Base;
using Parser.Teradata.Ast;

internal sealed class TryCatchStatement : Statement
{
   private OwnedList<Statement>? _bodyStatements;
   private IdentifierNode? _tryBlock;
   private IdentifierNode? _catchBlock;

   public TryCatchStatement(TextRange range) : base(range)
   {
   }

   [Child]
   internal IdentifierNode? TryBlock
   {
      get => _tryBlock;
      set
      {
         _tryBlock = value;
         // Attaching the parent lets passes that start from the identifier find this statement;
         // the node it replaces is left untouched.
         value?.SetParentNode(this);
      }
   }

   [Child]
   internal IdentifierNode? CatchBlock
   {
      get => _catchBlock;
      set
      {
         _catchBlock = value;
         value?.SetParentNode(this);
      }
   }

   [Child]
   internal OwnedList<Statement> BodyStatements
   {
      // Created on first read, so a node without body statements allocates no list, and callers
      // may add statements without a null check.
      [MethodImpl(MethodImplOptions.AggressiveInlining)]
      get => _bodyStatements ??= new OwnedList<Statement>(this);
   }

   public override string NodeName => "Try Catch";

   public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
   {
      if (TryBlock is not null)
         visitor.Visit(TryBlock);

      if (CatchBlock is not null)
         visitor.Visit(CatchBlock);

      if (BodyStatements is not null)
         foreach (var a in BodyStatements)
            if (a is not null)
               visitor.Visit(a);

      base.AcceptChildren(ref visitor);
   }
}
