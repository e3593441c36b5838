/*
 * Stores the parts of a scoped-configuration change as a flat set of optional slots: three enum
 * values in plain fields, two expression slots, twenty-seven on/off option slots, one quoted
 * string and one NamedNode3. Nothing here fills a slot, so any slot that is never assigned stays
 * null. Each child setter stores its node and points that node's parent link back at this
 * statement. AcceptChildren then passes every non-null child to the visitor in declared order,
 * followed by the base statement's own children.
 */
using Parser.Base;
using Parser.TSQL.Base;

internal sealed class AlterScopedConfigurationStatement : Parser.TSQL.Base.Ast.Statement
{
   /// <summary>
   /// The option selector is a plain enum field with get and set methods, not a child, so visitors
   /// never see it. It keeps its enum default until SetOptionType is called.
   /// </summary>
   private ScopedConfigurationOptionType _optionType;
   /// <summary>
   /// The two elevate values share one enum type but are independent. Setting one never changes the
   /// other, and neither is visited.
   /// </summary>
   private ScopedConfigurationElevateType _elevateType;
   private ScopedConfigurationElevateType _elevateTypeSecondary;
   /// <summary>
   /// FirstPart and SecondPart are the only general expression slots, and any SqlExpression subtype
   /// can be stored in them.
   /// </summary>
   private SqlExpression _firstPart;
   private SqlExpression _secondPart;
   /// <summary>
   /// ThirdPart through TwentyNinthPart are twenty-seven slots of one type. Only the property
   /// holding a node tells them apart, so code reading them must use the exact property and cannot
   /// rely on the node's type.
   /// </summary>
   private OnOffOptionNode _thirdPart;
   private OnOffOptionNode _fourthPart;
   private OnOffOptionNode _fifthPart;
   private OnOffOptionNode _sixthPart;
   private OnOffOptionNode _seventhPart;
   private OnOffOptionNode _eighthPart;
   private OnOffOptionNode _ninthPart;
   private OnOffOptionNode _tenthPart;
   private OnOffOptionNode _eleventhPart;
   private OnOffOptionNode _twelfthPart;
   private OnOffOptionNode _thirteenthPart;
   private OnOffOptionNode _fourteenthPart;
   private OnOffOptionNode _fifteenthPart;
   private OnOffOptionNode _sixteenthPart;
   private OnOffOptionNode _seventeenthPart;
   private OnOffOptionNode _eighteenthPart;
   private OnOffOptionNode _nineteenthPart;
   private OnOffOptionNode _twentiethPart;
   private OnOffOptionNode _twentyFirstPart;
   private OnOffOptionNode _twentySecondPart;
   private OnOffOptionNode _twentyThirdPart;
   private OnOffOptionNode _twentyFourthPart;
   private OnOffOptionNode _twentyFifthPart;
   private OnOffOptionNode _twentySixthPart;
   private OnOffOptionNode _twentySeventhPart;
   private OnOffOptionNode _twentyEighthPart;
   private OnOffOptionNode _twentyNinthPart;
   /// <summary>
   /// These are the only string-literal slot and the only NamedNode3 slot, and they are visited
   /// last among this class's children.
   /// </summary>
   private QuotedStringLiteral _thirtiethPart;
   private NamedNode3 _thirtyFirstPart;

   /// <summary>
   /// The range goes to the base unchanged. Every child slot starts null and every enum field
   /// starts at its default value.
   /// </summary>
   public AlterScopedConfigurationStatement(TextRange range) : base(range)
   {
   }

   internal ScopedConfigurationOptionType GetOptionType()
   {
      return _optionType;
   }

   internal void SetOptionType(ScopedConfigurationOptionType value)
   {
      _optionType = value;
   }

   internal ScopedConfigurationElevateType GetElevateType()
   {
      return _elevateType;
   }

   internal void SetElevateType(ScopedConfigurationElevateType value)
   {
      _elevateType = value;
   }

   internal ScopedConfigurationElevateType GetElevateTypeSecondary()
   {
      return _elevateTypeSecondary;
   }

   internal void SetElevateTypeSecondary(ScopedConfigurationElevateType value)
   {
      _elevateTypeSecondary = value;
   }

   /// <summary>
   /// Every child property follows the same pattern: the getter returns the field as is, and the
   /// setter is the only place that links a child to this node.
   /// </summary>
   [Child]
   internal SqlExpression FirstPart
   {
      get => _firstPart;
      set
      {
         // The field is written before the parent link is set. A null value just empties the slot,
         // and the ?. skips the link call, leaving any node that was stored before untouched.
         _firstPart = value;
         // Without this call the child would be reachable from this statement, but its parent link
         // would not point back here.
         value?.SetParentNode(this);
      }
   }

   [Child]
   internal SqlExpression SecondPart
   {
      get => _secondPart;
      set
      {
         _secondPart = value;
         value?.SetParentNode(this);
      }
   }

   /// <summary>
   /// From this slot through the next twenty-six, only OnOffOptionNode is accepted, so the compiler
   /// rejects any other node type here.
   /// </summary>
   [Child]
   internal OnOffOptionNode ThirdPart
   {
      get => _thirdPart;
      set
      {
         _thirdPart = value;
         value?.SetParentNode(this);
      }
   }

   [Child]
   internal OnOffOptionNode FourthPart
   {
      get => _fourthPart;
      set
      {
         _fourthPart = value;
         value?.SetParentNode(this);
      }
   }

   [Child]
   internal OnOffOptionNode FifthPart
   {
      get => _fifthPart;
      set
      {
         _fifthPart = value;
         value?.SetParentNode(this);
      }
   }

   [Child]
   internal OnOffOptionNode SixthPart
   {
      get => _sixthPart;
      set
      {
         _sixthPart = value;
         value?.SetParentNode(this);
      }
   }

   [Child]
   internal OnOffOptionNode SeventhPart
   {
      get => _seventhPart;
      set
      {
         _seventhPart = value;
         value?.SetParentNode(this);
      }
   }

   [Child]
   internal OnOffOptionNode EighthPart
   {
      get => _eighthPart;
      set
      {
         _eighthPart = value;
         value?.SetParentNode(this);
      }
   }

   [Child]
   internal OnOffOptionNode NinthPart
   {
      get => _ninthPart;
      set
      {
         _ninthPart = value;
         value?.SetParentNode(this);
      }
   }

   [Child]
   internal OnOffOptionNode TenthPart
   {
      get => _tenthPart;
      set
      {
         _tenthPart = value;
         value?.SetParentNode(this);
      }
   }

   [Child]
   internal OnOffOptionNode EleventhPart
   {
      get => _eleventhPart;
      set
      {
         _eleventhPart = value;
         value?.SetParentNode(this);
      }
   }

   [Child]
   internal OnOffOptionNode TwelfthPart
   {
      get => _twelfthPart;
      set
      {
         _twelfthPart = value;
         value?.SetParentNode(this);
      }
   }

   [Child]
   internal OnOffOptionNode ThirteenthPart
   {
      get => _thirteenthPart;
      set
      {
         _thirteenthPart = value;
         value?.SetParentNode(this);
      }
   }

   [Child]
   internal OnOffOptionNode FourteenthPart
   {
      get => _fourteenthPart;
      set
      {
         _fourteenthPart = value;
         value?.SetParentNode(this);
      }
   }

   [Child]
   internal OnOffOptionNode FifteenthPart
   {
      get => _fifteenthPart;
      set
      {
         _fifteenthPart = value;
         value?.SetParentNode(this);
      }
   }

   [Child]
   internal OnOffOptionNode SixteenthPart
   {
      get => _sixteenthPart;
      set
      {
         _sixteenthPart = value;
         value?.SetParentNode(this);
      }
   }

   [Child]
   internal OnOffOptionNode SeventeenthPart
   {
      get => _seventeenthPart;
      set
      {
         _seventeenthPart = value;
         value?.SetParentNode(this);
      }
   }

   [Child]
   internal OnOffOptionNode EighteenthPart
   {
      get => _eighteenthPart;
      set
      {
         _eighteenthPart = value;
         value?.SetParentNode(this);
      }
   }

   [Child]
   internal OnOffOptionNode NineteenthPart
   {
      get => _nineteenthPart;
      set
      {
         _nineteenthPart = value;
         value?.SetParentNode(this);
      }
   }

   [Child]
   internal OnOffOptionNode TwentiethPart
   {
      get => _twentiethPart;
      set
      {
         _twentiethPart = value;
         value?.SetParentNode(this);
      }
   }

   [Child]
   internal OnOffOptionNode TwentyFirstPart
   {
      get => _twentyFirstPart;
      set
      {
         _twentyFirstPart = value;
         value?.SetParentNode(this);
      }
   }

   [Child]
   internal OnOffOptionNode TwentySecondPart
   {
      get => _twentySecondPart;
      set
      {
         _twentySecondPart = value;
         value?.SetParentNode(this);
      }
   }

   [Child]
   internal OnOffOptionNode TwentyThirdPart
   {
      get => _twentyThirdPart;
      set
      {
         _twentyThirdPart = value;
         value?.SetParentNode(this);
      }
   }

   [Child]
   internal OnOffOptionNode TwentyFourthPart
   {
      get => _twentyFourthPart;
      set
      {
         _twentyFourthPart = value;
         value?.SetParentNode(this);
      }
   }

   [Child]
   internal OnOffOptionNode TwentyFifthPart
   {
      get => _twentyFifthPart;
      set
      {
         _twentyFifthPart = value;
         value?.SetParentNode(this);
      }
   }

   [Child]
   internal OnOffOptionNode TwentySixthPart
   {
      get => _twentySixthPart;
      set
      {
         _twentySixthPart = value;
         value?.SetParentNode(this);
      }
   }

   [Child]
   internal OnOffOptionNode TwentySeventhPart
   {
      get => _twentySeventhPart;
      set
      {
         _twentySeventhPart = value;
         value?.SetParentNode(this);
      }
   }

   [Child]
   internal OnOffOptionNode TwentyEighthPart
   {
      get => _twentyEighthPart;
      set
      {
         _twentyEighthPart = value;
         value?.SetParentNode(this);
      }
   }

   [Child]
   internal OnOffOptionNode TwentyNinthPart
   {
      get => _twentyNinthPart;
      set
      {
         _twentyNinthPart = value;
         value?.SetParentNode(this);
      }
   }

   /// <summary>
   /// ThirtiethPart accepts only a QuotedStringLiteral and is linked like the slots before it.
   /// </summary>
   [Child]
   internal QuotedStringLiteral ThirtiethPart
   {
      get => _thirtiethPart;
      set
      {
         _thirtiethPart = value;
         value?.SetParentNode(this);
      }
   }

   /// <summary>
   /// ThirtyFirstPart accepts only a NamedNode3 and is stored and linked the same way as every
   /// other child slot.
   /// </summary>
   [Child]
   internal NamedNode3 ThirtyFirstPart
   {
      get => _thirtyFirstPart;
      set
      {
         _thirtyFirstPart = value;
         value?.SetParentNode(this);
      }
   }

   /// <summary>
   /// The node name is looked up from StringResolver with a fixed numeric key, so every instance
   /// reports the same name.
   /// </summary>
   public override string NodeName => StringResolver.GetString(-322550252);

   /// <summary>
   /// The checks below fix the visiting order, whichever slots happen to be filled: FirstPart comes
   /// first and ThirtyFirstPart last. Each slot is skipped when null, so the visitor never receives
   /// null.
   /// </summary>
   public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
   {
      // A statement that fills only one slot still runs all thirty-one checks, and each empty slot
      // costs one null test.
      if (FirstPart != null)
         visitor.Visit(FirstPart);
      if (SecondPart != null)
         visitor.Visit(SecondPart);
      if (ThirdPart != null)
         visitor.Visit(ThirdPart);
      if (FourthPart != null)
         visitor.Visit(FourthPart);
      if (FifthPart != null)
         visitor.Visit(FifthPart);
      if (SixthPart != null)
         visitor.Visit(SixthPart);
      if (SeventhPart != null)
         visitor.Visit(SeventhPart);
      if (EighthPart != null)
         visitor.Visit(EighthPart);
      if (NinthPart != null)
         visitor.Visit(NinthPart);
      if (TenthPart != null)
         visitor.Visit(TenthPart);
      if (EleventhPart != null)
         visitor.Visit(EleventhPart);
      if (TwelfthPart != null)
         visitor.Visit(TwelfthPart);
      if (ThirteenthPart != null)
         visitor.Visit(ThirteenthPart);
      if (FourteenthPart != null)
         visitor.Visit(FourteenthPart);
      if (FifteenthPart != null)
         visitor.Visit(FifteenthPart);
      if (SixteenthPart != null)
         visitor.Visit(SixteenthPart);
      if (SeventeenthPart != null)
         visitor.Visit(SeventeenthPart);
      if (EighteenthPart != null)
         visitor.Visit(EighteenthPart);
      if (NineteenthPart != null)
         visitor.Visit(NineteenthPart);
      if (TwentiethPart != null)
         visitor.Visit(TwentiethPart);
      if (TwentyFirstPart != null)
         visitor.Visit(TwentyFirstPart);
      if (TwentySecondPart != null)
         visitor.Visit(TwentySecondPart);
      if (TwentyThirdPart != null)
         visitor.Visit(TwentyThirdPart);
      if (TwentyFourthPart != null)
         visitor.Visit(TwentyFourthPart);
      if (TwentyFifthPart != null)
         visitor.Visit(TwentyFifthPart);
      if (TwentySixthPart != null)
         visitor.Visit(TwentySixthPart);
      if (TwentySeventhPart != null)
         visitor.Visit(TwentySeventhPart);
      if (TwentyEighthPart != null)
         visitor.Visit(TwentyEighthPart);
      if (TwentyNinthPart != null)
         visitor.Visit(TwentyNinthPart);
      if (ThirtiethPart != null)
         visitor.Visit(ThirtiethPart);
      if (ThirtyFirstPart != null)
         visitor.Visit(ThirtyFirstPart);
      // Base children are visited after all of this class's slots, so a visitor sees this
      // statement's own parts first.
      base.AcceptChildren(ref visitor);
   }
}
