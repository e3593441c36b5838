/*
 * Represents a DB2 BEGIN ... END compound block with optional start and end labels, an atomicity
 * setting and an ordered list of contained statements. AsOmniBlock converts it into a
 * dialect-neutral block. AcceptChildren visits both labels before the statements.
 */
using System.Linq;
using System.Runtime.CompilerServices;
using Parser.Base;
using Parser.Db2;
using Parser.Db2.Ast;

internal sealed class CompoundStatement9 : Statement, ILabelableStatement
{
   void ILabelableStatement.SetLabel(IdentifierExpression label) => Label = label;

   /// <summary>
   /// Plain value kept outside the tree: it is not visited and is not copied into the block that
   /// AsOmniBlock builds.
   /// </summary>
   private CompoundAtomicity _atomicity;
   private OwnedList<Statement>? _statements;
   private IdentifierExpression? _label;
   private IdentifierExpression? _endLabel;

   public CompoundStatement9(TextRange range) : base(range)
   {
   }

   /// <summary>
   /// Converts each statement with AsOmniStatement and drops the null results, so statements with
   /// no neutral form are left out while the rest keep their order; only the start label is carried
   /// over, and EndLabel is not copied.
   /// </summary>
   internal Parser.Omni.Ast.Block AsOmniBlock()
   {
      var res = new Parser.Omni.Ast.Block(TextRange)
      {
         Statements = Statements.Select(a => a.AsOmniStatement())
                                .Where(a => a is not null)
                                .ToArray(),
         Declare = null,
         CatchStatements = null,
         ExceptionHandler = null
      };

      if (Label is not null)
         res.Label = new Parser.Omni.Ast.Label(Label.TextRange) { Name = Label.ToOmniIdentifier() };

      return res;
   }


   internal CompoundAtomicity GetAtomicity() => _atomicity;
   internal void SetAtomicity(CompoundAtomicity a) => _atomicity = a;

   [Child]
   public IdentifierExpression? Label
   {
      get => _label;
      set
      {
         _label = value;
         value?.SetParentNode(this);
      }
   }

   [Child]
   internal IdentifierExpression? EndLabel
   {
      get => _endLabel;
      set
      {
         _endLabel = value;
         value?.SetParentNode(this);
      }
   }

   [Child]
   internal OwnedList<Statement> Statements
   {
      // Created on first read, so an empty block still yields an empty list rather than null, and
      // AsOmniBlock then produces an empty statement array.
      [MethodImpl(MethodImplOptions.AggressiveInlining)]
      get => _statements ??= new OwnedList<Statement>(this);
   }

   public override string NodeName => "BEGIN END";

   public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
   {
      if (Label is not null)
         visitor.Visit(Label);

      if (EndLabel is not null)
         visitor.Visit(EndLabel);

      if (Statements is not null)
         foreach (var a in Statements)
            if (a is not null)
               visitor.Visit(a);

      base.AcceptChildren(ref visitor);
   }
}
