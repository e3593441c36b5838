/*
 * Turns parsed statement nodes into migration assessment data, returning null whenever a node is
 * not of interest. Grant and revoke statements expand into one reference per privilege and
 * grantee, identity or generated columns become one sequence reference, and certain statement
 * types are classified as high-cost. The shared Instance holds no state, since every method
 * reads only its argument.
 */
using System.Collections.Generic;
using System.Linq;
using Parser.Base;
using Parser.Teradata.Ast;

namespace Parser.Teradata
{
   public sealed class TeradataAssessmentExtractor : IEngineAssessmentExtractor
   {
      public static readonly TeradataAssessmentExtractor Instance = new TeradataAssessmentExtractor( );

      public TeradataAssessmentExtractor( ) { }

      /// <summary>
      /// The checks run in order and the first matching type wins; any other node yields null.
      /// </summary>
      public HighCostKind? ClassifyHighCost( AstNode node )
      {
         // Checks Teradata 'SP-with-cursor'
         if( node is TeradataTripleStatement || node is TeradataCallStatement || node is AssignmentListStatement
            || node is ResultWrapperStatement )

            return HighCostKind.Cursor;

         if( node is CallStatement || node is TeradataAssignment )
            return HighCostKind.DynamicSql;

         if( node is TriggerStatement3 )
            return HighCostKind.Trigger;

         return null;
      }

      public IReadOnlyList<GrantReference> ExtractGrants( AstNode node )
      {
         var grant = node as AlterObjectStatement;

         if( grant is null || ( grant.GetOtherKind( ) != OtherStatementKind.Grant && grant.GetOtherKind( ) != OtherStatementKind.Revoke ) )

            return null;

         var action = grant.GetOtherKind( ) == OtherStatementKind.Grant ? "GRANT" : "REVOKE";
         var object_name = grant.Target?.AsString ?? string.Empty;
         var privileges = grant.ColumnNames.Select(UpperCaseOrNull).Where(a => !string.IsNullOrEmpty(a)).ToList( );
         var grantees = grant.Names.Select(a => a?.AsString).Where(a => !string.IsNullOrEmpty(a)).ToList( );

         // As in the SQL Server extractor, a list with nothing usable in it gets PUBLIC, so the
         // statement still yields records.
         if( privileges.Count == 0 )
            privileges.Add("PUBLIC");
         if( grantees.Count == 0 )
            grantees.Add("PUBLIC");

         // Privileges outer and grantees inner, as WalkToBind; every reference built from one
         // statement shares that statement's text span.
         return privileges.SelectMany(p => grantees.Select(g => new GrantReference( action, p, object_name, g,
            grant.TextRange.Offset, grant.TextRange.EndOffset))).ToArray( );
      }
      
      public SequenceReference? ExtractSequence( AstNode node )
      {
         var col = node as ColumnDefinition3;
         if( col is null || ( col.AttributeType( ) != ColumnAttributeType.Generated && col.AttributeType( ) != ColumnAttributeType.Identity ) )

            return null;

         long? start = null, inc = null, min = null, max = null;
         bool cycle = false;

         foreach( SequenceOptions2 opt in col.Constraints )
         {
            // For each setting the first option that yields a constant wins and later ones are
            // ignored, so START WITH 1 followed by START WITH 5 keeps 1.
            if( start is null )
               start = TryConstant(opt.StartValue);

            if( inc is null )
               inc = TryConstant(opt.IncrementValue);

            if( min is null )
               min = TryConstant(opt.MinValue);

            if( max is null )
               max = TryConstant(opt.MaxValue);

            // Cycle is set if any option has that type, and it is never cleared.
            if( opt.GetOptionType( ) == SequenceOptionType.Cycle )
               cycle = true;
         }

         var schema = ( col.ParentNode as ColumnDefinitionNode3 )?.ColumnName?.AsString ?? string.Empty;

         return new SequenceReference( string.Empty, schema, start, inc, min, max, null, cycle, @"NUMBER @DEFAULT",
            col.TextRange.Offset, col.TextRange.EndOffset);
      }

      /// <summary>
      /// Prefers the privilege, then the object kind, each upper-cased; otherwise it falls back to
      /// the target text as written, without upper-casing.
      /// </summary>
      private static string UpperCaseOrNull( PrivilegeStatement a ) => a is null ? null : a.Action != Privilege.Invalid
         ? a.Action.ToString( ).ToUpperInvariant( )
         : a.Object != ObjectKind.Invalid ? a.Object.ToString( ).ToUpperInvariant( ) : a.Target?.AsString;

      /// <summary>
      /// Accepts only an integer literal or a negated one, so -5 gives -5; other expressions, or
      /// literals outside the long range, give null.
      /// </summary>
      private static long? TryConstant( Parser.Teradata.Ast.Expression a ) => a is IntegerLiteralNode n && long.TryParse(n.GetText( ), out var v) ? v
         : a is UnaryExpression2 u && u.GetOperatorType( ) == UnaryOperatorType.Negative && u.Operand is IntegerLiteralNode n2 && long.TryParse(n2.GetText( ), out var v2) ? -v2
         : null;
   }
}
