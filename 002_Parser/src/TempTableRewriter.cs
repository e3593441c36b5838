/*
 * Rewrites a table-valued function whose body inserts rows into its returned table so that it
 * returns one SELECT instead. TranslateStatement reparses the script, and ToSelectStatements turns
 * each INSERT into SELECTs. Those SELECTs are chained with UNION ALL, the tests of enclosing IF
 * branches become HAVING filters, and BuildFinalSelect wraps the chain. Variable values come from
 * ExtractVariableBatches and BuildBatches: BindReferences collects every assignment,
 * GroupIntoBatches groups bindings by what they read, SplitBatches keeps the value each INSERT can
 * see, and AddWithClause emits each batch as a named WITH query. ExtractReferences runs the same
 * batching on an already parsed function and maps each variable reference to a lookup into its
 * nearest batch.
 */
using System;
using System.Collections.Frozen;
using System.Collections.Generic;
using System.Linq;
using Meta;
using Parser.Base;
using Parser.Base.Interfaces.Ast;
using Parser.TSQL.Base;
using Util.Extensions;

/// <summary>
/// Holds no state of its own. Its methods change the syntax tree passed to them in place, so
/// TranslateStatement works on a fresh parse of the script rather than on the caller's node.
/// </summary>
internal static class TempTableRewriter
{
  /// <summary>
  /// The types for which TranslateAssignmentValue wraps the value of an addition assignment in a
  /// one-argument call. Other types keep the value as written unless the string rule applies.
  /// </summary>
  private static readonly FrozenSet<DataType> NumericTypes = System.Collections.Frozen.FrozenSet.ToFrozenSet<DataType>(
    new DataType[] { DataType.TinyInt,
      DataType.SmallInt,
      DataType.Int,
      DataType.SmallMoney,
      DataType.Money,
      DataType.BigInt,
      DataType.Float,
      DataType.Decimal,
      DataType.Numeric
    }
  );
  /// <summary>
  /// The types for which TranslateAssignmentValue may rebuild an addition into a two-argument call.
  /// That happens only when the right operand is a quoted literal or one particular unqualified
  /// function call.
  /// </summary>
  private static readonly FrozenSet<DataType> StringTypes = System.Collections.Frozen.FrozenSet.ToFrozenSet<DataType>(
    new DataType[] { DataType.Char,
      DataType.NChar,
      DataType.Varchar,
      DataType.Text,
      DataType.NVarchar,
      DataType.NText,
      DataType.VarcharMax,
      DataType.NVarcharMax
    }
  );

  /// <summary>
  /// Always returns a one-element list. It holds either the original script unchanged, when the
  /// function isn't a candidate or yields no SELECTs, or the rewritten function printed back to
  /// text. Helpers may throw TranspilationException when column counts disagree or an assignment is
  /// not inside a SELECT. They throw TranspilationNotImplementedException when a condition or value
  /// reads the returned table or its own variable.
  /// </summary>
  public static IReadOnlyList<TranslatedStatement> TranslateStatement( CreateFunctionStatement function
                                                                     , string                  script
                                                                     , TokenRecord[]           records
                                                                     )
  {
    // Both values are read through a null-conditional cast, so a null function still reaches the
    // guard below and gets the original script back.
    FullyQualifiedName  name       = ( (IObjectDeclaration)function )?.DeclaredName.FullName2;
    MetadataObjectType? objectType = ( (IObjectDeclaration)function )?.ObjectType;

    // A function is rewritten only if it declares a table return type, has no Declaration yet and
    // carries an ExecuteAs name; ExecuteAs.FullName2 is later used as the returned table's name.
    // Any table-typed token in records also sends the script back unchanged.
    if( function?.ReturnType is not DataTypeSpec spec ||
        spec.GetDataType() != DataType.Table ||
        function.Declaration != null ||
        function.ExecuteAs == null ||
        records.SelectMany( i => i.GetTokens() )
               .Any( i => i.DataType?.GetDataType() == DataType.Table )
      )
      return new SingleItemList<TranslatedStatement>(
        TranslatedStatement.Build( name, objectType, script )
      );

    // The script is parsed again to get a tree that can be changed freely, plus the lexer whose
    // text BuildAssignmentQuery reads by range. Anything other than exactly one CREATE FUNCTION
    // statement leaves the script as is.
    if( Parser.TSQL.Sybase.Api.ParseScript( script, out BaseLexer lexer )?.Statements is not [ CreateFunctionStatement parsed ] )
      return new SingleItemList<TranslatedStatement>(
        TranslatedStatement.Build( name, objectType, script )
      );

    // Insert offsets let SplitBatches choose, for each INSERT, the last assignment that comes
    // before it.
    IReadOnlyList<InsertStatement> inserts =
      parsed.GetAllChildrenRecursivelyOfType<InsertStatement>();
    TokenRecord[] batches =
      ExtractVariableBatches( parsed, lexer, inserts.Select( i => i.TextRange.Offset )
                                                    .ToHashSet()
                            );
    // Builds one record per column definition, holding its name, position, whether Extra is set,
    // its collation and the default from GetDefaultValue. Null entries and other table items are
    // skipped, so index counts columns only.
    ValueRecord[] columns =
      ( (DataTypeSpec)parsed.ReturnType ).Columns.Where( i => i != null &&
                               i.GetItemType() == TableItemType.ColumnDefinition
                        )
          .Select( ( i, index ) => new ValueRecord(
                     i.DefaultValue.Name, index,
                     i.DefaultValue.Extra != null,
                     i.DefaultValue.Collation, GetDefaultValue( i.DefaultValue )
                   )
                 )
          .ToArray();
    // Columns for which GetEnabled is true are left out of the per-insert SELECT lists and come
    // back only in BuildFinalSelect. That is why the final list is rebuilt whenever the two arrays
    // differ in length.
    ValueRecord[] userColumns =
      columns.Where( i => i is not null && !i.GetEnabled() )
             .ToArray();

    SelectStatement[] selects =
      inserts.SelectMany( i => ToSelectStatements( i, userColumns ) )
             .ToArray();
    // Inserts that yield no SELECTs, including a body with no INSERT at all, return the original
    // script.
    if( selects.Length == 0 )
      return new SingleItemList<TranslatedStatement>(
        TranslatedStatement.Build( name, objectType, script )
      );

    // WrapUnion runs before the chain is built, so a member's own joins stay inside its wrapper.
    // The UNION ALL members added below go onto the wrapper's join list.
    SelectStatement first = WrapUnion( selects[ 0 ] );
    ApplyConditions( function.ExecuteAs.FullName2, first );
    AssignColumnNames( first, userColumns );

    // The head keeps its trailing Clause. It is saved here, cleared on every query that gains a
    // UNION ALL member, and restored after the loop, so it ends up only on the outermost query.
    QueryExpressionNode head    = first.SelectClause;
    QueryExpressionNode current = head;
    SetClauseNode2      clause  = head.Clause;
    for( var index = 1;
         index < selects.Length;
         index++
       )
      {
        // Each SELECT is attached as a UNION ALL join to the previous one, so three SELECTs nest
        // as head, then second, then third through Body.Clauses rather than as three joins on the
        // head. Conditions and names are applied per member because each INSERT may sit under
        // different IF branches.
        SelectStatement next = WrapUnion( selects[ index ] );
        current.Clause = null;
        current.Body.Clauses.Add(
          JoinClause2.Create( next.SelectClause, QueryJoinType.UnionAll )
        );
        current = next.SelectClause;
        ApplyConditions( function.ExecuteAs.FullName2, next );
        AssignColumnNames( next, userColumns );
      }

    head.Clause = clause;

    // Passing true when some columns were dropped makes BuildFinalSelect list every column
    // explicitly. Otherwise it selects the single resolved item.
    SelectStatement result =
      BuildFinalSelect( head, columns, columns.Length != userColumns.Length );
    // ToSelectStatements moved each insert's Target onto its SELECT source as a WITH clause. Those
    // list nodes are collected here so their entries move to the outer WITH clause.
    ListNode[] targets =
      inserts.Select( i => i.Target )
             .OfType<ListNode>()
             .ToArray();

    if( batches.Length != 0 ||
        targets.Length != 0
      )
      AddWithClause( result, batches, targets );

    // Sets the built SELECT as the Declaration and marks the function as a SELECT function.
    // Dropping ExecuteAs and FunctionOptions removes the returned table variable and the function
    // options before printing.
    parsed.Declaration = result;
    parsed.SetFunctionType( FunctionType.Select );
    parsed.ExecuteAs       = null;
    parsed.FunctionOptions = null;

    string output = new Parser.TSQL.Sybase.StringOutput().Script( (AstNode)parsed );
    return new SingleItemList<TranslatedStatement>(
      TranslatedStatement.Build( name, objectType, output )
    );
  }

  /// <summary>
  /// Works on an already parsed function and a given set of nodes. It returns the value batches,
  /// text replacements that turn each variable read into a query on its nearest batch, and a flag.
  /// The flag is true only when the nodes hold a cursor declaration, an UPDATE, a DELETE, a
  /// ConditionalStatement7 or a table-typed variable. A function that is not a table-returning
  /// candidate gets empty arrays and false.
  /// </summary>
  internal static ( TokenRecord[]                       TemporaryTables
                    , ( string Line, TextRange Range )[] OneToCreateStatements
                    , bool                               DidLeftovers
                    )
  ExtractReferences( CreateFunctionStatement function
                   , AstNode[]               nodes
                   , BaseLexer               lexer
                   )
  {
    var replacements =
      new List<( string Line, TextRange Range )>();
    TokenRecord[] batches = Array.Empty<TokenRecord>();

    if( function is { ReturnType: { } returnType, Declaration: null, ExecuteAs: not null } &&
        returnType.GetDataType() == DataType.Table
      )
      {
        if( nodes.Any( i => i is DeclareVariableStatement declare &&
                            declare.GetDeclareType() == DeclareType.Cursor ||
                            i is UpdateStatement2 or DeleteStatement or ConditionalStatement7
                     )
          )
          return ( Array.Empty<TokenRecord>(),
                   Array.Empty<( string Line, TextRange Range )>(),
                   true
                 );

        // Parameters are marked optional. BindReferences therefore gives an unassigned parameter
        // no value, BuildBatches drops it, and references to it get no replacement.
        IEnumerable<BindingRecord> parameters =
          function.Parameters.Select(
            i => new BindingRecord( i.Target, i.Source as DataTypeSpec,
                                    null, TextRange.Empty, true
                                  )
          );

        // Declared variables come from the nodes array passed in, not from a walk of the whole
        // function as in ExtractVariableBatches.
        BindingRecord[] bindings =
          nodes.OfType<DeclaredTypeNode>()
               .Select(
                 i => new BindingRecord( i.Identifier, i.DataType as DataTypeSpec,
                                         null,
                                         i.Value?.TextRange ?? TextRange.Empty,
                                         false
                                       )
               )
               .ToArray()
               .Union( parameters )
               .ToArray();

        // A table-typed variable or parameter makes the whole rewrite give up, signalled by the
        // true flag.
        if( bindings.Any( i => i.DataType?.GetDataType() == DataType.Table ) )
          return ( Array.Empty<TokenRecord>(),
                   Array.Empty<( string Line, TextRange Range )>(),
                   true
                 );
        // Having no variables or parameters at all means there is nothing to replace, which is not
        // a give-up case.
        if( bindings.Length == 0 )
          return ( Array.Empty<TokenRecord>(),
                   Array.Empty<( string Line, TextRange Range )>(),
                   false
                 );

        // DistinctBy keeps the first binding per name, so a declaration and a parameter with the
        // same name can't collide in ToDictionary.
        Dictionary<FullyQualifiedName, BindingRecord> byName =
          bindings.DistinctBy( i => i.GetName().FullName2 )
                  .ToDictionary( i => i.GetName().FullName2 );
        HashSet<int> insertOffsets =
          function.GetAllChildrenRecursivelyOfType<InsertStatement>()
                  .Select( i => i.TextRange.Offset )
                  .ToHashSet();
        // prefixNames is false here, so GetDependencies matches references by their plain names.
        batches = BuildBatches( function, bindings, lexer, insertOffsets, false );

        // Maps each variable name to every batch that assigns it, paired with that batch's span
        // and name. A variable that SplitBatches spread over several batches gets several
        // candidates.
        Dictionary<FullyQualifiedName, List<(TextRange, string)>> spans =
          batches.SelectMany(
                   batch => batch.GetTokens()
                                 .Select(
                                   i => new Triple<FullyQualifiedName, string, TextRange>(
                                     i.GetName().FullName2, batch.GetText(), batch.GetSpan()
                                   )
                                 )
                 )
                 .GroupBy( i => i.GetFirst() )
                 .ToDictionary(
                   i => i.Key, i => i.Select( j => ( j.GetThird(), j.GetSecond() ) )
                                     .ToList()
                 );

        // Every SimpleName matching a known variable is a candidate, including names that are
        // being assigned. BuildReplacement filters those out by their parent.
        IEnumerable<SimpleName> references =
          function.GetAllChildrenRecursivelyOfType<SimpleName>()
                  .Where( i => byName.ContainsKey( i.FullName2 ) );

        foreach( SimpleName reference in references )
          {
            // Picks the batch whose span ends closest before the reference, or one that overlaps
            // it at distance 0. Batches that start after the reference are ignored.
            if( spans.TryGetValue(
                  reference.FullName2, out List<(TextRange, string)> candidates
                )
              )
              {
                (string Name, int? Distance) nearest =
                  candidates
                    .Select( i => ( i.Item2, GetDistance( reference.TextRange, i.Item1 ) ) )
                    .Where( i => i.Item2.HasValue )
                    .OrderBy( i => i.Item2.Value )
                    .FirstOrDefault();

                // With no candidate left, FirstOrDefault yields (null, null) and the reference
                // stays as written.
                if( nearest.Name != null ||
                    nearest.Distance.HasValue
                  )
                  replacements.AddRange( BuildReplacement( reference, nearest.Name ) );
              }
          }
      }

    return ( batches, replacements.ToArray(), false );
  }

  /// <summary>
  /// Returns null when the candidate starts after the reference ends, 0 when the candidate ends
  /// after the reference starts, and otherwise the gap between them. For a reference at 100–105: a
  /// candidate at 40–60 gives 40, one at 90–102 gives 0, and one at 120–130 gives null.
  /// </summary>
  private static int? GetDistance( TextRange reference
                                 , TextRange candidate
                                 )
  {
    if( candidate.Offset > reference.EndOffset )
      return null;
    return candidate.EndOffset > reference.Offset
             ? 0
             : reference.Offset - candidate.EndOffset;
  }

  /// <summary>
  /// Reduces every binding to a single argument. A binding with several assignments is resolved per
  /// INSERT by keeping the latest assignment before each insert offset. If different INSERTs see
  /// different assignments, each becomes its own TokenRecord named after the batch plus a resolved
  /// suffix and a 1-based index.
  /// </summary>
  private static TokenRecord[] SplitBatches( TokenRecord[] batches
                                           , HashSet<int>  offsets
                                           )
  {
    var result = new List<TokenRecord>();
    foreach( TokenRecord batch in batches )
      {
        var kept = new List<BindingRecord>();
        foreach( BindingRecord binding in batch.GetTokens() )
          {
            SqlExpression[] arguments = binding.GetArguments();
            // Bindings with no arguments pass through unchanged, and a single argument also sets
            // the binding's span.
            if( arguments == null ||
                arguments.Length <= 0
              )
              kept.Add( binding );
            else if( binding.GetArguments().Length == 1 )
              {
                SqlExpression argument = binding.GetArguments()[ 0 ];
                BindingRecord copy     = binding.Clone();
                copy.SetArguments( new[] { argument } );
                copy.SetSpan( argument.TextRange );
                kept.Add( copy );
              }
            else
              {
                // Sorting latest first lets MergeClauseLists fold earlier conditional values into
                // later ones. It also lets SelectByOffsets find the last assignment before an
                // INSERT with FirstOrDefault.
                SqlExpression[] ordered =
                  binding.GetArguments()
                         .OrderByDescending( i => i.TextRange.Offset )
                         .ToArray();
                MergeClauseLists( ordered );
                SqlExpression[] selected = SelectByOffsets( ordered, offsets );
                // Exactly one chosen assignment keeps the binding in its batch. When no assignment
                // is chosen, neither branch adds the binding, so it disappears.
                if( selected.Length == 1 )
                  {
                    SqlExpression argument = selected[ 0 ];
                    BindingRecord copy     = binding.Clone();
                    copy.SetArguments( new[] { argument } );
                    copy.SetSpan( argument.TextRange );
                    kept.Add( copy );
                  }
                else
                  {
                    // For example, assignments at 10, 50 and 90 with INSERTs at 60 and 100 select
                    // 90 and then 50. That gives two records with indexes 1 and 2, each holding
                    // only this binding.
                    foreach( (SqlExpression expression, int index) in selected.Select( ( i, j ) => ( i, j ) ) )
                      {
                        BindingRecord copy = binding.Clone();
                        copy.SetArguments( new[] { expression } );
                        result.Add(
                          new TokenRecord(
                            $"{batch.GetText()}{StringResolver.GetString( -322509621 )}{index + 1}",
                            expression.TextRange,
                            new[] { copy }
                          )
                        );
                      }
                  }
              }
          }

        // A batch whose bindings were all split out or dropped produces no record of its own.
        if( kept != null &&
            kept.Count > 0
          )
          {
            // The batch span runs from the start of the earliest kept argument to the end of the
            // latest one, ordered by the span set on each binding.
            BindingRecord[] sorted =
              kept.OrderBy( i => i.GetSpan().Offset )
                  .ToArray();
            TextRange start = sorted.First()
                                    .GetArguments().First()
                                    .TextRange;
            TextRange end = sorted.Last()
                                  .GetArguments().First()
                                  .TextRange;
            TextRange span = new( start.Offset, end.EndOffset );
            TokenRecord copy = batch.Clone();
            copy.SetTokens( kept.ToArray() );
            copy.SetSpan( span );
            result.Add( copy );
          }
      }

    return result.ToArray();
  }

  /// <summary>
  /// Expects expressions sorted latest first. Each ClauseListNode4, which WrapConditional builds
  /// with conditions in Items and values in OtherItems, absorbs the condition/value pairs of the
  /// earlier conditional assignments back to the nearest earlier unconditional assignment, which
  /// becomes its LeadItem.
  /// </summary>
  private static void MergeClauseLists( SqlExpression[] expressions )
  {
    for( var index = 0;
         index < expressions.Length;
         index++
       )
      {
        if( expressions[ index ] is not ClauseListNode4 target )
          continue;

        for( var next = index + 1;
             next < expressions.Length;
             next++
           )
          {
            SqlExpression expression = expressions[ next ];
            if( expression is ClauseListNode4 source )
              {
                for( var item = 0;
                     item < source.Items.Count;
                     item++
                   )
                  {
                    // Parent links are cleared before each node is added to the target's lists.
                    source.Items[ item ].ParentNode      = null;
                    source.OtherItems[ item ].ParentNode = null;
                    target.Items.Add( source.Items[ item ] );
                    target.OtherItems.Add( source.OtherItems[ item ] );
                  }
              }
            else
              {
                target.LeadItem = expression;
                break;
              }
          }
      }
  }

  /// <summary>
  /// Walks the insert offsets latest first. For each one it takes the first expression in the
  /// latest-first array that starts before it, which is the last assignment preceding that INSERT.
  /// An INSERT with no earlier assignment adds nothing, and an assignment seen by several INSERTs
  /// appears once.
  /// </summary>
  private static SqlExpression[] SelectByOffsets( SqlExpression[] expressions
                                                , HashSet<int>    offsets
                                                )
  {
    var selected = new List<SqlExpression>();
    int[] ordered =
      offsets.OrderByDescending( i => i )
             .ToArray();
    for( var index = 0;
         index < ordered.Length;
         index++
       )
      {
        int maxOffset = ordered[ index ];
        SqlExpression match =
          expressions.FirstOrDefault( i => i.TextRange.Offset < maxOffset );
        if( match != null &&
            !selected.Contains( match )
          )
          selected.Add( match );
      }

    return selected.ToArray();
  }

  /// <summary>
  /// Delegates grouping to GroupByDependencies with the given dependency function. Each group
  /// becomes a TokenRecord named by a resolved prefix plus its 1-based position. Its span runs from
  /// its earliest argument's start to its latest argument's end, or is TextRange.Empty when the
  /// group has no arguments.
  /// </summary>
  private static TokenRecord[] GroupIntoBatches( IEnumerable<BindingRecord>                             bindings
                                               , Func<BindingRecord, IEnumerable<BindingRecord>> dependencies
                                               )
    => Util.DependencyExtensions
           .GroupByDependencies( bindings, dependencies, true, null )
           .Select(
             ( group, index ) =>
             {
               SqlExpression[] arguments =
                 group.SelectMany( i => i.GetArguments() ?? Array.Empty<SqlExpression>() )
                      .OrderBy( i => i.TextRange.Offset )
                      .ToArray();
               TextRange span =
                 arguments.Length == 0
                   ? TextRange.Empty
                   : new TextRange(
                     arguments.First().TextRange.Offset,
                     arguments.Last().TextRange.EndOffset
                   );
               return new TokenRecord(
                 $"{StringResolver.GetString( -322618352 )}{index + 1}",
                 span,
                 group.ToArray()
               );
             }
           )
           .ToArray();

  /// <summary>
  /// Lists the other assigned variables that this binding's values read. With no arguments there
  /// are none.
  /// </summary>
  private static IEnumerable<BindingRecord>
  GetDependencies( BindingRecord                                                binding
                 , IReadOnlyDictionary<FullyQualifiedName, BindingRecord> bindings
                 , bool                                                         prefixNames
                 )
  {
    SqlExpression[] arguments = binding.GetArguments();
    if( arguments == null ||
        arguments.Length <= 0
      )
      return Array.Empty<BindingRecord>();

    // A name counts only when it is not part of a schema-qualified name. With prefixNames it must
    // also end in an underscore.
    Func<AstNode, bool> isReference =
      node => node is SimpleName name &&
              ( node.ParentNode is not FullyQualifiedNameNode owner || !owner.HasSchema() ) &&
              ( !prefixNames || name.Name.EndsWith( '_' ) );

    var references = new List<SimpleName>();
    foreach( SqlExpression argument in binding.GetArguments() )
      references.AddRange(
        argument.GetAllChildrenRecursivelyWhere( isReference )
                .OfType<SimpleName>()
      );

    // With prefixNames, each name is rebuilt as a resolved prefix plus the name without trailing
    // underscores before lookup. The binding itself and names missing from the dictionary are
    // dropped, and duplicates are removed.
    return references.Select(
                       i => prefixNames
                              ? i.FullName2.WithName(
                                StringResolver.GetString( -322441981 ) +
                                       i.Name.TrimEnd( '_' ) )
                              : i.FullName2
                     )
                     .Where(
                       i => !i.Equals( binding.GetName().FullName2 ) &&
                            bindings.ContainsKey( i )
                     )
                     .Distinct()
                     .Select( i => bindings[ i ] );
  }

  /// <summary>
  /// Returns nothing when the reference's direct parent is a SetStatement, DeclaredTypeNode,
  /// OptionFlagsNode or variable-operation assignment. Otherwise it returns one pair: printed text
  /// for a query that selects the variable's column, named by ToTempVariableName, from the batch,
  /// and the reference's range.
  /// </summary>
  internal static (string Line, TextRange Range)[] BuildReplacement( SimpleName reference
                                                                   , string     batchName
                                                                   )
  {
    AstNode parent = reference.ParentNode;

    if( parent is SetStatement or DeclaredTypeNode or OptionFlagsNode ||
        parent is AssignmentNode2 assignment &&
        assignment.GetColumnKind() == ColumnExpressionType.VarOperation
      )
      return Array.Empty<(string Line, TextRange Range)>();

    DelegatingExpression query =
      DelegatingExpression.Wrap(
        QueryExpressionNode.Create(
          NodeListNode.CreateFrom(
            new AssignmentNode2[] {
              AssignmentNode2.CreateAssignment( (SqlExpression)ToTempVariableName( reference ) )
            }
          ),
          TableSourceList.FromTableName( FullyQualifiedNameNode.CreateFromObject( batchName ) )
        )
      );
    var output = new Parser.TSQL.Sybase.StringOutput();
    output.PrintNode( query );
    string text = output.ToString();

    return new[] {
      ( text, reference.TextRange )
    };
  }

  private static SimpleName ToTempVariableName( SimpleName reference )
  {
    // Strips leading '@' signs and appends a resolved suffix. A bare name found in
    // BaseTSqlSemanticEngine.antl is emitted as a bracketed identifier instead. AddWithClause and
    // BuildReplacement both use this mapping, so the WITH column and its lookup carry the same
    // name.
    string name = reference.Name.TrimStart( '@' );

    return BaseTSqlSemanticEngine.antl.Contains( name )
             ? new BracketedIdentifier2(
               name + StringResolver.GetString( -322509621 ), TextRange.Empty
             )
             : SimpleName.Create( reference.Name.TrimStart( '@' ) +
                                  StringResolver.GetString( -322509621 )
                                );
  }

  /// <summary>
  /// Returns a SELECT with no joins in Body.Clauses unchanged. Any other SELECT is wrapped in an outer
  /// SELECT of a single resolved item over it, under a resolved alias.
  /// </summary>
  private static SelectStatement WrapUnion( SelectStatement select )
  {
    OwnedList<JoinClause2> joins = select.SelectClause.Body.Clauses;
    if( joins == null ||
        joins.Count <= 0
      )
      return select;

    SelectStatement wrapper =
      SelectStatement.Create(
        NodeListNode.CreateFrom(
          new AssignmentNode2[] {
            AssignmentNode2.CreateAssignment(
              (SqlExpression)FullyQualifiedNameNode.CreateFromObject( StringResolver.GetString( -322505900 ) )
            )
          }
        ),
        select.SelectClause,
        SimpleName.Create( StringResolver.GetString( -322617454 ) )
      );
    // Copying the parent keeps the wrapper under the same IF statements, so BuildCondition's
    // parent walk still finds them.
    wrapper.ParentNode = select.ParentNode;

    return wrapper;
  }

  /// <summary>
  /// Builds one WITH entry per batch, named by the batch text. Its query has one item per binding:
  /// the binding's single argument, aliased by ToTempVariableName. Single() relies on SplitBatches
  /// having left each binding with exactly one argument.
  /// </summary>
  private static void AddWithClause( SelectStatement select
                                   , TokenRecord[]   batches
                                   , ListNode[]      targets
                                   )
  {
    var items = new List<KeyValueNode>();
    if( batches.Length != 0 )
      foreach( TokenRecord batch in batches )
        {
          QueryExpressionNode query =
            QueryExpressionNode.Create(
              NodeListNode.CreateFrom(
                batch.GetTokens()
                     .Select(
                       i => AssignmentNode2.CreateAssignment(
                         i.GetArguments().Single(), ToTempVariableName( i.GetName() )
                       )
                     )
                     .ToArray()
              )
            );
          items.Add(
            KeyValueNode.Create( SimpleName.Create( batch.GetText() ), query )
          );
        }

    // Entries from the inserts' own WITH clauses come after the batch entries.
    items.AddRange(
      targets.SelectMany( i => i.Items )
    );
    select.WithClause = ListNode.Create( items.ToArray() );
  }

  /// <summary>
  /// Only a query with a Body.Query specification gets a filter. The returned table's name is passed
  /// along so a condition that reads it throws.
  /// </summary>
  private static void ApplyConditions( FullyQualifiedName tableName, SelectStatement select )
  {
    Parser.TSQL.Base.Ast.QuerySpecification specification =
      select.SelectClause?.Body?.Query;
    if( specification == null )
      return;
    AddHavingCondition( specification, select, tableName );
  }

  /// <summary>
  /// ANDs the test of every enclosing IF whose THEN branch holds the node with the wrapped test of
  /// every IF whose ELSE branch holds it. An IF where the node is in neither branch adds nothing.
  /// Returns null when nothing applies. Each test is first checked against the table and variable
  /// names.
  /// </summary>
  private static SqlExpression BuildCondition( AstNode            node
                                             , FullyQualifiedName variableName
                                             , FullyQualifiedName tableName
                                             )
  {
    IfElseStatement[] branches =
      node.FindAllParentsOfType<IfElseStatement>()
          .ToArray();
    if( branches.Length == 0 )
      return null;

    SqlExpression condition = null;
    foreach( IfElseStatement branch in branches )
      {
        SqlExpression test = branch.Condition;
        if( variableName != null ||
            tableName != null
          )
          EnsureNoSelfReference( tableName, variableName, test );

        // For a node in the THEN branch of IF a and the ELSE branch of IF b, the result is a AND
        // the wrapped b, in the order FindAllParentsOfType returns them.
        bool inThen = IsDescendantOf( node, branch.ThenStatement );
        Parser.TSQL.Base.Ast.Statement elseStatement = branch.ElseStatement;
        bool inElse = elseStatement != null && IsDescendantOf( node, elseStatement );

        SqlExpression term;
        if( inThen )
          term = test;
        else if( inElse )
          term = WrapperNode10.Wrap( test );
        else
          continue;

        condition = condition == null
                      ? term
                      : BinaryExpression2.CreateAnd( condition, term );
      }

    return condition;
  }

  /// <summary>
  /// An unconditional value is returned unchanged after EnsureNoSelfReference checks it. A
  /// conditional value becomes a ClauseListNode4 holding the condition in Items and the value in
  /// OtherItems at the same index, which MergeClauseLists may later extend.
  /// </summary>
  private static SqlExpression WrapConditional( FullyQualifiedName tableName
                                              , FullyQualifiedName variableName
                                              , SqlExpression      expression
                                              )
  {
    SqlExpression condition = BuildCondition( expression, variableName, tableName );
    if( condition == null )
      {
        EnsureNoSelfReference( tableName, variableName, expression );
        return expression;
      }

    var clauses = new ClauseListNode4( expression.TextRange );
    // Both nodes move under the new list, so their old parent links are cleared.
    expression.ParentNode = null;
    condition.ParentNode  = null;
    clauses.Items.Add( condition );
    clauses.OtherItems.Add( expression );
    return clauses;
  }

  /// <summary>
  /// Walks parent links upward starting from the node's parent, so a node is never its own
  /// descendant. Matches by reference.
  /// </summary>
  private static bool IsDescendantOf( AstNode node
                                    , AstNode ancestor
                                    )
  {
    for( AstNode current = node?.ParentNode;
         current != null;
         current = current.ParentNode
       )
      if( ReferenceEquals( current, ancestor ) )
        return true;

    return false;
  }

  /// <summary>
  /// Names a SELECT's items by position: an item without an alias takes the user column at the same
  /// index. The single-item wrapper from WrapUnion is skipped.
  /// </summary>
  private static void AssignColumnNames( SelectStatement select
                                       , ValueRecord[]   columns
                                       )
  {
    OwnedList<AssignmentNode2> items = select.SelectClause.Body.Query.SelectClause.Nodes;
    if( items is { Count: 1 } &&
        items[ 0 ]?.Value is FullyQualifiedNameNode star &&
        star.GetObjectName4() == StringResolver.GetString( -322505900 )
      )
      return;

    // Any other list must have exactly as many items as there are user columns, or a
    // TranspilationException is thrown.
    if( columns.Length != items.Count )
      throw new TranspilationException( StringResolver.GetString( -322618363 ) );

    for( var index = 0;
         index < items.Count;
         index++
       )
      if( items[ index ].Target == null )
        items[ index ].Target = columns[ index ].Payload;
  }

  /// <summary>
  /// Without a rebuild, selects the single resolved item from the union chain under a resolved
  /// alias. With a rebuild, lists every column in table order: GetEnabled columns become an empty
  /// select named after the column, columns with a GetFirst expression use that expression, and the
  /// rest select the column by name.
  /// </summary>
  private static SelectStatement BuildFinalSelect( QueryExpressionNode query
                                                 , ValueRecord[]       columns
                                                 , bool                rebuildColumns
                                                 )
  {
    if( !rebuildColumns )
      return SelectStatement.Create(
        NodeListNode.CreateFrom(
          new AssignmentNode2[] {
            AssignmentNode2.CreateAssignment(
              (SqlExpression)FullyQualifiedNameNode.CreateFromObject( StringResolver.GetString( -322505900 ) )
            )
          }
        ),
        query,
        SimpleName.Create( StringResolver.GetString( -322617410 ) )
      );

    var items = new List<AssignmentNode2>();
    foreach( ValueRecord column in columns )
      {
        if( column.GetEnabled() )
          items.Add(
            AssignmentNode2.CreateAssignment(
              (SqlExpression)BaseTSqlTransformations.CreateEmptySelect(),
              SimpleName.Create( column.Payload.Name )
            )
          );
        else if( column.GetFirst() != null )
          {
            // The expression is detached before it becomes the item of a new assignment.
            column.GetFirst().ParentNode = null;
            items.Add( AssignmentNode2.CreateAssignment( column.GetFirst() ) );
          }
        else
          items.Add(
            AssignmentNode2.CreateAssignment( (SqlExpression)SimpleName.Create( column.Payload.Name ) )
          );
      }

    return SelectStatement.Create(
      NodeListNode.CreateFrom( items.ToArray() ),
      query,
      SimpleName.Create( StringResolver.GetString( -322617410 ) )
    );
  }

  /// <summary>
  /// Turns one INSERT into SELECTs. INSERT with a SELECT source reuses that SELECT and names its
  /// items; INSERT with VALUES builds one SELECT per row. Explicit columns are those with a
  /// GetSecond or GetFirst value; they are added whenever the INSERT's own column list leaves them
  /// out.
  /// </summary>
  private static SelectStatement[] ToSelectStatements( InsertStatement insert
                                                     , ValueRecord[]   columns
                                                     )
  {
    ValueRecord[] explicitColumns =
      columns.Where( i => i is not null &&
                          ( i.GetSecond() != null || i.GetFirst() != null )
                   )
             .ToArray();

    SelectStatement source = insert.Top;
    if( source != null )
      {
        // The insert's Target becomes the SELECT's WITH clause, and TranslateStatement later moves
        // its entries outward.
        source.WithClause = insert.Target;
        // The first query and every UNION member in Body.Clauses are named, since each member's items
        // map to columns by position.
        var queries = new List<QueryExpressionNode> { source.SelectClause };
        queries.AddRange(
          source.SelectClause.Body.Clauses.Select( i => i.Source )
        );
        AttachColumnNames( queries.ToArray() );
        return new[] { source };
      }

    OwnedList<OwnedEntriesNode> values = insert.Values;
    // An INSERT with neither a SELECT source nor any rows is rejected.
    if( values == null ||
        values.Count <= 0
      )
      throw new TranspilationException( StringResolver.GetString( -322617423 ) );

    SelectStatement[] selects =
      values.Select( i => SelectStatement.Create( BuildColumnList( i.Entries ) ) )
            .ToArray();
    // Each row SELECT takes the insert as its parent, so BuildCondition finds the same enclosing
    // IF statements as for the INSERT, also when the INSERT is itself a branch.
    ReadOnlySpanExtensions.ForEach(
      new ReadOnlySpan<SelectStatement>( selects ),
      i => i.ParentNode = insert
    );
    return selects;

    // Names unaliased items and adds missing explicit columns in each query. Does nothing when
    // there are no explicit columns.
    void AttachColumnNames( QueryExpressionNode[] queries )
    {
      if( explicitColumns == null ||
          explicitColumns.Length <= 0
        )
        return;

      foreach( QueryExpressionNode query in queries )
        {
          Parser.TSQL.Base.Ast.QuerySpecification specification = query.Body.Query;
          var items = new List<AssignmentNode2>();
          items.AddRange( specification.SelectClause.Nodes );

          for( var index = 0;
               index < items.Count;
               index++
             )
            {
              AssignmentNode2 item = items[ index ];
              if( item?.Value is FullyQualifiedNameNode star &&
                  star.GetObjectName4() == StringResolver.GetString( -322505900 )
                )
                continue;

              if( items[ index ].Target != null )
                continue;

              // A name comes from the INSERT's column list at the same position if there is one,
              // otherwise from the table column at that index.
              if( insert.Columns.Count > 0 )
                {
                  FullyQualifiedNameNode column =
                    insert.Columns.ElementAtOrDefault( index );
                  if( column != null )
                    {
                      items[ index ].Target = column.ObjectIdentifier;
                      continue;
                    }
                }

              ValueRecord record = columns.ElementAtOrDefault( index );
              if( record is not null )
                items[ index ].Target = record.Payload;
            }

          OwnedList<FullyQualifiedNameNode> insertColumns = insert.Columns;
          if( insertColumns != null &&
              insertColumns.Count > 0
            )
            foreach( ValueRecord column in explicitColumns )
              {
                SqlExpression value = column.GetSecond() ?? column.GetFirst();
                // The position is the column's index in the INSERT list if the column is listed
                // there, else its table position. Either way it is capped at the last original
                // select item.
                TypedPair<FullyQualifiedNameNode, int> match =
                  insert.Columns
                        .Select( ( i, j ) => new TypedPair<FullyQualifiedNameNode, int>( i, j ) )
                        .FirstOrDefault( i => i.GetFirst().GetObjectName4().EqualsSimple( column.Payload.Name ) );
                int position =
                  Math.Min(
                    match?.GetSecond() ?? column.GetCount(),
                    specification.SelectClause.Nodes.Count - 1
                  );

                // A column the INSERT names is already supplied by the select, so nothing is added
                // for it.
                if( match != null )
                  continue;

                // With three select items, an unlisted column at index 1 is inserted at position
                // 1, while one at index 5 is appended.
                if( column.GetCount() <= specification.SelectClause.Nodes.Count - 1 )
                  items.Insert(
                    position,
                    AssignmentNode2.CreateAssignment( value, SimpleName.Create( column.Payload.Name ) )
                  );
                else
                  items.Add(
                    AssignmentNode2.CreateAssignment( value, SimpleName.Create( column.Payload.Name ) )
                  );
              }

          // The rebuilt list replaces the specification's select clause.
          specification.SelectClause = NodeListNode.CreateFrom( items.ToArray() );
        }
    }

    NodeListNode BuildColumnList( OwnedList<SqlExpression> entries )
    {
      // Each row plus the explicit columns must cover every user column. For example, 2 entries
      // and 1 explicit column against 4 columns throws.
      if( entries.Count + explicitColumns.Length < columns.Length )
        throw new TranspilationException( StringResolver.GetString( -322618363 ) );

      var items = new List<AssignmentNode2>();
      AssignmentNode2[] rowItems = entries.Select( PairWithName ).ToArray();
      items.AddRange( rowItems );

      if( explicitColumns != null &&
          explicitColumns.Length > 0
        )
        {
          OwnedList<FullyQualifiedNameNode> insertColumns = insert.Columns;
          if( insertColumns != null &&
              insertColumns.Count > 0
            )
            foreach( ValueRecord column in explicitColumns )
              {
                // Explicit columns are handled only when the INSERT lists columns; otherwise the
                // row keeps just its own entries.
                SqlExpression value = column.GetSecond() ?? column.GetFirst();
                TypedPair<FullyQualifiedNameNode, int> match =
                  insert.Columns
                        .Select( ( i, j ) => new TypedPair<FullyQualifiedNameNode, int>( i, j ) )
                        .FirstOrDefault( i => i.GetFirst().GetObjectName4().EqualsSimple( column.Payload.Name ) );
                int position =
                  Math.Min(
                    match?.GetSecond() ?? column.GetCount(),
                    entries.Count - 1
                  );

                // An unlisted explicit column is inserted at its table position, or appended past
                // the row's end. A listed one replaces the row's item at its position only when
                // the row's entry there is a SimpleNode. It then takes the column's value and the
                // INSERT column's name.
                if( match == null )
                  {
                    if( column.GetCount() <= entries.Count - 1 )
                      items.Insert(
                        position,
                        AssignmentNode2.CreateAssignment( value, SimpleName.Create( column.Payload.Name ) )
                      );
                    else
                      items.Add(
                        AssignmentNode2.CreateAssignment( value, SimpleName.Create( column.Payload.Name ) )
                      );
                  }
                else if( entries.ElementAt( match.GetSecond() ) is SimpleNode )
                  items[ items.IndexOf( rowItems[ position ] ) ] =
                    AssignmentNode2.CreateAssignment(
                      value, SimpleName.Create( match.GetFirst().GetObjectName4() )
                    );
              }
        }

      return NodeListNode.CreateFrom( items.ToArray() );
    }

    // Names a row entry after the INSERT's column at the same index. With no column list, or past
    // its end, the entry stays unnamed and AssignColumnNames later names it by table position.
    AssignmentNode2 PairWithName( SqlExpression value, int index )
    {
      FullyQualifiedNameNode column = insert.Columns.ElementAtOrDefault( index );
      return AssignmentNode2.CreateAssignment(
        value, column != null ? SimpleName.Create( column.GetObjectName4() ) : null
      );
    }
  }

  /// <summary>
  /// Replaces each binding in the array with a clone carrying every value assigned to that
  /// variable. Values come from initialised declarations, SET statements, and SELECT-list
  /// assignments converted by BuildAssignmentQuery. WrapConditional wraps each value, so a value
  /// inside IF branches carries their condition.
  /// </summary>
  private static void BindReferences( CreateFunctionStatement function
                                    , BindingRecord[]         bindings
                                    , BaseLexer               lexer
                                    )
  {
    // Names are unique here because BuildBatches merges bindings by name first; ToDictionary would
    // throw on a duplicate.
    Dictionary<FullyQualifiedName, DataType?> dataTypes =
      bindings.ToDictionary( i => i.GetName().FullName2,
                             i => i.DataType?.GetDataType()
                           );

    // The SetStatement's LanguageLiteral and AnsiNullsOption are read as its name and value.
    // ToDictionary forces the query, so BuildAssignmentQuery and WrapConditional run, and may
    // throw, while the dictionary is built.
    Dictionary<FullyQualifiedName, ValuePair<SqlExpression, TextRange>[]> assignments =
      function.GetAllChildrenRecursivelyWhere(
                node => node is DeclaredTypeNode declared
                          ? declared.Value != null
                          : node is SetStatement ||
                            node is AssignmentNode2 assignment &&
                            assignment.GetColumnKind() == ColumnExpressionType.VarOperation &&
                            assignment.Name != null &&
                            assignment.Value != null
              )
              .Select<AstNode, (FullyQualifiedName Name, SqlExpression Value)>(
                node =>
                {
                  switch( node )
                    {
                    case DeclaredTypeNode declared:
                      return ( declared.Identifier.FullName2, declared.Value );
                    case SetStatement set:
                      return ( set.LanguageLiteral.FullName2, set.AnsiNullsOption );
                    case AssignmentNode2 assignment:
                      return ( assignment.Name.FullName2,
                               BuildAssignmentQuery( assignment, lexer, dataTypes ) );
                    default:
                      return ( null, null );
                    }
                }
              )
              .Where( i => i.Value != null )
              .GroupBy( i => i.Name )
              .ToDictionary(
                i => i.Key,
                i => i.Select(
                        j => new ValuePair<SqlExpression, TextRange>(
                          WrapConditional( function.ExecuteAs.FullName2, i.Key, j.Value ),
                          j.Value.TextRange
                        )
                      )
                      .ToArray()
              );

    for( var index = 0;
         index < bindings.Length;
         index++
       )
      {
        BindingRecord binding = bindings[ index ];
        // A variable with values gets them in their grouped order, but only when at least one was
        // found.
        if( assignments.TryGetValue( binding.GetName().FullName2,
                                     out ValuePair<SqlExpression, TextRange>[] values
                                   )
          )
          {
            SqlExpression[] arguments =
              values.Select( i => i.GetFirst() )
                    .ToArray();
            if( arguments != null &&
                arguments.Length > 0
              )
              {
                BindingRecord copy = binding.Clone();
                copy.SetArguments( arguments );
                bindings[ index ] = copy;
              }
          }
        else
          {
            // A variable with no assignment gets a single empty node. A parameter gets none, which
            // makes BuildBatches leave it out.
            BindingRecord copy = binding.Clone();
            copy.SetArguments(
              bindings[ index ].IsOptional()
                ? Array.Empty<SqlExpression>()
                : new SqlExpression[] { EmptyTypedNode.CreateEmptyNode() }
            );
            bindings[ index ] = copy;
          }
      }
  }

  /// <summary>
  /// Throws TranspilationNotImplementedException when the expression reads the returned table or
  /// the assigned variable through a name not qualified by a schema. Nothing is checked when the
  /// expression is null or both names are null.
  /// </summary>
  private static void EnsureNoSelfReference( FullyQualifiedName tableName
                                           , FullyQualifiedName variableName
                                           , SqlExpression      expression
                                           )
  {
    if( expression == null ||
        variableName is null &&
        tableName is null
      )
      return;

    if( expression.GetAllChildrenRecursivelyWhere(
                    node => node is SimpleName name &&
                            ( node.ParentNode is not FullyQualifiedNameNode owner || !owner.HasSchema() ) &&
                            ( tableName != null && name.FullName2.Equals( tableName ) ||
                              variableName != null && name.FullName2.Equals( variableName ) )
                  )
                  .Any()
      )
      throw new TranspilationNotImplementedException(
        StringResolver.GetString( -322617360 ), null
      );
  }

  /// <summary>
  /// Collects every declaration anywhere in the function plus the parameters, and batches them with
  /// prefixNames true. With no variables at all, no batches are built.
  /// </summary>
  private static TokenRecord[] ExtractVariableBatches( CreateFunctionStatement function
                                                     , BaseLexer               lexer
                                                     , HashSet<int>            offsets
                                                     )
  {
    BindingRecord[] declared =
      function.GetAllChildrenRecursivelyOfType<DeclaredTypeNode>()
              .Select( i => new BindingRecord( i.Identifier, i.DataType as DataTypeSpec,
                                               null,
                                               i.Value?.TextRange ?? TextRange.Empty,
                                               false
                                             )
                     )
              .ToArray();
    BindingRecord[] parameters =
      function.Parameters.Select( i => new BindingRecord( i.Target, i.Source as DataTypeSpec,
                                                          null, TextRange.Empty, true
                                                        )
                                )
              .ToArray();
    BindingRecord[] bindings =
      declared.Union( parameters )
              .ToArray();
    if( bindings == null ||
        bindings.Length <= 0
      )
      return Array.Empty<TokenRecord>();
    return BuildBatches( function, bindings, lexer, offsets, true );
  }

  /// <summary>
  /// Merges bindings that share a name into one clone holding all their arguments. BindReferences
  /// then replaces the array entries with assigned values, so it must run before the filter.
  /// </summary>
  private static TokenRecord[] BuildBatches( CreateFunctionStatement function
                                           , BindingRecord[]         bindings
                                           , BaseLexer               lexer
                                           , HashSet<int>            offsets
                                           , bool                    prefixNames
                                           )
  {
    BindingRecord[] merged =
      bindings.GroupBy( i => i.GetName().FullName2 )
              .Select(
                group =>
                {
                  SqlExpression[] arguments =
                    group.SelectMany( i => i.GetArguments() ?? Array.Empty<SqlExpression>() )
                         .ToArray();
                  BindingRecord first = group.First().Clone();
                  first.SetArguments( arguments );
                  return first;
                }
              )
              .ToArray();
    BindReferences( function, merged, lexer );

    // Bindings still without arguments, meaning unassigned parameters, are dropped before the
    // dependency dictionary is built, so GetDependencies ignores reads of them.
    BindingRecord[] assigned =
      merged.Where( i => i.GetArguments().Length != 0 )
            .ToArray();
    Dictionary<FullyQualifiedName, BindingRecord> byName =
      assigned.ToDictionary( i => i.GetName().FullName2 );

    // Dependency groups are then split per insert offset.
    return SplitBatches(
      GroupIntoBatches( assigned, i => GetDependencies( i, byName, prefixNames ) ),
      offsets
    );
  }

  /// <summary>
  /// Turns a SELECT-list variable assignment into a query expression that returns the assigned
  /// value, built on a copy of the enclosing SELECT.
  /// </summary>
  private static SqlExpression BuildAssignmentQuery( AssignmentNode2                                      assignment
                                                   , BaseLexer                                            lexer
                                                   , IReadOnlyDictionary<FullyQualifiedName, DataType?> dataTypes
                                                   )
  {
    // The assignment must sit exactly five parent levels below a SelectStatement, or a
    // TranspilationException is thrown.
    if( assignment.ParentNode?.ParentNode?.ParentNode
          ?.ParentNode?.ParentNode
          is not SelectStatement select )
      throw new TranspilationException( StringResolver.GetString( -322617478 ) );

    // Reparsing the SELECT's own text gives a separate copy, so replacing its select list leaves
    // the original tree intact.
    if( Parser.TSQL.Sybase.Api.ParseScript( lexer.GetText( select.TextRange ), out BaseLexer _ )
          ?.Statements is not [ SelectStatement copy ] )
      throw new TranspilationException( StringResolver.GetString( -322617723 ) );

    SqlExpression value = TranslateAssignmentValue( assignment, dataTypes );

    copy.SelectClause.Body.Query.SelectClause =
      NodeListNode.CreateFrom( new AssignmentNode2[] { AssignmentNode2.CreateAssignment( value ) } );
    DelegatingExpression query = DelegatingExpression.Wrap( copy.SelectClause );
    // The original's offsets and parent are copied, so range ordering and the IF-condition walk
    // treat the result as the original statement.
    query.StartOffset = select.StartOffset;
    query.EndOffset   = select.EndOffset;
    query.ParentNode  = select.ParentNode;

    return query;
  }

  /// <summary>
  /// Changes only addition assignments on a variable of known type. Any other operator, or a name
  /// without a recorded type, returns the value as written.
  /// </summary>
  private static SqlExpression TranslateAssignmentValue( AssignmentNode2                                      assignment
                                                       , IReadOnlyDictionary<FullyQualifiedName, DataType?> dataTypes
                                                       )
  {
    if( assignment.GetOperatorKind() != AssignmentOperatorType.AdditionAssignment )
      return assignment.Value;

    if( !dataTypes.TryGetValue( assignment.Name.FullName2, out DataType? found ) ||
        !found.HasValue
      )
      return assignment.Value;

    DataType dataType = found.Value;
    // The value is detached because it may move into a new call node.
    assignment.Value.ParentNode = null;

    if( StringTypes.Contains( dataType ) &&
        assignment.Value is BinaryExpression2 binary
      )
      {
        // For string types, a binary value whose right side is a quoted string, or a call to one
        // particular unqualified function, is rebuilt. The result is a call to another resolved
        // function taking the left and right operands.
        bool isNullFallback =
          binary.Right is QuotedStringLiteral ||
          binary.Right is QueryOptionsNode call &&
          call.Name != null &&
          !call.Name.HasSchema() &&
          call.Name.GetObjectName4().EqualsSimple( StringResolver.GetString( -322534055 ) );

        if( isNullFallback )
          {
            binary.Right.ParentNode = null;
            return QueryOptionsNode.Create(
              FullyQualifiedNameNode.CreateFromObject( StringResolver.GetString( -322561672 ) ),
              new SqlExpression[] { binary.Left, binary.Right }
            );
          }
      }

    // Numeric types wrap the whole value in a one-argument call. All other types keep it.
    if( !NumericTypes.Contains( dataType ) )
      return assignment.Value;
    return QueryOptionsNode.Create(
      FullyQualifiedNameNode.CreateFromObject( StringResolver.GetString( -322441939 ) ),
      new SqlExpression[] { assignment.Value }
    );
  }

  /// <summary>
  /// Adds the enclosing IF conditions to HAVING. Without any condition nothing changes.
  /// </summary>
  private static void AddHavingCondition( Parser.TSQL.Base.Ast.QuerySpecification specification
                                        , AstNode                                 node
                                        , FullyQualifiedName                      tableName
                                        )
  {
    SqlExpression condition = BuildCondition( node, null, tableName );
    if( condition == null )
      return;

    WhereClause2 having = specification.HavingClause;
    // An existing HAVING expression is wrapped and ANDed with the new condition, keeping both.
    if( having?.Expression is { } existing )
      {
        specification.HavingClause.Expression =
          BinaryExpression2.CreateAnd( DelegatingExpression.Wrap( existing ), condition );
        return;
      }

    specification.HavingClause = WhereClause2.CreateExpressionWhere( condition );
  }

  /// <summary>
  /// Returns the DEFAULT constraint's expression if there is one. A column that allows null gets an
  /// empty node, and a NOT NULL column without a default gets null.
  /// </summary>
  private static SqlExpression GetDefaultValue( ColumnDefinitionNode2 column )
  {
    SqlExpression value =
      column.Options
            .FirstOrDefault( i => i.GetConstraintType() == ColumnConstraintType.Default )
            ?.Reference?.Option;
    if( value != null )
      return value;
    if( column.GetNullability() != NullabilityType.NotNull )
      return EmptyTypedNode.CreateEmptyNode();
    return null;
  }
}
