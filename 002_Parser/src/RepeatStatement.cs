/*
 * DB2 REPEAT loop node with optional start and end labels, an until-condition and a body of
 * statements. ToOmniRepeat converts it to an OmniAst.Repeat by translating each part.
 * AcceptChildren walks the start label, condition, end label and then the body.
 */
using System.Linq;
using System.Runtime.CompilerServices;
using Parser.Base;
using Db2Ast = Parser.Db2.Ast;
using OmniAst = Parser.Omni.Ast;

internal sealed class RepeatStatement : Db2Ast.Statement, ILabelableStatement
{
   void ILabelableStatement.SetLabel(IdentifierExpression label) => StartLabel = label;

   private OwnedList<Db2Ast.Statement> _statements;
   private IdentifierExpression _startLabel;
   private Db2Ast.Expression _condition;
   private IdentifierExpression _endLabel;

   public RepeatStatement(
      TextRange textRange) : base(textRange)
   {
   }

   /// <summary>
   /// Condition is dereferenced without a null check, so it must be set before conversion; absent
   /// labels become null. Body statements whose AsOmniStatement returns null are dropped, so a body
   /// of three where one yields null gives an array of two, in the original order.
   /// </summary>
   internal OmniAst.Repeat ToOmniRepeat()
      => new OmniAst.Repeat(TextRange)
      {
         BeginLabel = StartLabel?.ToOmniIdentifier(),
         UntilCondition = Condition.AsOmniExpression(),
         Statements = Statements
            .Select(statement => statement.AsOmniStatement())
            .Where(statement => statement != null)
            .ToArray(),
         EndLabel = EndLabel?.ToOmniIdentifier()
      };

   /// <summary>
   /// Public, unlike the other children, and reparented to this node on assignment.
   /// </summary>
   [Child] public IdentifierExpression StartLabel
   {
      get => _startLabel;
      set
      {
         _startLabel = value;
         value?.SetParentNode(this);
      }
   }

   [Child] internal Db2Ast.Expression Condition
   {
      get => _condition;
      set
      {
         _condition = value;
         value?.SetParentNode(this);
      }
   }

   [Child] internal IdentifierExpression EndLabel
   {
      get => _endLabel;
      set
      {
         _endLabel = value;
         value?.SetParentNode(this);
      }
   }

   /// <summary>
   /// The body list is created on first read and owned by this statement; its order is kept both
   /// when visiting and when converting.
   /// </summary>
   [Child] internal OwnedList<Db2Ast.Statement> Statements
   {
      [MethodImpl(MethodImplOptions.AggressiveInlining)]
      get => _statements ??= new OwnedList<Db2Ast.Statement>(this);
   }

   public override string NodeName => StringResolver.GetString(-322515924);

   public override void AcceptChildren<TVisitor>(
      ref TVisitor visitor)
   {
      if (StartLabel is not null)
      {
         visitor.Visit(StartLabel);
      }

      if (Condition is not null)
      {
         visitor.Visit(Condition);
      }

      if (EndLabel is not null)
      {
         visitor.Visit(EndLabel);
      }

      if (Statements is not null)
      {
         foreach (Db2Ast.Statement statement in Statements)
         {
            if (statement is not null)
            {
               visitor.Visit(statement);
            }
         }
      }

      base.AcceptChildren<TVisitor>(ref visitor);
   }
}
