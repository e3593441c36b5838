/*
 * Partition range node combining a PartitionRangeType value, an optional SimpleName boundary and a
 * list of SqlExpression values. The range type is plain data kept outside the child tree. Visitors
 * see the boundary first and then the values in list order.
 */
using System.Runtime.CompilerServices;
using Parser.Base;
using Parser.TSQL.Base;

internal sealed class PartitionRangeNode2 : AstNode
{
   /// <summary>
   /// Accessed only through GetRangeType and SetRangeType; it holds the enum default until set.
   /// </summary>
   private PartitionRangeType _rangeType;
   private OwnedList<SqlExpression> _values;
   private SimpleName _boundary;

   public PartitionRangeNode2(
      TextRange textRange) : base(textRange)
   {
   }

   internal PartitionRangeType GetRangeType()
      => _rangeType;

   internal void SetRangeType(PartitionRangeType rangeType)
   {
      _rangeType = rangeType;
   }

   [Child] internal SimpleName Boundary
   {
      get => _boundary;
      set
      {
         _boundary = value;
         value?.SetParentNode(this);
      }
   }

   /// <summary>
   /// Created lazily with this node as owner; null entries are skipped when visiting.
   /// </summary>
   [Child] internal OwnedList<SqlExpression> Values
   {
      [MethodImpl(MethodImplOptions.AggressiveInlining)]
      get => _values ??= new OwnedList<SqlExpression>(this);
   }

   public override string NodeName => StringResolver.GetString(-322563091);

   public override void AcceptChildren<TVisitor>(
      ref TVisitor visitor)
   {
      if (Boundary is not null)
      {
         visitor.Visit(Boundary);
      }

      if (Values is not null)
      {
         foreach (SqlExpression value in Values)
         {
            if (value is not null)
            {
               visitor.Visit(value);
            }
         }
      }

      base.AcceptChildren<TVisitor>(ref visitor);
   }
}
