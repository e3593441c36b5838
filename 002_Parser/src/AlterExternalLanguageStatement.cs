/*
 * Holds the parts of an ALTER EXTERNAL LANGUAGE statement as a syntax tree node: the language
 * name, the platform and version clauses, the source and options names, and an alteration kind
 * stored as a plain value. Each child setter links the assigned node back to this statement as its
 * parent. AcceptChildren then hands every child that is set to a visitor in a fixed order.
 */
using Parser.Base;
using Parser.TSQL.Base;
using Parser.TSQL.Base.Ast;

internal sealed class AlterExternalLanguageStatement : Statement
{
   /// <summary>
   /// Plain value, not a tree child: it has no parent link, is never visited, and is read and
   /// written only through the Get/Set pair below.
   /// </summary>
   private AlterExternalLanguageType _type;
   private SimpleName? _languageName;
   private ClauseNode? _platform;
   private ClauseNode? _version;
   private SimpleName? _source;
   private SimpleName? _options;

   public AlterExternalLanguageStatement(TextRange range) : base(range)
   {
   }

   /// <summary>
   /// Gets <see cref="AlterExternalLanguageType"/> value.
   /// </summary>
   internal AlterExternalLanguageType GetExternalLanguageType() => _type;

   /// <summary>
   /// Sets <see cref="AlterExternalLanguageType"/> value.
   /// </summary>
   internal void SetExternalLanguageType(AlterExternalLanguageType a) => _type = a;

   [Child]
   internal SimpleName? LanguageName
   {
      get => _languageName;
      set
      {
         _languageName = value;
         // The parent link lets later passes walk up from the name to this statement; assigning
         // null only clears the field, and this setter does not touch the node it replaces.
         value?.SetParentNode(this);
      }
   }

   [Child]
   internal ClauseNode? Platform
   {
      get => _platform;
      set
      {
         _platform = value;
         value?.SetParentNode(this);
      }
   }

   [Child]
   internal ClauseNode? Version
   {
      get => _version;
      set
      {
         _version = value;
         value?.SetParentNode(this);
      }
   }

   [Child]
   internal SimpleName? Source
   {
      get => _source;
      set
      {
         _source = value;
         value?.SetParentNode(this);
      }
   }

   [Child]
   internal SimpleName? Options
   {
      get => _options;
      set
      {
         _options = value;
         value?.SetParentNode(this);
      }
   }

   public override string NodeName => "Alter External Language";

   /// <summary>
   /// Visits the children in declaration order, skipping unset ones, and then lets the base class
   /// visit what it owns; a visitor that depends on source order relies on this sequence.
   /// </summary>
   public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
   {
      if (LanguageName is not null)
         visitor.Visit(LanguageName);

      if (Platform is not null)
         visitor.Visit(Platform);

      if (Version is not null)
         visitor.Visit(Version);

      if (Source is not null)
         visitor.Visit(Source);

      if (Options is not null)
         visitor.Visit(Options);

      base.AcceptChildren(ref visitor);
   }
}
