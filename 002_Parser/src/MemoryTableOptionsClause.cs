/*
 * Holds a memory-optimized table option clause with an option kind, an optional durability on/off
 * node and a list of PeriodDefinition children. The list is created on first access and owned by
 * this node. AcceptChildren visits the durability node before each non-null list entry.
 */
using System.Runtime.CompilerServices;
using Parser.Base;
using Parser.TSQL.Sybase;

internal sealed class MemoryTableOptionsClause : AstNode
{
   /// <summary>
   /// Plain value, not a child node; it is kept only through the Get/Set pair below and never
   /// visited.
   /// </summary>
   private MemoryTableOptionType _type;
   private OwnedList<Parser.TSQL.Base.PeriodDefinition>? _options;
   private OnOffOptionNode? _durability;

   public MemoryTableOptionsClause(TextRange range) : base(range)
   {
   }

   /// <summary>
   /// Gets <see cref="MemoryTableOptionType"/> value.
   /// </summary>
   internal MemoryTableOptionType GetOptionType() => _type;

   /// <summary>
   /// Sets <see cref="MemoryTableOptionType"/> value.
   /// </summary>
   internal void SetOptionType(MemoryTableOptionType a) => _type = a;

   [Child]
   internal OnOffOptionNode? Durability
   {
      get => _durability;
      set
      {
         _durability = value;
         value?.SetParentNode(this);
      }
   }


   [Child]
   internal OwnedList<Parser.TSQL.Base.PeriodDefinition> Options
   {
      // Lazily allocated, so the property is never null once read and entries added through it get
      // this node as their owner.
      [MethodImpl(MethodImplOptions.AggressiveInlining)]
      get => _options ??= new OwnedList<Parser.TSQL.Base.PeriodDefinition>(this);
   }


   public override string NodeName => "Memory Table option";

   public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
   {
      if (Durability is not null)
         visitor.Visit(Durability);

      if (Options is not null)
         foreach (var a in Options)
            if (a is not null)
               visitor.Visit(a);

      base.AcceptChildren(ref visitor);
   }
}
