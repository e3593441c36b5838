/*
 * Statement node with nine single-node operands and seven child lists typed from backup-related
 * nodes such as devices, log nodes, file or filegroup specs and options. Setters and list owners
 * tie every child to this statement as its parent. AcceptChildren walks them all in one fixed
 * order: the operands from first to ninth, then each list in declaration order, then the base
 * class. Null operands and null list entries are skipped, so a partly filled statement can still
 * be traversed.
 */
using System.Runtime.CompilerServices;
using Parser.Base;
using Parser.TSQL.Base.Ast;

internal sealed class CompoundStatement5 : Statement
{
   /// <summary>
   /// Each list field stays null until its property is first read; the property then allocates it
   /// with this statement as owner.
   /// </summary>
   private OwnedList<BackupDeviceNode> _clauses;
   private OwnedList<BackupLogNode> _conditions;
   private OwnedList<FileOrFilegroupSpec> _assignments;
   private OwnedList<BackupOptionsNode> _declarations;
   private OwnedList<SingleChildNode5> _arguments;
   private OwnedList<EntriesNode> _hints;
   private OwnedList<TripleChildNode3> _modifiers;
   /// <summary>
   /// The first two operands are SimpleName nodes; the third through ninth are QuotedStringLiteral
   /// nodes, so those setters accept only string literals.
   /// </summary>
   private SimpleName _firstOperand;
   private SimpleName _secondOperand;
   private QuotedStringLiteral _thirdOperand;
   private QuotedStringLiteral _fourthOperand;
   private QuotedStringLiteral _fifthOperand;
   private QuotedStringLiteral _sixthOperand;
   private QuotedStringLiteral _seventhOperand;
   private QuotedStringLiteral _eighthOperand;
   private QuotedStringLiteral _ninthOperand;

   /// <summary>
   /// Only the text range is set here; operands and lists start empty and are filled by assigning
   /// properties after construction.
   /// </summary>
   public CompoundStatement5(
      TextRange textRange) : base(textRange)
   {
   }

   [Child] internal SimpleName FirstOperand
   {
      get => _firstOperand;
      // Every operand setter follows this pattern: store the value, then make this statement its
      // parent; a null value only clears the field.
      set
      {
         _firstOperand = value;
         value?.SetParentNode(this);
      }
   }

   [Child] internal SimpleName SecondOperand
   {
      get => _secondOperand;
      set
      {
         _secondOperand = value;
         value?.SetParentNode(this);
      }
   }

   [Child] internal QuotedStringLiteral ThirdOperand
   {
      get => _thirdOperand;
      set
      {
         _thirdOperand = value;
         value?.SetParentNode(this);
      }
   }

   [Child] internal QuotedStringLiteral FourthOperand
   {
      get => _fourthOperand;
      set
      {
         _fourthOperand = value;
         value?.SetParentNode(this);
      }
   }

   [Child] internal QuotedStringLiteral FifthOperand
   {
      get => _fifthOperand;
      set
      {
         _fifthOperand = value;
         value?.SetParentNode(this);
      }
   }

   [Child] internal QuotedStringLiteral SixthOperand
   {
      get => _sixthOperand;
      set
      {
         _sixthOperand = value;
         value?.SetParentNode(this);
      }
   }

   [Child] internal QuotedStringLiteral SeventhOperand
   {
      get => _seventhOperand;
      set
      {
         _seventhOperand = value;
         value?.SetParentNode(this);
      }
   }

   [Child] internal QuotedStringLiteral EighthOperand
   {
      get => _eighthOperand;
      set
      {
         _eighthOperand = value;
         value?.SetParentNode(this);
      }
   }

   [Child] internal QuotedStringLiteral NinthOperand
   {
      get => _ninthOperand;
      set
      {
         _ninthOperand = value;
         value?.SetParentNode(this);
      }
   }

   /// <summary>
   /// Lists have getters only, so callers change their contents in place instead of replacing them.
   /// </summary>
   [Child] internal OwnedList<BackupDeviceNode> Clauses
   {
      [MethodImpl(MethodImplOptions.AggressiveInlining)]
      get => _clauses ??= new OwnedList<BackupDeviceNode>(this);
   }

   [Child] internal OwnedList<BackupLogNode> Conditions
   {
      [MethodImpl(MethodImplOptions.AggressiveInlining)]
      get => _conditions ??= new OwnedList<BackupLogNode>(this);
   }

   [Child] internal OwnedList<FileOrFilegroupSpec> Assignments
   {
      [MethodImpl(MethodImplOptions.AggressiveInlining)]
      get => _assignments ??= new OwnedList<FileOrFilegroupSpec>(this);
   }

   [Child] internal OwnedList<BackupOptionsNode> Declarations
   {
      [MethodImpl(MethodImplOptions.AggressiveInlining)]
      get => _declarations ??= new OwnedList<BackupOptionsNode>(this);
   }

   [Child] internal OwnedList<SingleChildNode5> Arguments
   {
      [MethodImpl(MethodImplOptions.AggressiveInlining)]
      get => _arguments ??= new OwnedList<SingleChildNode5>(this);
   }

   [Child] internal OwnedList<EntriesNode> Hints
   {
      [MethodImpl(MethodImplOptions.AggressiveInlining)]
      get => _hints ??= new OwnedList<EntriesNode>(this);
   }

   [Child] internal OwnedList<TripleChildNode3> Modifiers
   {
      [MethodImpl(MethodImplOptions.AggressiveInlining)]
      get => _modifiers ??= new OwnedList<TripleChildNode3>(this);
   }

   public override string NodeName => StringResolver.GetString(-322552053);

   /// <summary>
   /// The visit order is hard-coded and does not depend on where each piece appeared in the source
   /// text; a visitor always sees all set operands before any list item.
   /// </summary>
   public override void AcceptChildren<TVisitor>(
      ref TVisitor visitor)
   {
      // Operands are visited from first to ninth, each only when set.
      if (FirstOperand is not null)
      {
         visitor.Visit(FirstOperand);
      }

      if (SecondOperand is not null)
      {
         visitor.Visit(SecondOperand);
      }

      if (ThirdOperand is not null)
      {
         visitor.Visit(ThirdOperand);
      }

      if (FourthOperand is not null)
      {
         visitor.Visit(FourthOperand);
      }

      if (FifthOperand is not null)
      {
         visitor.Visit(FifthOperand);
      }

      if (SixthOperand is not null)
      {
         visitor.Visit(SixthOperand);
      }

      if (SeventhOperand is not null)
      {
         visitor.Visit(SeventhOperand);
      }

      if (EighthOperand is not null)
      {
         visitor.Visit(EighthOperand);
      }

      if (NinthOperand is not null)
      {
         visitor.Visit(NinthOperand);
      }

      // Lists follow in declaration order: Clauses, Conditions, Assignments, Declarations,
      // Arguments, Hints, Modifiers; within each, items keep list order.
      if (Clauses is not null)
      {
         foreach (BackupDeviceNode clause in Clauses)
         {
            // A null slot is skipped rather than passed to the visitor.
            if (clause is not null)
            {
               visitor.Visit(clause);
            }
         }
      }

      if (Conditions is not null)
      {
         foreach (BackupLogNode condition in Conditions)
         {
            if (condition is not null)
            {
               visitor.Visit(condition);
            }
         }
      }

      if (Assignments is not null)
      {
         foreach (FileOrFilegroupSpec assignment in Assignments)
         {
            if (assignment is not null)
            {
               visitor.Visit(assignment);
            }
         }
      }

      if (Declarations is not null)
      {
         foreach (BackupOptionsNode declaration in Declarations)
         {
            if (declaration is not null)
            {
               visitor.Visit(declaration);
            }
         }
      }

      if (Arguments is not null)
      {
         foreach (SingleChildNode5 argument in Arguments)
         {
            if (argument is not null)
            {
               visitor.Visit(argument);
            }
         }
      }

      if (Hints is not null)
      {
         foreach (EntriesNode hint in Hints)
         {
            if (hint is not null)
            {
               visitor.Visit(hint);
            }
         }
      }

      if (Modifiers is not null)
      {
         foreach (TripleChildNode3 modifier in Modifiers)
         {
            if (modifier is not null)
            {
               visitor.Visit(modifier);
            }
         }
      }

      // The base class visits its own children last, after everything declared here.
      base.AcceptChildren<TVisitor>(ref visitor);
   }
}
