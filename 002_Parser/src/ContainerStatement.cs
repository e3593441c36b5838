/*
 * Statement node naming a target through a FullyQualifiedNameNode and carrying a list of
 * StatisticsNode arguments and a list of SimpleName parameters. Traversal visits the target first,
 * then the arguments, then the parameters, then the base class, skipping anything null.
 */
using System.Runtime.CompilerServices;
using Parser.Base;
using Parser.TSQL.Base.Ast;

internal sealed class ContainerStatement : Statement
{
   private OwnedList<StatisticsNode> _arguments;
   private OwnedList<SimpleName> _parameters;
   private FullyQualifiedNameNode _targetName;

   public ContainerStatement(
      TextRange textRange) : base(textRange)
   {
   }

   [Child] internal FullyQualifiedNameNode TargetName
   {
      get => _targetName;
      // Makes the name node a child of this statement; null clears it.
      set
      {
         _targetName = value;
         value?.SetParentNode(this);
      }
   }

   /// <summary>
   /// Allocated on first read with this statement as owner; neither list has a setter, so their
   /// contents are changed in place.
   /// </summary>
   [Child] internal OwnedList<StatisticsNode> Arguments
   {
      [MethodImpl(MethodImplOptions.AggressiveInlining)]
      get => _arguments ??= new OwnedList<StatisticsNode>(this);
   }

   [Child] internal OwnedList<SimpleName> Parameters
   {
      [MethodImpl(MethodImplOptions.AggressiveInlining)]
      get => _parameters ??= new OwnedList<SimpleName>(this);
   }

   public override string NodeName => StringResolver.GetString(-322547391);

   public override void AcceptChildren<TVisitor>(
      ref TVisitor visitor)
   {
      if (TargetName is not null)
      {
         visitor.Visit(TargetName);
      }

      if (Arguments is not null)
      {
         foreach (StatisticsNode argument in Arguments)
         {
            if (argument is not null)
            {
               visitor.Visit(argument);
            }
         }
      }

      if (Parameters is not null)
      {
         foreach (SimpleName parameter in Parameters)
         {
            if (parameter is not null)
            {
               visitor.Visit(parameter);
            }
         }
      }

      base.AcceptChildren<TVisitor>(ref visitor);
   }
}
