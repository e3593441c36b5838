/*
 * Defines syntax tree nodes that the parser fills through setters and that visitors walk through
 * AcceptChildren. Every child setter stores the node and points that node's parent back at the
 * owner, while list children are created on first read and owned by the node. AcceptChildren
 * visits each set child in a fixed order and then calls the base class, so the order of the checks
 * is the traversal order. A set operation and a string literal can also be turned into the neutral
 * Omni tree. TokenRecord stands apart as a value-equality record of text, span and bound tokens.
 */
using Parser.Base;
using Parser.Base.Interfaces;
using Parser.Base.Interfaces.Ast;
using Parser.TSQL.Base;
using Parser.TSQL.Base.Ast;
using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.Collections.Immutable;
using System.Diagnostics.CodeAnalysis;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Text;

/// <summary>
/// Represents a create login statement
/// </summary>
/// <seealso cref="Parser.Base.AstNode"/>
sealed class CreateLoginNode : AstNode
{
   /// <summary>
   /// The login type and enabled flag are plain values read and written through the Get/Set pairs
   /// below; they are not children, so AcceptChildren never visits them.
   /// </summary>
   private CreateLoginType type;
   private bool is_enabled;
   private SqlExpression primary_option;
   private SqlExpression secondary_option;
   private SqlExpression tertiary_option;
   private NamedNode3 value_expression;
   private SimpleName name_expression;
   private OnOffOptionNode first_spec;
   private OnOffOptionNode second_spec;
   private QuotedStringLiteral source_node;

   #region Constructor

   public CreateLoginNode(TextRange range) : base(range)
   {
   }

   #endregion

   #region Public Properties

   internal CreateLoginType GetLoginType()
   {
      return type;
   }

   internal void SetLoginType(CreateLoginType value)
   {
      type = value;
   }

   internal bool GetIsEnabled()
   {
      return is_enabled;
   }

   internal void SetIsEnabled(bool value)
   {
      is_enabled = value;
   }

   [Child]
   internal SqlExpression PrimaryOption
   {
      get => primary_option;
      set
      {
         // A non-null value is re-parented to this node. Assigning null only clears the slot, and
         // the node held before keeps its parent link to this node; every child setter in these
         // classes works the same way.
         primary_option = value;
         value?.SetParentNode(this);
      }
   }

   [Child]
   internal SqlExpression SecondaryOption
   {
      get => secondary_option;
      set
      {
         secondary_option = value;
         value?.SetParentNode(this);
      }
   }

   [Child]
   internal SqlExpression TertiaryOption
   {
      get => tertiary_option;
      set
      {
         tertiary_option = value;
         value?.SetParentNode(this);
      }
   }

   [Child]
   internal NamedNode3 ValueExpression
   {
      get => value_expression;
      set
      {
         value_expression = value;
         value?.SetParentNode(this);
      }
   }

   [Child]
   internal SimpleName NameExpression
   {
      get => name_expression;
      set
      {
         name_expression = value;
         value?.SetParentNode(this);
      }
   }

   [Child]
   internal OnOffOptionNode FirstSpec
   {
      get => first_spec;
      set
      {
         first_spec = value;
         value?.SetParentNode(this);
      }
   }

   [Child]
   internal OnOffOptionNode SecondSpec
   {
      get => second_spec;
      set
      {
         second_spec = value;
         value?.SetParentNode(this);
      }
   }

   [Child]
   internal QuotedStringLiteral SourceNode
   {
      get => source_node;
      set
      {
         source_node = value;
         value?.SetParentNode(this);
      }
   }

   #endregion

   #region Overrides

   public override string NodeName => "Create Login";


   /// <summary>
   /// Accepts a visitor to visit the children of this node using the second type of visitor design pattern. The children will usually
   /// call the appropriate visit method on the visitor and pass themselves to it.
   /// </summary>
   /// <typeparam name="TVisitor">Type of the visitor.</typeparam>
   /// <param name="visitor">The visitor.</param>
   public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
   {

      // Children are visited in declaration order, from the primary option through to the source
      // node, and each is visited only when set. A visitor that collects output sees this
      // sequence, whatever order the clauses had in the text.
      if( PrimaryOption != null ) {
         visitor.Visit(PrimaryOption);
      }
      if( SecondaryOption != null ) {
         visitor.Visit(SecondaryOption);
      }
      if( TertiaryOption != null ) {
         visitor.Visit(TertiaryOption);
      }
      if( ValueExpression != null ) {
         visitor.Visit(ValueExpression);
      }
      if( NameExpression != null ) {
         visitor.Visit(NameExpression);
      }
      if( FirstSpec != null ) {
         visitor.Visit(FirstSpec);
      }
      if( SecondSpec != null ) {
         visitor.Visit(SecondSpec);
      }
      if( SourceNode != null ) {
         visitor.Visit(SourceNode);
      }

      // The base call comes after this node's own children, so anything the base class traverses
      // is reached last.
      base.AcceptChildren(ref visitor);
   }
   #endregion
}



/// <summary>
/// AST representation for a create logins flags.
/// </summary>
/// <seealso cref="Parser.Base.AstNode" />
sealed class SizeSpecNode : AstNode
{
   /// <summary>
   /// The size spec type is a plain value and is never visited; only the size expression takes part
   /// in traversal.
   /// </summary>
   private SizeSpecType size_spec_type;
   private SqlExpression size_expression;

   #region Constructor

   public SizeSpecNode(TextRange range) : base(range)
   {
   }

   #endregion

   #region Public Properties

   internal SizeSpecType GetSizeSpecType()
   {
      return size_spec_type;
   }

   internal void SetSizeSpecType(SizeSpecType value)
   {
      size_spec_type = value;
   }

   [Child]
   internal SqlExpression SizeExpression
   {
      get => size_expression;
      set
      {
         size_expression = value;
         value?.SetParentNode(this);
      }
   }

   #endregion

   #region Overrides

   public override string NodeName => "Login Flags";

   public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
   {
      if(SizeExpression != null) {
         visitor.Visit(SizeExpression);
      }

      base.AcceptChildren(ref visitor);
   }
   #endregion
}

/// <summary>
/// A block containing one or many
/// <see cref="Parser.Teradata.Ast.Statement"/> that lie within an <c>if</c>, <c>else</c>, <c>while</c>, etc.
/// </summary>
/// <seealso cref="Parser.Teradata.Ast.Statement"/>
sealed class StatementBlock2 : Parser.Teradata.Ast.Statement
{
   /// <summary>
   /// The condition is a single child, while statements, clauses and handlers are lists that stay
   /// unallocated until first read.
   /// </summary>
   private OwnedList<Parser.Teradata.Ast.Statement> statements;
   private OwnedList<BlockStatementNode> clauses;
   private OwnedList<Parser.Teradata.Ast.Statement> handlers;
   private Parser.Teradata.Ast.Expression condition;

   #region Constructor

   public StatementBlock2(TextRange range) : base(range)
   {
   }

   #endregion

   #region Public Properties

   /// <summary>
   /// Set for blocks that carry a condition, as with while; when it is null it is simply skipped
   /// during traversal.
   /// </summary>
   [Child]
   internal Parser.Teradata.Ast.Expression Condition
   {
      get => condition;
      set
      {
         condition = value;
         value?.SetParentNode(this);
      }
   }

   [Child]
   internal OwnedList<Parser.Teradata.Ast.Statement> Statements
   {
      // The first read allocates an empty list owned by this node, so the property never returns
      // null and callers can add items without checking. The same pattern is used for every list
      // property in these classes.
      [MethodImpl(MethodImplOptions.AggressiveInlining)]
      get => statements ??= new(this);
   }

   [Child]
   internal OwnedList<BlockStatementNode> Clauses
   {
      [MethodImpl(MethodImplOptions.AggressiveInlining)]
      get => clauses ??= new(this);
   }

   [Child]
   internal OwnedList<Parser.Teradata.Ast.Statement> Handlers
   {
      [MethodImpl(MethodImplOptions.AggressiveInlining)]
      get => handlers ??= new(this);
   }

   #endregion

   #region Overrides

   public override string NodeName => "Block";

   public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
   {
      // The condition is visited first, then statements, clauses and handlers. The list properties
      // allocate on read, so their null checks always pass, and one traversal leaves all three
      // lists created even when they stay empty.
      if(Condition != null) {
         visitor.Visit(Condition);
      }
      if(Statements != null) {
         foreach(var item in Statements) {
            if( item != null ) {
               visitor.Visit(item);
            }
         }
      }
      if(Clauses != null) {
         foreach(var item in Clauses) {
            if( item != null ) {
               visitor.Visit(item);
            }
         }
      }
      if(Handlers != null) {
         foreach(var item in Handlers) {
            if( item != null ) {
               visitor.Visit(item);
            }
         }
      }

      base.AcceptChildren(ref visitor);
   }
   #endregion
}

sealed class WrapperNode5 : AstNode
{
   /// <summary>
   /// Holds a single optional quoted literal, which is its only traversed child.
   /// </summary>
   private QuotedStringLiteral child;

   #region Constructor

   public WrapperNode5(TextRange range) : base(range)
   {
   }

   #endregion

   #region Public Properties

   [Child]
   internal QuotedStringLiteral Child
   {
      get => child;
      set
      {
         child = value;
         value?.SetParentNode(this);
      }
   }

   #endregion

   #region Overrides

   /// <summary>
   /// The display name is not stored as text; StringResolver looks it up each time the property is
   /// read.
   /// </summary>
   public override string NodeName => StringResolver.GetString(-322558065);

   public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
   {
      if(Child != null) {
         visitor.Visit(Child);
      }

      base.AcceptChildren(ref visitor);
   }
   #endregion
}

sealed class ItemListNode6 : AstNode
{
   /// <summary>
   /// A node whose only content is a list of expression-list nodes; each non-null entry is visited
   /// in list order.
   /// </summary>
   private OwnedList<ExpressionListNode6> items;

   #region Constructor

   public ItemListNode6(TextRange range) : base(range)
   {
   }

   #endregion

   #region Public Properties

   [Child]
   internal OwnedList<ExpressionListNode6> Items
   {
      [MethodImpl(MethodImplOptions.AggressiveInlining)]
      get => items ??= new(this);
   }

   #endregion

   #region Overrides

   public override string NodeName => StringResolver.GetString(-322535877);

   public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
   {
      if(Items != null) {
         foreach(var item in Items) {
            if( item != null ) {
               visitor.Visit(item);
            }
         }
      }

      base.AcceptChildren(ref visitor);
   }
   #endregion
}

/// <seealso cref="Parser.Teradata.Ast.Expression" />
abstract class NonConvertibleExpression : Parser.Teradata.Ast.Expression
{
   /// <summary>
   /// Only forwards the range to the base expression, so derived classes inherit its behavior
   /// unchanged.
   /// </summary>
   protected NonConvertibleExpression(TextRange range) : base(range)
   {
   }
}

/// <seealso cref="AstNode" />
sealed class FourPartNode2 : AstNode
{
   /// <summary>
   /// Four independent optional parts. Any of them may be null, and traversal skips those that are.
   /// </summary>
   private SqlExpression first_part;
   private SqlExpression second_part;
   private SqlExpression third_part;
   private SqlExpression fourth_part;


   #region Constructor

   public FourPartNode2(TextRange range) : base(range)
   {
   }

   #endregion

   #region Public Properties

   [Child]
   internal SqlExpression FirstPart
   {
      get => first_part;
      set
      {
         first_part = value;
         value?.SetParentNode(this);
      }
   }

   [Child]
   internal SqlExpression SecondPart
   {
      get => second_part;
      set
      {
         second_part = value;
         value?.SetParentNode(this);
      }
   }

   [Child]
   internal SqlExpression ThirdPart
   {
      get => third_part;
      set
      {
         third_part = value;
         value?.SetParentNode(this);
      }
   }

   [Child]
   internal SqlExpression FourthPart
   {
      get => fourth_part;
      set
      {
         fourth_part = value;
         value?.SetParentNode(this);
      }
   }

   #endregion

   #region Overrides

   public override string NodeName => "Commit Options";

   public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
   {
      // Parts are visited from first to fourth, each only when set.
      if(FirstPart != null) {
         visitor.Visit(FirstPart);
      }
      if(SecondPart != null) {
         visitor.Visit(SecondPart);
      }
      if(ThirdPart != null) {
         visitor.Visit(ThirdPart);
      }
      if(FourthPart != null) {
         visitor.Visit(FourthPart);
      }

      base.AcceptChildren(ref visitor);
   }
   #endregion
}

/// <summary>
/// Represents a select set expression
/// </summary>
/// <seealso cref="Parser.Base.AstNode"/>
sealed class SetOperationNode : AstNode
{
   /// <summary>
   /// The join type is stored as the Teradata enum value and is translated only when
   /// ToOmniQueryBlock runs.
   /// </summary>
   private Parser.Teradata.QueryJoinType join_type;
   private QuerySpecification2 query;

   #region Constructor

   public SetOperationNode(TextRange range) : base(range)
   {
   }

   #endregion

   #region Public Properties

   /// <summary>
   /// Builds the Omni joined block by mapping the join type and wrapping the converted query in a
   /// query-block subquery. Query must be set first, because its range and ToQueryBlock are used
   /// without a null check.
   /// </summary>
   internal Parser.Omni.Ast.JoinedQueryBlock ToOmniQueryBlock()
   {
      // Set the class
      var block = new Parser.Omni.Ast.JoinedQueryBlock(TextRange);

      var type = GetJoinType();
      switch(type) 
      {
         case Parser.Teradata.QueryJoinType.Union: block.JoinType = Parser.Omni.QueryJoinType.Union; break;
         case Parser.Teradata.QueryJoinType.UnionAll: block.JoinType = Parser.Omni.QueryJoinType.UnionAll; break;
         case Parser.Teradata.QueryJoinType.Except: block.JoinType = Parser.Omni.QueryJoinType.Except; break;
         // Minus and Except both map to Except. For example, a node set to QueryJoinType.Minus
         // yields an Omni block whose JoinType is Except.
         case Parser.Teradata.QueryJoinType.Minus: block.JoinType = Parser.Omni.QueryJoinType.Except; break;
         case Parser.Teradata.QueryJoinType.Intersect: block.JoinType = Parser.Omni.QueryJoinType.Intersect; break;
         // Any join type not listed above becomes Invalid instead of causing an exception, so
         // callers have to check for that value.
         default: block.JoinType = Parser.Omni.QueryJoinType.Invalid; break;
      }

      // Set the block
      block.Subquery = new Parser.Omni.Ast.Subquery(Query.TextRange) {
         Type = Parser.Omni.SubqueryType.QueryBlock,
         QueryBlock = Query.ToQueryBlock()
      };

      return block;
   }

   internal Parser.Teradata.QueryJoinType GetJoinType()
   {
      return join_type;
   }

   internal void SetJoinType(Parser.Teradata.QueryJoinType value)
   {
      join_type = value;
   }

   [Child]
   internal QuerySpecification2 Query
   {
      get => query;
      set
      {
         query = value;
         value?.SetParentNode(this);
      }
   }

   #endregion

   #region Overrides

   public override string NodeName => "Joined Query Block";

   /// <summary>
   /// Accepts a visitor to visit the children of this node using the second type of visitor design pattern. The children will usually
   /// call the appropriate visit method on the visitor and pass themselves to it.
   /// </summary>
   /// <typeparam name="TVisitor">Type of the visitor.</typeparam>
   /// <param name="visitor">The visitor.</param>
   public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
   {
      // The query is the only traversed child; the join type is a plain value.
      if( Query != null ) {
         visitor.Visit(Query);
      }

      base.AcceptChildren(ref visitor);
   }
   #endregion
}

/// <summary>
/// Represents a string literal, encompassing either a varchar or nvarchar.
/// </summary>
/// <seealso cref="NamedExpressionBase"/>
/// <seealso cref="Parser.Base.Interfaces.Ast.IStringLiteral"/>
/// <seealso cref="Parser.Base.Interfaces.Ast.ILiteral"/>
/// <seealso cref="Parser.Base.Interfaces.IEvaluatable"/>
sealed class StringLiteralNode :
   NamedExpressionBase,
   IStringLiteral,
   ILiteral,
   Parser.Base.Interfaces.IEvaluatable
{
   #region Constructor

   /// <summary>
   /// The value is the literal as written, passed to the named base along with its range.
   /// </summary>
   internal StringLiteralNode(string value, TextRange range) : base(value, range)
   {
   }

   #endregion

   #region Public methods

   internal Parser.Omni.Ast.StringLiteral ToOmniStringLiteral()
   {
      // The conversion passes on the text returned by GetName as it is, quotes included; unquoting
      // happens only in LiteralValue.
      return new Parser.Omni.Ast.StringLiteral(GetName(), TextRange);
   }

   internal static StringLiteralNode FromOmniStringLiteral(Parser.Omni.Ast.StringLiteral literal)
   {
      // A null Omni literal maps to null, so round-tripping an absent literal stays absent.
      if(literal == null) { return null; }

      // Rebuilds the node from the Omni literal's raw value text and range, the reverse of
      // ToOmniStringLiteral.
      return new(literal.ValueText, literal.TextRange);      
   }

   #endregion

   #region Overrides

   public override Parser.Omni.Ast.Expression AsOmniExpression()
   {
      // The neutral form of this node is the Omni string literal, so expression conversion and
      // ToOmniStringLiteral return equivalent results.
      return ToOmniStringLiteral();
   }

   public override object Evaluate()
   {
      // Evaluation yields the unquoted, unescaped string, not the raw text.
      return LiteralValue();
   }

   /// <summary>
   /// The literal value, stripped of its start and end apostrophes, and escapes handled.
   /// </summary>
   public string LiteralValue()
   {
      // Drops the first and last characters and collapses each doubled apostrophe. For example,
      // 'it''s' has 7 characters, Substring(1, 5) gives it''s, and Replace gives it's. The text
      // must be at least two characters long, or Substring throws ArgumentOutOfRangeException.
      return GetName().Substring(1, GetName().Length - 2).Replace("''", "'");
   }

   public override string NodeName => "String Lit";

   #endregion
}

/// <summary>
/// A mutable class with record-style members: value equality over text, span and the token array, a
/// hash code consistent with it, a shallow Clone, a formatted ToString and a Deconstruct method.
/// </summary>
sealed class TokenRecord : IEquatable<TokenRecord>
{
   #region Fields

   /// <summary>
   /// All three fields can be changed through setters. Because equality and hashing read the
   /// current values, changing a record that is held in a hash-based collection changes its hash.
   /// </summary>
   private string            text;
   private TextRange         span;   
   private BindingRecord[]   tokens;

   #endregion

   #region Constructor

   public TokenRecord(string text, TextRange span, BindingRecord[] tokens)
   {
      this.text = text;
      this.span = span;
      this.tokens = tokens;
   }

   /// <summary>
   /// Used only by Clone. It copies the array reference, so a clone and its source share one
   /// BindingRecord array.
   /// </summary>
   protected TokenRecord(TokenRecord value)
   {
      text = value.text;
      span = value.span;
      tokens = value.tokens;
   }
   
   #endregion

   #region Public Properties

   /// <summary>
   /// Always returns typeof(TokenRecord). It takes part in both Equals and GetHashCode, so two
   /// records only match when this value matches too.
   /// </summary>
   protected Type GetRecordType() => typeof(TokenRecord);

   /// <summary>
   /// Gets the text.
   /// </summary>
   /// <returns>System.String.</returns>
   public string GetText() => text;

   /// <summary>
   /// Sets the text.
   /// </summary>
   /// <param name="value">The value.</param>
   public void SetText(string value)
   {
      text = value;
   }

   /// <summary>
   /// Gets the span.
   /// </summary>
   /// <returns>TextRange.</returns>
   public TextRange GetSpan() => span;

   /// <summary>
   /// Sets the span.
   /// </summary>
   /// <param name="value">The value.</param>
   public void SetSpan(TextRange value)
   {
      span = value;
   }

   /// <summary>
   /// Gets the tokens.
   /// </summary>
   /// <returns>BindingRecord[].</returns>
   public BindingRecord[] GetTokens() => tokens;

   /// <summary>
   /// Sets the tokens.
   /// </summary>
   /// <param name="value">The value.</param>
   public void SetTokens(BindingRecord[] value)
   {
      tokens = value;
   }

   #endregion

   #region Overrides

   public override string ToString()
   {
      // The output opens with two resolved strings, then the member text, an optional space and a
      // closing brace.
      var builder = new StringBuilder(StringResolver.GetString(-322617764));
      builder.Append(StringResolver.GetString(-322508424));
      // PrintMembers always returns true, so a space always comes before the closing brace.
      if(PrintMembers(builder)) {
         builder.Append(' ');
      }
      builder.Append('}');
      return builder.ToString();
   }

   protected bool PrintMembers(StringBuilder builder)
   {
      // Throws InsufficientExecutionStackException if the stack is nearly exhausted, before any
      // member's ToString is called.
      RuntimeHelpers.EnsureSufficientExecutionStack();
      builder.Append(StringResolver.GetString(-322509892));
      builder.Append(GetText());
      builder.Append(StringResolver.GetString(-322512597));
      builder.Append(GetSpan().ToString());
      builder.Append(StringResolver.GetString(-322617785));
      // StringBuilder.Append(object) writes the array's own ToString result, which is its type
      // name, not its elements.
      builder.Append(GetTokens());
      return true;
   }

   public static bool operator !=(TokenRecord left, TokenRecord right)
   {
      // Defined through == so that the two operators can never disagree.
      return !(left == right);
   }

   public static bool operator ==(TokenRecord left, TokenRecord right)
   {
      // Two nulls are equal through ReferenceEquals. A null left with a non-null right is unequal.
      // Otherwise the typed Equals decides.
      return ReferenceEquals(left, right) || (left is not null && left.Equals(right));
   }

   public override int GetHashCode()
   {
      // Combines the record type, text, span and token hashes by repeatedly multiplying the
      // running value by -1521134295 and adding the next hash. The array is hashed by reference
      // through the default comparer, which matches how Equals compares it.
      return ((EqualityComparer<Type>.Default.GetHashCode(GetRecordType()) * -1521134295
         + EqualityComparer<string>.Default.GetHashCode(text)) * -1521134295
         + EqualityComparer<TextRange>.Default.GetHashCode(span)) * -1521134295
         + EqualityComparer<BindingRecord[]>.Default.GetHashCode(tokens);
   }

   public override bool Equals(object obj)
   {
      // An object that is not a TokenRecord becomes null through the as cast and so compares
      // unequal.
      return Equals(obj as TokenRecord);
   }

   public bool Equals(TokenRecord other)
   {
      // Equal when the two are the same reference, or when type, text and span match and both hold
      // the same array instance. The default array comparer compares references, so two records
      // whose arrays have the same contents but are separate arrays are not equal.
      return ReferenceEquals(this, other)
         || (other is not null
            && GetRecordType() == other.GetRecordType()
            && EqualityComparer<string>.Default.Equals(text, other.text)
            && EqualityComparer<TextRange>.Default.Equals(span, other.span)
            && EqualityComparer<BindingRecord[]>.Default.Equals(tokens, other.tokens));
   }

   public TokenRecord Clone()
   {
      // Shallow copy: the text and span are copied, and the token array is shared with the source.
      return new TokenRecord(this);
   }

   public void Deconstruct(out string text, out TextRange span, out BindingRecord[] tokens)
   {
      // Lets callers unpack a record with tuple syntax, for example var (text, span, tokens) =
      // record.
      text = GetText();
      span = GetSpan();
      tokens = GetTokens();
   }

   #endregion
}

/// <seealso cref="Parser.TSQL.Base.Ast.Statement"/>
sealed class FetchStatement : Parser.TSQL.Base.Ast.Statement
{
   /// <summary>
   /// The absolute flag and fetch mode are plain values; the cursor, offset, variable node and
   /// variables list are the traversed children.
   /// </summary>
   private bool is_absolute;
   private FetchMode fetch_mode;
   private OwnedList<SimpleName> variables;
   private SimpleName cursor_expression;
   private SimpleName offset_expression;
   private SqlExpression variable_node;

   #region Constructor

   public FetchStatement(TextRange range) : base(range)
   {
   }

   #endregion

   #region Public Properties

   internal bool GetIsAbsolute()
   {
      return is_absolute;
   }

   internal void SetIsAbsolute(bool value)
   {
      is_absolute = value;
   }

   internal FetchMode GetFetchMode()
   {
      return fetch_mode;
   }

   internal void SetFetchMode(FetchMode value)
   {
      fetch_mode = value;
   }

   [Child]
   internal SimpleName CursorExpression
   {
      get => cursor_expression;
      set
      {
         cursor_expression = value;
         value?.SetParentNode(this);
      }
   }

   [Child]
   internal SimpleName OffsetExpression
   {
      get => offset_expression;
      set
      {
         offset_expression = value;
         value?.SetParentNode(this);
      }
   }

   [Child]
   internal SqlExpression VariableNode
   {
      get => variable_node;
      set
      {
         variable_node = value;
         value?.SetParentNode(this);
      }
   }

   /// <summary>
   /// Target variables, kept in the order they were added; reading the property creates the list if
   /// it does not exist yet.
   /// </summary>
   [Child]
   internal OwnedList<SimpleName> Variables
   {
      [MethodImpl(MethodImplOptions.AggressiveInlining)]
      get => variables ??= new(this);
   }

   #endregion

   #region Overrides

   public override string NodeName => "Fetch";

   public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
   {
      // Visits the cursor, offset and variable node, each only when set, and then every non-null
      // variable in list order.
      if(CursorExpression != null) {
         visitor.Visit(CursorExpression);
      }
      if(OffsetExpression != null) {
         visitor.Visit(OffsetExpression);
      }
      if(VariableNode != null) {
         visitor.Visit(VariableNode);
      }
      // Because reading Variables allocates the list, this check always passes, and traversal
      // leaves an empty list on the node.
      if(Variables != null) {
         foreach(var item in Variables) {
            if( item != null ) {
               visitor.Visit(item);
            }
         }
      }

      base.AcceptChildren(ref visitor);
   }
   #endregion
}
