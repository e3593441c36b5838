/*
 * Stores a dynamic SQL statement as an output flag, five single child slots and two owned lists of
 * arguments and parameters. Single children are linked to this node when assigned, and each list
 * is created on first read with this node as its owner. ToOmniStatement turns the node into an
 * ExecuteDynamicSql statement built from Expression alone. AcceptChildren visits Sql, Expression,
 * LeftPart, RightPart and TailExpression, then each argument and each parameter, and finally the
 * base children.
 */
using System.Runtime.CompilerServices;
using Parser.Base;
using Parser.Db2.Ast;

internal sealed class DynamicSqlStatement : Parser.Db2.Ast.Statement
{
   /// <summary>
   /// A plain flag rather than a child, so it defaults to false and is not visited.
   /// </summary>
   private bool _isOutput;
   private OwnedList<Expression> _arguments;
   private OwnedList<QualifiedName2> _parameters;
   private IdentifierExpression _sql;
   private Expression _expression;
   private QualifiedName2 _leftPart;
   private QualifiedName2 _rightPart;
   private Expression _tailExpression;

   public DynamicSqlStatement(TextRange range) : base(range)
   {
   }

   /// <summary>
   /// Returns null when Expression is unset. Otherwise the new statement takes this node's
   /// TextRange and the converted Expression, and Sql, the other parts, both lists and the output
   /// flag are not carried into it.
   /// </summary>
   internal Parser.Omni.Ast.Statement ToOmniStatement()
   {
      if (Expression != null)
         return new Parser.Omni.Ast.ExecuteDynamicSql(TextRange) { Expression = Expression.AsOmniExpression() };
      return null;
   }

   internal bool GetIsOutput()
   {
      return _isOutput;
   }

   internal void SetIsOutput(bool value)
   {
      _isOutput = value;
   }

   [Child]
   internal IdentifierExpression Sql
   {
      get => _sql;
      set
      {
         _sql = value;
         value?.SetParentNode(this);
      }
   }

   [Child]
   internal Expression Expression
   {
      get => _expression;
      set
      {
         _expression = value;
         value?.SetParentNode(this);
      }
   }

   [Child]
   internal QualifiedName2 LeftPart
   {
      get => _leftPart;
      set
      {
         _leftPart = value;
         value?.SetParentNode(this);
      }
   }

   [Child]
   internal QualifiedName2 RightPart
   {
      get => _rightPart;
      set
      {
         _rightPart = value;
         value?.SetParentNode(this);
      }
   }

   [Child]
   internal Expression TailExpression
   {
      get => _tailExpression;
      set
      {
         _tailExpression = value;
         value?.SetParentNode(this);
      }
   }

   [Child]
   internal OwnedList<Expression> Arguments
   {
      // The list is created on first read, so Arguments is never null and the null check in
      // AcceptChildren always passes.
      [MethodImpl(MethodImplOptions.AggressiveInlining)]
      get => _arguments ??= new OwnedList<Expression>(this);
   }

   [Child]
   internal OwnedList<QualifiedName2> Parameters
   {
      [MethodImpl(MethodImplOptions.AggressiveInlining)]
      get => _parameters ??= new OwnedList<QualifiedName2>(this);
   }

   public override string NodeName => StringResolver.GetString(-322514231);

   public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
   {
      if (Sql != null)
         visitor.Visit(Sql);
      if (Expression != null)
         visitor.Visit(Expression);
      if (LeftPart != null)
         visitor.Visit(LeftPart);
      if (RightPart != null)
         visitor.Visit(RightPart);
      if (TailExpression != null)
         visitor.Visit(TailExpression);
      if (Arguments != null)
      {
         foreach (Expression argument in Arguments)
         {
            if (argument != null)
               visitor.Visit(argument);
         }
      }
      if (Parameters != null)
      {
         foreach (QualifiedName2 parameter in Parameters)
         {
            if (parameter != null)
               visitor.Visit(parameter);
         }
      }
      base.AcceptChildren(ref visitor);
   }
}
