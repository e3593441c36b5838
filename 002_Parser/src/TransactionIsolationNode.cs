/*
 * Pairs an isolation type with an optional LockTableNode target; only the target is a child, so
 * visitors never see the isolation type.
 */
using Parser.Base;

internal sealed class TransactionIsolationNode : AstNode
{
   /// <summary>
   /// A plain value set through SetIsolationType; it holds the enum's default until that is called.
   /// </summary>
   private Parser.Db2.IsolationType _isolationType;
   private LockTableNode _target;

   public TransactionIsolationNode(
      TextRange textRange) : base(textRange)
   {
   }

   internal Parser.Db2.IsolationType GetIsolationType()
      => _isolationType;

   internal void SetIsolationType(Parser.Db2.IsolationType isolationType)
   {
      _isolationType = isolationType;
   }

   [Child] internal LockTableNode Target
   {
      get => _target;
      // Makes the new target's parent this node; assigning null just clears the field.
      set
      {
         _target = value;
         value?.SetParentNode(this);
      }
   }

   public override string NodeName => StringResolver.GetString(-322516557);

   public override void AcceptChildren<TVisitor>(
      ref TVisitor visitor)
   {
      if (Target is not null)
      {
         visitor.Visit(Target);
      }

      base.AcceptChildren<TVisitor>(ref visitor);
   }
}
