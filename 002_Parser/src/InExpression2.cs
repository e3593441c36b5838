/*
 * Represents a DB2 IN test: an operand checked against either a subquery or a list of value
 * expressions. A negation flag and a pattern kind are kept as plain values outside the tree. The
 * Operand and Subquery setters attach their child to this node, and the Values list is created on
 * first read, owned by this node. AcceptChildren visits the operand, then the subquery, then each
 * non-null list entry, and finally the base children.
 */
using System.Runtime.CompilerServices;
using Parser.Base;
using Parser.Db2;
using Parser.Db2.Ast;

internal sealed class InExpression2 : Expression
{
   /// <summary>
   /// Plain flag, not a child node, so visitors never see it; read and set only through GetNegated
   /// and SetNegated.
   /// </summary>
   private bool _negated;
   private InPatternType _type;
   private OwnedList<Expression>? _values;
   private Expression? _operand;
   private FullSelectNode? _subquery;

   public InExpression2(TextRange range) : base(range)
   {
   }

   /// <summary>
   /// Gets the negation flag.
   /// </summary>
   internal bool GetNegated() => _negated;

   /// <summary>
   /// Sets the negation flag.
   /// </summary>
   internal void SetNegated(bool a) => _negated = a;

   /// <summary>
   /// Gets <see cref="InPatternType"/> value.
   /// </summary>
   internal InPatternType GetPatternType() => _type;

   /// <summary>
   /// Sets <see cref="InPatternType"/> value.
   /// </summary>
   internal void SetPatternType(InPatternType a) => _type = a;

#region Syntax Tree

   [Child]
   internal Expression? Operand
   {
      get => _operand;
      set
      {
         _operand = value;
         value?.SetParentNode(this);
      }
   }

   [Child]
   internal FullSelectNode? Subquery
   {
      get => _subquery;
      set
      {
         _subquery = value;
         value?.SetParentNode(this);
      }
   }

   [Child]
   internal OwnedList<Expression> Values
   {
      // Lazily allocated, so a node that uses the subquery form never builds a list; reading the
      // property always yields a list, so callers can add values to it directly.
      [MethodImpl(MethodImplOptions.AggressiveInlining)]
      get => _values ??= new OwnedList<Expression>(this);
   }

#endregion


#region AST

   public override string NodeName => "Array Clause";

   public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
   {
      if (Operand is not null)
         visitor.Visit(Operand);

      if (Subquery is not null)
         visitor.Visit(Subquery);

      if (Values is not null)
         foreach (var a in Values)
            if (a is not null)
               visitor.Visit(a);

      base.AcceptChildren(ref visitor);
   }

#endregion
}
