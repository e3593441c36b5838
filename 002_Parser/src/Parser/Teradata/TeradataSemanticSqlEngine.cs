/*
 * Describes the dialect to the shared engine base: identifiers are quoted with a double quote on
 * both sides, are limited to 255 characters and may be schema-qualified. The ISemanticSqlEngine
 * members are implemented explicitly and only forward to the base class, so they are reached
 * through the interface. Static helpers expose fixed token ids for parentheses, commas,
 * multiplication and comments.
 */
using Meta;
using Parser.Base;
using Parser.Base.Interfaces;
namespace Parser.Teradata
{
   public class TeradataSemanticSqlEngine : BaseEngine, ISemanticSqlEngine
   {
      public override char OpeningDelimiter { get { return '"'; } }

      public override char ClosingDelimiter { get { return '"'; } }

      public override int MaxIdentifierLength { get { return 255; } }

      public override EngineType Type { get { return EngineType.Teradata; } }

      public override bool SupportsSchemas { get { return true; } }

      public TeradataSemanticSqlEngine( )
      { }
      
      string ISemanticSqlEngine.ExpandedIfNeeded( ObjectName a ) { return base.ExpandedIfNeeded(a); }
      string ISemanticSqlEngine.ExpandedIfNeeded( FullyQualifiedName a ) { return base.ExpandedIfNeeded(a); }
      string ISemanticSqlEngine.ExpandedIfNeeded( string a ) { return base.ExpandedIfNeeded(a); }
      bool ISemanticSqlEngine.NamesMatch( FullyQualifiedName a, FullyQualifiedName b ) { return base.NamesMatch(a, b); }

      #region object tags
      static internal TokenId GetOpenParenToken( ) => TokenId.OpenParen;
      static internal TokenId GetCloseParenToken( ) => TokenId.CloseParen;
      static internal TokenId GetCommaToken( ) => TokenId.Comma;
      static internal TokenId GetMultiplicationToken( ) => TokenId.Multiplication;
      /// <summary>
      /// The raw short is cast to TokenId, and both single-line and multi-line comments count as
      /// comments.
      /// </summary>
      static internal bool IsCommentToken( short a ) => (TokenId)a == TokenId.MultiLineComment || (TokenId)a == TokenId.SingleLineComment;
      #endregion
   }
}
