/*
 * Holds a help request as a HelpKind value, three single children and three owned lists of
 * options, expressions and arguments. Single children are linked to this node when assigned, and
 * each list is created on first read with this node as its owner. AcceptChildren visits Subject,
 * Object and Body, then every option, every expression and every argument in list order, skipping
 * null entries, and finally the base children.
 */
using System.Runtime.CompilerServices;
using Parser.Base;
using Parser.Teradata;
using Parser.Teradata.Ast;

internal sealed class HelpStatement2 : Parser.Teradata.Ast.Statement
{
   /// <summary>
   /// A plain enum field with get and set methods; it is not a child, and visitors never see it.
   /// </summary>
   private HelpKind _helpKind;
   private OwnedList<DataTypeNode2> _options;
   private OwnedList<Expression> _expressions;
   private OwnedList<QualifiedNameExpression> _arguments;
   private QualifiedNameExpression _subject;
   private QualifiedNameExpression _object;
   private IdentifierNode _body;

   public HelpStatement2(TextRange range) : base(range)
   {
   }

   internal HelpKind GetHelpKind()
   {
      return _helpKind;
   }

   internal void SetHelpKind(HelpKind value)
   {
      _helpKind = value;
   }

   [Child]
   internal QualifiedNameExpression Subject
   {
      get => _subject;
      set
      {
         _subject = value;
         value?.SetParentNode(this);
      }
   }

   [Child]
   internal QualifiedNameExpression Object
   {
      get => _object;
      set
      {
         _object = value;
         value?.SetParentNode(this);
      }
   }

   [Child]
   internal IdentifierNode Body
   {
      get => _body;
      set
      {
         _body = value;
         value?.SetParentNode(this);
      }
   }

   [Child]
   internal OwnedList<DataTypeNode2> Options
   {
      // Each list getter allocates on first read, so an instance that was never given options
      // still gets an empty list once it is traversed.
      [MethodImpl(MethodImplOptions.AggressiveInlining)]
      get => _options ??= new OwnedList<DataTypeNode2>(this);
   }

   [Child]
   internal OwnedList<Expression> Expressions
   {
      [MethodImpl(MethodImplOptions.AggressiveInlining)]
      get => _expressions ??= new OwnedList<Expression>(this);
   }

   [Child]
   internal OwnedList<QualifiedNameExpression> Arguments
   {
      [MethodImpl(MethodImplOptions.AggressiveInlining)]
      get => _arguments ??= new OwnedList<QualifiedNameExpression>(this);
   }

   public override string NodeName => StringResolver.GetString(-322620253);

   public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
   {
      if (Subject != null)
         visitor.Visit(Subject);
      if (Object != null)
         visitor.Visit(Object);
      if (Body != null)
         visitor.Visit(Body);
      // Each list is walked whole and in order, and a null entry inside a list is skipped rather
      // than passed to the visitor.
      if (Options != null)
      {
         foreach (DataTypeNode2 option in Options)
         {
            if (option != null)
               visitor.Visit(option);
         }
      }
      if (Expressions != null)
      {
         foreach (Expression expression in Expressions)
         {
            if (expression != null)
               visitor.Visit(expression);
         }
      }
      if (Arguments != null)
      {
         foreach (QualifiedNameExpression argument in Arguments)
         {
            if (argument != null)
               visitor.Visit(argument);
         }
      }
      base.AcceptChildren(ref visitor);
   }
}
