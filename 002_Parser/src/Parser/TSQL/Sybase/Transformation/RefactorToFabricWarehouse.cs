using Meta;
using Parser.Base;
using Parser.Base.Binding;
using Parser.Base.Interfaces;
using Parser.Base.Interfaces.Ast;
using Parser.Base.Models;
using Parser.TSQL.Base;
using Parser.TSQL.Base.Ast;
using Parser.TSQL.Base.Models;
using System;
using System.Collections.Concurrent;
using System.Collections.Frozen;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using Util.Extensions;


namespace Parser.TSQL.Sybase.Transformation;

/// <summary>
/// Rewrites legacy Sybase scripts so that they run on a Fabric warehouse.
/// Constructs the warehouse does not support (constraints, default values, indexes, identity columns,
/// cursors, sequences, table variables, some options) are removed or replaced.
/// </summary>
public class RefactorToFabricWarehouse : BaseTSqlTransformations
{
    /// <summary>
    /// Compared case-insensitively with the option name on an execute-as statement. A match makes
    /// IsUnsupportedExecuteAs true, so RewriteStatement comments the whole statement out. It also
    /// makes the statement a rewrite candidate.
    /// </summary>
    private static readonly FrozenSet<string> UnsupportedExecuteOptions =
        new[]
        {
            StringResolver.GetString(-322572176),
            StringResolver.GetString(-322571365),
            StringResolver.GetString(-322571389),
            StringResolver.GetString(-322571355),
            StringResolver.GetString(-322548983)
        }.ToFrozenSet(StringComparer.OrdinalIgnoreCase);

    /// <summary>
    /// Names of unschemed option calls that make a QueryOptionsNode a rewrite candidate, compared
    /// case-insensitively. RewriteStatement matches the first entry again for the placeholder
    /// replacement and the second for the modulo replacement. RewriteProcedureNameOptions matches
    /// the fourth and fifth.
    /// </summary>
    private static readonly FrozenSet<string> UnsupportedQueryOptions =
        new[]
        {
            StringResolver.GetString(-322444751),
            StringResolver.GetString(-322443445),
            StringResolver.GetString(-322444198),
            StringResolver.GetString(-322548927),
            StringResolver.GetString(-322444214)
        }.ToFrozenSet(StringComparer.OrdinalIgnoreCase);

    /// <summary>
    /// Kinds of bound object whose database-qualified names IsRedirectedOrQualified rewrites (as
    /// in the Synapse and warehouse refactorings' TableContextTypes).
    /// </summary>
    private static readonly HashSet<ContextType> QualifiedReferenceTypes = [ContextType.Table, ContextType.TemporaryTable, ContextType.View];

    /// <summary>
    /// Each instance is bound to the lexer whose text its edit ranges index into. The static
    /// Transform creates one per statement, and GenerateIdentityColumnsToSetCreatedTable creates
    /// one for the lexer of its reparsed view.
    /// </summary>
    internal RefactorToFabricWarehouse(BaseLexer lex)
         : base(lex)
    {
    }

    /// <summary>
    /// Path from raw script text. ParseAndBind throws TranspilationException on the first syntax
    /// error and binds only when options carry a Binder. The list overload then does the work, and
    /// only the Ddl text of each result is kept, so names and object types of the results are
    /// dropped here.
    /// </summary>
    public static string Transform(string definition, TransformationOptions? options = null, TransformationContext? context = null)
    {
        // Parse the script and create objects.
        ParseAndBind(definition, out var lex, out var compilationUnit, options);
        // One statement can yield several snippets, for example a table followed by its collation
        // view, or the three sequence objects. All of them are flattened into one
        // newline-separated string in output order.
        return string.Join(Environment.NewLine, Transform(compilationUnit.Statements.Cast<Statement>(), lex, options, context).Select(s => s.Ddl));
    }

    /// <summary>
    /// Main entry point for iterating through the statements of the compilation unit and applying the transformations
    /// </summary>
    /// <param name="statements"> The statements to transform. </param>
    /// <param name="lex"> The lexer that was used to create the statements. </param>
    /// <param name="options"> Options for the transformation. </param>
    /// <param name="context"> (Optional) The context for the transformation. </param>
    /// <returns></returns>
    public static IReadOnlyList<TranslatedStatement> Transform(
    IEnumerable<Statement> statements,
        BaseLexer lex,
        TransformationOptions? options = null,
        TransformationContext? context = null)
    {
        var listBuilder = new List<TranslatedStatement>();
        // Options are dereferenced without null checks further down (Binder, RedirectionMap,
        // flags), so a default object is supplied here when the caller passes none.
        if (options == null)
        {
            options = new TransformationOptions();
        }
        // Materialized once because the statements are scanned twice: once to pick out alter-table
        // statements and once to transform.
        var statementArray = statements.ToArray();
        // The same array of every alter-table statement in the script is handed to each
        // statement's transform. Only the create-table path reads it, in
        // AssignProceduresTranslator.
        var alterTableStatements = statementArray.OfType<AlterTableStatement3>().ToArray();
        // Alter table statements are emitted together with the tables they belong to
        foreach (var statement in statementArray)
        {
            // Alter-table statements produce no output of their own. Those containing a primary,
            // unique or foreign key constraint are re-emitted by AssignProceduresTranslator after
            // their table's create-table output, and the rest do not appear in the result.
            if (statement is AlterTableStatement3)
                continue;
            // A fresh instance per statement. State that must carry from one statement to the next
            // lives in the shared context and options objects.
            var transformator = new RefactorToFabricWarehouse(lex);
            var transformResult = transformator.Transform(statement, alterTableStatements, options, context);
            listBuilder.AddRange(transformResult);
        }
        return listBuilder;
    }

    /// <summary>
    /// Parses, binds and creates the necessary objects for the transformation.
    /// </summary>
    /// <param name="definition">The definition to parse</param>
    /// <param name="lex">The lexer that was created</param>
    /// <param name="compilationUnit">The parsed compilation unit</param>
    /// <param name="options">Options for parsing of objects</param>
    private static void ParseAndBind(
    string definition,
    out BaseLexer lex,
    out BaseCompilationUnit compilationUnit,
    TransformationOptions? options)
    {
        // Only Binder is read here, so a missing options object simply means parsing without
        // binding.
        if (options == null)
        {
            options = new TransformationOptions();
        }
        // ParseScript also hands back the lexer. Callers keep it to create the per-statement
        // instance and to read source text by range.
        compilationUnit = Api.ParseScript(definition, out lex);
        // Only the first syntax error is reported, described against the original definition text.
        // Nothing is transformed from a script that has errors.
        if (compilationUnit.HasSyntaxErrors)
        {
            var exceptionMessage = Parser.Base.Helper.DescribeFirstError(compilationUnit.SyntaxErrors, definition);
            throw new TranspilationException(exceptionMessage);
        }
        // Binding attaches Info to name nodes. IsRedirectedOrQualified, RenameTableVariables,
        // BuildTableFromBinding and the user-type lookups read that Info, and their checks come
        // out false or null without it.
        if (options.Binder is not null)
        {
            options.Binder.Bind(compilationUnit);
        }
    }

    /// <summary>
    /// Transforms a single statement of the script.
    /// </summary>
    /// <param name="statement">The statement to transform.</param>
    /// <param name="alterTableStatements">The alter table statements of the script.</param>
    /// <param name="options">The transformation options.</param>
    /// <param name="context">The context of the transformation.</param>
    /// <returns>The resulting snippets of code that were translated.</returns>
    private IReadOnlyList<TranslatedStatement> Transform(Statement statement, AlterTableStatement3[] alterTableStatements, TransformationOptions options, TransformationContext? context)
    {
        // Create a list of the individual translations to be combined at the end
        var output = new List<(string Text, TextRange TextRange)>();
        // Without a caller context, added variables, claimed sequence ranges and non-distributed
        // tables are known only within this one statement.
        if (context is null)
        {
            context = new TransformationContext();
        }
        // Filled only by the table-valued function rewrite in RewriteStatement and passed on to
        // TempTableRewriter.TranslateStatement.
        var additionalVariables = Array.Empty<TokenRecord>();
        // First pass: edits specific to the top-level statement kind. Only a sequence returns
        // here; every other kind still goes through RewriteStatement, which may add more edits
        // over the same text.
        switch (statement)
        {
            // A top-level table gets an empty node list as context, so for a variable-named table
            // CanRewriteSequence is given no surrounding statements to inspect.
            case CreateTableStatement4 createTable:
                output.AddRange(TransformTableCreation(createTable, Array.Empty<AstNode>(), context));
                break;
            case CreateExternalTableStatement externalTable:
                output.AddRange(BuildStatementEdits(externalTable));
                break;
            case StatementAndBlockNode block:
                output.AddRange(GetOptionalClauseEdit(block));
                break;
            case CreateProcedureStatement procedure:
                output.AddRange(TransformProcedureParameters(procedure));
                break;
            case CreateViewStatement3 view:
                output.AddRange(TransformViewAttributes(view));
                break;
            case InsertStatement insert:
                output.AddRange(TransformInsert(Array.Empty<AstNode>(), insert, context, options));
                break;
            // A sequence is replaced wholesale by generated objects, so none of the edit,
            // normalization or alter-table handling below runs for it.
            case CreateSequenceStatement2 sequence:
                return TransformSequence(sequence);
        }
        // Set by RewriteStatement when TempTableRewriter rewrote a table-valued function. When
        // true, TransformToStatements returns the edited text as one statement instead of calling
        // TempTableRewriter.TranslateStatement.
        bool hasTableValuedRewrite = false;
        // A local function, so it can assign additionalVariables and hasTableValuedRewrite. It
        // only appends to output, so it must finish before ApplyTextEdits reads the list.
        RewriteStatement();
        // Applies the translations and reconciles overlapping changes
        string text = ApplyTextEdits(statement, output.ToArray());
        // Normalization runs once on the fully edited text, after all edits have been applied.
        string ddl = NormalizeSqlText(text);
        return TransformToStatements(statement, ddl, alterTableStatements, additionalVariables, hasTableValuedRewrite, options);

        // Second pass over every descendant accepted by IsRewriteCandidate. Order matters:
        // region-wide rewrites such as unsupported statements, table variables and row-count sets
        // run first, and later steps check IsEditedNode against output before touching a node, so
        // that an already rewritten region is not edited again.
        void RewriteStatement()
        {
            // An alter-table statement gets no descendant rewrites, so its text passes through
            // with only the first-pass edits, of which its kind has none.
            if (statement is AlterTableStatement3)
            {
                return;
            }
            // Every pass below draws from this array. Nodes keep the order of the recursive walk,
            // which FindFetchStatements and FindCursorStatements rely on when they scan forward
            // from a cursor declaration by index.
            AstNode[] nodes = statement.GetAllChildrenRecursivelyOfType<AstNode>().Where(node => IsRewriteCandidate(node, statement, options)).ToArray();
            // Unsupported kinds are commented out over their whole range. This includes execute-as
            // statements with an unsupported option.
            var unsupported = nodes.Where(IsUnsupportedStatement);
            AddDistinctEdits(output, unsupported.Select(node => CreateCommentEdit(node.TextRange)));
            if (statement is CreateFunctionStatement function)
            {
                var returnType = function.ReturnType;
                // Only a table-returning function that has no Declaration but has ExecuteAs set
                // goes through TempTableRewriter. That call returns extra tokens, edits, and
                // whether it rewrote anything.
                if (returnType != null && returnType.GetDataType() == DataType.Table && function.Declaration == null && function.ExecuteAs != null)
                {
                    var (tokens, edits, rewritten) = TempTableRewriter.ExtractReferences(function, nodes, Lex);
                    additionalVariables = tokens;
                    hasTableValuedRewrite = rewritten;
                    output.AddRange(edits);
                }
            }
            // Create-table statements nested inside this statement get the same column, index and
            // constraint edits as top-level ones, but with the candidate nodes as context for
            // CanRewriteSequence.
            var tables = nodes.OfType<CreateTableStatement4>().ToArray();
            var selects = nodes.OfType<SelectStatement>().ToArray();
            // Stays empty until BuildAdditionalDeclarations adds variable declarations to it.
            var extraStatements = new List<Statement>();
            foreach (var table in tables)
            {
                AddDistinctEdits(output, TransformTableCreation(table, nodes, context));
            }
            // Table variables in functions and triggers are left as they are. Elsewhere each
            // declaration gets a generated table, and references are renamed to match. Both sides
            // build the name as the same fixed prefix plus the variable name with leading '@'
            // removed, so they must change together.
            if (statement is not (CreateFunctionStatement or CreateTriggerStatement))
            {
                AddDistinctEdits(output, RewriteTableVariables(nodes, context));
                AddDistinctEdits(output, RenameTableVariables(statement));
            }
            // IsRewriteCandidate admits only row-count set statements that carry a value. Each is
            // commented out, and its limit is then applied to later selects, updates and deletes,
            // which GetPrecedingDefault looks up by their start offset.
            var setStatements = nodes.OfType<SetStatement>().ToArray();
            foreach (var setStatement in setStatements)
            {
                AddDistinctEdits(output, [CreateCommentEdit(setStatement.TextRange)]);
            }
            // Updates and deletes are limited first. Selects are then limited only when no earlier
            // edit already covers them.
            AddDistinctEdits(output, RewriteModificationRowCount(nodes, setStatements, context));
            foreach (var select in selects)
            {
                if (!IsEditedNode(output, select))
                {
                    output.AddRange(RewriteSelectRowCount(select, setStatements, context));
                }
            }
            foreach (var insertStatement in nodes.OfType<InsertStatement>())
            {
                if (!IsEditedNode(output, insertStatement))
                {
                    output.AddRange(TransformInsert(nodes, insertStatement, context, options));
                }
            }
            // Cursor declarations are the declare statements that carry a Value, which is the
            // cursor's select. Functions are excluded from the cursor rewrite.
            if (statement is not CreateFunctionStatement)
            {
                var cursors = nodes.OfType<DeclareVariableStatement>().Where(d => d.Value != null).ToArray();
                AddDistinctEdits(output, RewriteCursors(nodes, cursors, options));
            }
            // Collects the names passed on the left of arguments to execute statements accepted by
            // IsTempTableDeclaration. MapDataType keeps NChar, NVarChar and NText parameters or
            // variables with those names unmapped.
            var executedNames = nodes.Where(IsTempTableDeclaration)
                .OfType<ExecuteAsStatement>()
                .SelectMany(e => e.Arguments)
                .Select(a => a.Left)
                .OfType<INameNode>()
                .Select(n => n.FullName2)
                .Distinct()
                .ToHashSet();
            foreach (var dataType in nodes.OfType<DataTypeSpec>())
            {
                // Types inside a variable-named table recorded as non-distributed are not mapped.
                // User-defined types are the exception and are still resolved.
                bool isNonDistributed = dataType.GetDataType() != DataType.UserDefined && IsNonDistributedTempRange(context.NonDistributedTempTables, dataType.TextRange);
                if (!IsEditedNode(output, dataType) && !isNonDistributed)
                {
                    output.AddRange(RewriteDataType(dataType, executedNames, options));
                }
            }
            // A database qualifier on an object reference is commented out, leaving the schema and
            // object parts in place.
            foreach (var reference in nodes.OfType<NamedObjectReference>().Where(r => r != null && r.Database != null))
            {
                if (!IsEditedNode(output, reference.Database))
                {
                    output.Add(CreateCommentEdit(reference.Database.TextRange));
                }
            }
            var queryOptions = nodes.OfType<QueryOptionsNode>().ToArray();
            if (statement is CreateProcedureStatement procedureStatement)
            {
                // Only inside a procedure are the schema and the procedure name available to
                // substitute.
                AddDistinctEdits(output, RewriteProcedureNameOptions(queryOptions, procedureStatement.ProcedureName));
            }
            // An unschemed call with the first unsupported option name is replaced by a fixed
            // placeholder text. Distinct() avoids handling the same node twice.
            foreach (var option in queryOptions.Where(o => !o.Name.HasSchema() && o.Name.GetObjectName4().Equals(StringResolver.GetString(-322444751), StringComparison.OrdinalIgnoreCase)).Distinct())
            {
                if (!IsEditedNode(output, option))
                {
                    output.Add(ReplaceWithPlaceholder(option.TextRange));
                }
            }
            // Unschemed calls with the second unsupported option name become the modulo expression
            // built by BuildModuloReplacement.
            foreach (var option in queryOptions.Where(o => !o.Name.HasSchema() && o.Name.GetObjectName4().Equals(StringResolver.GetString(-322443445), StringComparison.OrdinalIgnoreCase)).Distinct())
            {
                if (!IsEditedNode(output, option))
                {
                    output.AddRange(BuildModuloReplacement(option));
                }
            }
            foreach (var column in DistinctColumns(queryOptions))
            {
                if (!IsEditedNode(output, column))
                {
                    output.AddRange(BuildDefaultNameEdit(column));
                }
            }
            // Nested statement-and-block nodes get the same optional-clause edit that a top-level
            // one gets in the first pass.
            foreach (var clause in nodes.OfType<StatementAndBlockNode>())
            {
                AddDistinctEdits(output, GetOptionalClauseEdit(clause));
            }
            // Pair nodes are commented out unless they sit inside a procedure statement.
            foreach (var pair in nodes.OfType<PairNode>())
            {
                if (pair.FindParentOfType<ProcedureStatement>() == null && !IsEditedNode(output, pair))
                {
                    output.Add(CreateCommentEdit(pair.TextRange));
                }
            }
            // Sequence references are rewritten only when HasSequenceLimitations is false.
            // Otherwise they stay as written.
            if (!options.HasSequenceLimitations)
            {
                AddRowCountAssignments(statement, nodes, output, context);
            }
            // BuildTableNameEdits receives the edits gathered so far, so it runs after the
            // structural rewrites above.
            output.AddRange(BuildTableNameEdits(statement, output));
            // Names starting with the fixed variable prefix are renamed into a schema-qualified
            // form by RewriteVariableReferences. IsRedirectedOrQualified and
            // BuildIdentitySeedQuery test the same prefix.
            var variableNames = nodes.OfType<FullyQualifiedNameNode>().Where(n => n.GetObjectName4().StartsWith(StringResolver.GetString(-322464340)));
            AddDistinctEdits(output, RewriteVariableReferences(variableNames, options.Binder));
            // Each SqlExpression with an Inner gets a token-prefix edit on that Inner. Computed
            // columns get the same treatment in TransformTableCreation.
            var wrappedExpressions = nodes.OfType<SqlExpression>().Where(e => e != null && e.Inner != null);
            AddDistinctEdits(output, wrappedExpressions.SelectMany(e => CreateTokenPrefixEdit(e.Inner)));
            // Redirection is skipped inside a create table, so the table keeps its own name.
            // Elsewhere, references to a table that has a generated collation view are replaced by
            // the view's name, passed through GetSchemaMappedName when it is set.
            if (statement is not CreateTableStatement4)
            {
                var redirectionMap = options.RedirectionMap;
                if (redirectionMap != null && !redirectionMap.IsEmpty)
                {
                    foreach (var name in statement.GetAllChildrenRecursivelyOfType<FullyQualifiedNameNode>().Where(n => options.RedirectionMap.ContainsKey(GetEffectiveName(n))).Distinct())
                    {
                        if (!IsEditedNode(output, name))
                        {
                            FullyQualifiedName target = options.GetSchemaMappedName != null
                                ? options.GetSchemaMappedName(options.RedirectionMap[GetEffectiveName(name)])
                                : options.RedirectionMap[GetEffectiveName(name)];
                            output.Add(CreateReplaceEdit(name.TextRange, target.AsString));
                        }
                    }
                }
            }
            // Qualifying unresolved names runs last among the name edits, after redirection.
            QualifyUnresolvedNames(nodes, output);
            // Declarations for variables introduced by the rewrites are inserted only when
            // InsertNewStatements is set. The nested view transform turns it off.
            if (options.InsertNewStatements)
            {
                output.AddRange(BuildAdditionalDeclarations(context.AdditionalVars, statement, extraStatements));
            }
        }
    }

    /// <summary>
    /// Renames each name that starts with the variable prefix to a lowercase name under a fixed
    /// schema. TrimStart removes any leading run of the prefix's characters, not just one copy.
    /// When the name is itself the WhereClause of a query directly inside a select statement, a
    /// create table built from its binding is inserted before that select.
    /// </summary>
    internal (string Text, TextRange TextRange)[] RewriteVariableReferences(IEnumerable<FullyQualifiedNameNode> names, IBinder binder)
    {
        var edits = new List<(string Text, TextRange TextRange)>();
        foreach (var name in names)
        {
            // Names without the prefix are skipped, so callers may pass unfiltered names.
            if (!name.GetObjectName4().StartsWith(StringResolver.GetString(-322464340)))
            {
                continue;
            }
            AstNode parent = name.ParentNode;
            // Matches exactly this nesting: select statement, query expression node, query
            // expression, query specification. Any other nesting still gets the rename below but
            // no table creation.
            if (parent is QuerySpecification query
                && query.WhereClause is { } whereName
                && parent.ParentNode is QueryExpression2
                && parent.ParentNode.ParentNode is QueryExpressionNode
                && parent.ParentNode.ParentNode.ParentNode is SelectStatement select
                && whereName.FullName2.Equals(name.FullName2))
            {
                // Null when the name has no bound items or any item type cannot be converted. Only
                // the rename is made in that case.
                var table = BuildTableFromBinding(whereName);
                if (table != null)
                {
                    // Inserted at the select's start offset and surrounded by newlines, so the
                    // table definition precedes the statement that reads it.
                    edits.Add((string.Concat(Environment.NewLine, new StringOutput().Script(new AstNode[] { table }), Environment.NewLine), new TextRange(select.StartOffset, select.StartOffset)));
                }
            }
            var printer = new StringOutput();
            printer.PrintNode(FullyQualifiedNameNode.CreateFromSchemaObject(StringResolver.GetString(-322596154), name.GetObjectName4().ToLowerInvariant().TrimStart(StringResolver.GetString(-322464340).ToCharArray())));
            edits.Add(CreateReplaceEdit(name.TextRange, printer.ToString()));
        }
        return edits.ToArray();
    }

    /// <summary>
    /// Builds a create table whose columns come from the binder's context items for the name. The
    /// result is all or nothing: a single unconvertible item returns null.
    /// </summary>
    private CreateTableStatement4? BuildTableFromBinding(FullyQualifiedNameNode name)
    {
        ContextInfo info = name.Info;
        if (info == null || info.Items == null || info.Items.Count <= 0)
        {
            return null;
        }
        // The table name must equal the replacement name that RewriteVariableReferences prints for
        // the same variable, since both are derived in the same way.
        var table = new CreateTableStatement4(TextRange.Empty)
        {
            Name = FullyQualifiedNameNode.CreateFromSchemaObject(StringResolver.GetString(-322596154), name.GetObjectName4().ToLowerInvariant().TrimStart(StringResolver.GetString(-322464340).ToCharArray()))
        };
        foreach (var item in info.Items)
        {
            var dataType = ConvertContextToDataType(item);
            if (dataType == null)
            {
                return null;
            }
            // Normalize may return null, in which case the converted type is used as it is.
            table.Columns.Add(TableColumnDefinition.Create(ColumnDefinitionNode2.Create(item.Name.Name, DataTypeNormalizer3.Normalize(dataType) ?? dataType)));
        }
        return table;
    }

    /// <summary>
    /// Only a member context whose type info has a DataType value converts. Precision and scale
    /// become literals only when present; for example, precision 10 with no scale gives a spec with
    /// 10 and null.
    /// </summary>
    internal DataTypeSpec? ConvertContextToDataType(ContextInfo info)
    {
        if (info is not MemberContextInfo member || member.TypeInfo is not { } typeInfo || !typeInfo.DataType.HasValue)
        {
            return null;
        }
        DataType dataType = AstConverter.ConvertDataType(typeInfo.DataType.Value);
        NumericLiteral? precision = typeInfo.Precision.HasValue ? NumericLiteral.FromValue(typeInfo.Precision.Value) : null;
        NumericLiteral? scale = typeInfo.Scale.HasValue ? NumericLiteral.FromValue(typeInfo.Scale.Value) : null;
        return DataTypeSpec.Create2(dataType, precision, scale);
    }

    /// <summary>
    /// Rewrites sequence references among the candidates. Then, for each position recorded in
    /// SequenceSelectCountRanges, it inserts a set statement that assigns the added count variable.
    /// The whole step is skipped in functions and when any candidate is a wrapped expression with
    /// the same fixed name that CollectInsertEdits tests.
    /// </summary>
    private void AddRowCountAssignments(Statement statement, AstNode[] nodes, List<(string Text, TextRange TextRange)> output, TransformationContext context)
    {
        if (statement is CreateFunctionStatement || nodes.Any(n => n is WrappedExpressionNode wrapped && wrapped.Inner9.Name.EqualsSimple(StringResolver.GetString(-322551291))))
        {
            return;
        }
        foreach (var pair in nodes.OfType<ExpressionPairNode>().Distinct())
        {
            if (!IsEditedNode(output, pair))
            {
                output.AddRange(RewriteSequenceReference(pair, context));
            }
        }
        // Each recorded range is a zero-length position after a statement whose sequence reference
        // was given a per-row source. One assignment is inserted there.
        foreach (var range in context.SequenceSelectCountRanges)
        {
            var assignment = CreateAssignment<SetStatement>(new WrappedExpressionNode(TextRange.Empty) { Inner9 = SimpleName.Create(StringResolver.GetString(-322551291)) }, StringResolver.GetString(-322596099));
            output.Add((Environment.NewLine + new StringOutput().Script(assignment), range));
        }
    }

    /// <summary>
    /// For each declaration with a table-typed variable that has columns, inserts a generated
    /// create table after the declaration. If the declaration also declares non-table variables,
    /// only each table variable is commented out; otherwise the whole declaration is. Example: a
    /// table variable declared together with an int keeps the int declaration.
    /// </summary>
    private IEnumerable<(string Text, TextRange TextRange)> RewriteTableVariables(AstNode[] nodes, TransformationContext context)
    {
        var edits = new List<(string Text, TextRange TextRange)>();
        foreach (var declaration in nodes.OfType<DeclareVariableStatement>().Where(d => d.Declarations.Any(v => v?.DataType?.GetDataType() == DataType.Table)))
        {
            // Computed once per declaration and used for every table variable in it.
            bool hasScalarVariables = declaration.Declarations.Any(v => v?.DataType?.GetDataType() != DataType.Table);
            foreach (var variable in declaration.Declarations)
            {
                if (variable?.DataType is not DataTypeSpec dataType || dataType.GetDataType() != DataType.Table)
                {
                    continue;
                }
                var columns = dataType.Columns;
                if (columns == null || columns.Count <= 0)
                {
                    continue;
                }
                // Columns whose definition node has Extra identity settings feed into
                // CanRewriteSequence together with the surrounding nodes.
                bool hasIdentity = columns.Any(c => c.DefaultValue?.Extra != null);
                bool canRewrite = CanRewriteSequence(nodes, variable.Identifier, hasIdentity, context);
                // When the rewrite is allowed, only column definitions are kept and their types
                // are mapped. Otherwise all items are copied as declared.
                var table = BuildTableVariableReplacement(columns, variable.Identifier.Name, canRewrite);
                var position = new TextRange(declaration.EndOffset, declaration.EndOffset);
                // The unmapped table is inserted as printed. The mapped one goes through
                // TerminateStatement so that it ends with the fixed ending.
                if (!canRewrite)
                {
                    edits.Add((Environment.NewLine + new StringOutput().Script(table), position));
                }
                else
                {
                    edits.Add((TerminateStatement(new StringOutput().Script(table)), position));
                }
                if (hasScalarVariables)
                {
                    edits.Add(CreateCommentEdit(variable.TextRange));
                }
            }
            if (!hasScalarVariables)
            {
                edits.Add(CreateCommentEdit(declaration.TextRange));
            }
        }
        return edits.ToArray();
    }

    /// <summary>
    /// Trims trailing whitespace, removes one trailing character when it equals a fixed text, then
    /// appends a fixed ending, always after a leading newline. This means the ending is never
    /// doubled when the printer already produced a terminator.
    /// </summary>
    private static string TerminateStatement(string text)
    {
        string trimmed = text.TrimEnd();
        if (trimmed.EndsWith(StringResolver.GetString(-322463873)))
        {
            trimmed = trimmed.Substring(0, trimmed.Length - 1);
        }
        return Environment.NewLine + trimmed + StringResolver.GetString(-322596128);
    }

    /// <summary>
    /// Renames every name that binding resolved to a table-typed variable, and the left operand of
    /// every BinaryOperandNode in the statement, to the generated table name: the fixed prefix plus
    /// the name without leading '@'.
    /// </summary>
    private IEnumerable<(string Text, TextRange TextRange)> RenameTableVariables(Statement statement)
    {
        var edits = new List<(string Text, TextRange TextRange)>();
        foreach (var name in statement.GetAllChildrenRecursivelyWhere(IsTableVariableReference).OfType<FullyQualifiedNameNode>())
        {
            var replacement = FullyQualifiedNameNode.CreateFromObject(StringResolver.GetString(-322521094) + name.GetObjectName4().TrimStart('@'));
            var printer = new StringOutput();
            printer.PrintNode(replacement);
            edits.Add((printer.ToString(), name.TextRange));
        }
        foreach (var operand in statement.GetAllChildrenRecursivelyOfType<BinaryOperandNode>())
        {
            var replacement = SimpleName.Create(StringResolver.GetString(-322521094) + operand.LeftOperand.Name.TrimStart('@'));
            var printer = new StringOutput();
            printer.PrintNode(replacement);
            edits.Add((printer.ToString(), operand.LeftOperand.TextRange));
        }
        return edits.ToArray();

        // A name counts only when its end reference is a variable whose declaring node has a table
        // data type. Unbound names are never renamed here.
        static bool IsTableVariableReference(AstNode node)
        {
            if (node is FullyQualifiedNameNode name)
            {
                var endReference = name.Info?.EndReference;
                if (endReference != null && endReference.Type == ContextType.Variable && endReference.Construct is DeclaredTypeNode variable && variable.DataType != null)
                {
                    return variable.DataType.GetDataType() == DataType.Table;
                }
            }
            return false;
        }
    }

    /// <summary>
    /// Replaces unschemed option calls whose single argument is a specific wrapped expression with
    /// a constant enclosed on both sides by the same fixed text. One option name yields the
    /// procedure's schema, the other its object name. A procedure without a schema uses a fixed
    /// default schema name.
    /// </summary>
    private IEnumerable<(string Text, TextRange TextRange)> RewriteProcedureNameOptions(QueryOptionsNode[] options, FullyQualifiedNameNode procedureName)
    {
        var edits = new List<(string Text, TextRange TextRange)>();
        string schema = procedureName.GetSchemaName4().IsNullOrEmpty() ? StringResolver.GetString(-322566374) : procedureName.GetSchemaName4();
        foreach (var option in options)
        {
            if (option.Name.HasSchema())
            {
                continue;
            }
            var arguments = option.Options;
            // Calls with no argument or with several arguments are left alone.
            if (arguments == null || arguments.Count != 1)
            {
                continue;
            }
            if (arguments[0]?.Operand is not WrappedExpressionNode argument || !argument.Inner9.Name.EqualsSimple(StringResolver.GetString(-322548890)))
            {
                continue;
            }
            // Option names other than the two matched below produce no edit.
            string optionName = option.Name.GetObjectName4();
            if (optionName.EqualsSimple(StringResolver.GetString(-322548927)))
            {
                edits.Add(CreateReplaceEdit(option.TextRange, StringResolver.GetString(-322503847) + schema + StringResolver.GetString(-322503847)));
            }
            else if (optionName.EqualsSimple(StringResolver.GetString(-322444214)))
            {
                edits.Add(CreateReplaceEdit(option.TextRange, StringResolver.GetString(-322503847) + procedureName.GetObjectName4() + StringResolver.GetString(-322503847)));
            }
        }
        return edits;
    }

    /// <summary>
    /// Replaces each sequence reference, a pair whose First is the sequence name, with
    /// BuildColumnWithDefault's expression. It then adds statements that move the sequence on by
    /// the number of values taken. Pair ranges are recorded in context.SequenceRanges because
    /// AddRowCountAssignments calls this for every pair, and each pair must be rewritten only once.
    /// </summary>
    private IEnumerable<(string Text, TextRange TextRange)> RewriteSequenceReference(ExpressionPairNode reference, TransformationContext context)
    {
        var edits = new List<(string Text, TextRange TextRange)>();
        // Already claimed when an earlier pair of the same statement was processed.
        if (context.SequenceRanges.Contains(reference.TextRange))
        {
            return Array.Empty<(string, TextRange)>();
        }
        var select = reference.FindParentOfType<SelectStatement>();
        // For a select with GROUP BY, the reference gets increment 1 with CreateEmptySelect as its
        // source. The count statement then uses the added count variable, whose assignment
        // AddRowCountAssignments inserts at the recorded position.
        if (select?.SelectClause?.Body?.Query is { GroupByClause: not null })
        {
            edits.Add((BuildSequenceCall(CreateEmptySelect(), 1), reference.TextRange));
            var assignment = BuildQualifiedColumn(reference.First.FullName2, SimpleName.Create(StringResolver.GetString(-322596099)), 1);
            // When the select is the source of an insert, the position is after the insert, so it
            // follows the whole statement.
            AstNode anchor = select.ParentNode is InsertStatement ? select.ParentNode : select;
            var position = new TextRange(anchor.EndOffset, anchor.EndOffset);
            // Add keeps a second grouped reference in the same statement from recording the
            // position twice. The variable name is also registered for declaration.
            context.SequenceSelectCountRanges.Add(position);
            context.AdditionalVars.Add(StringResolver.GetString(-322596099));
            edits.Add((Environment.NewLine + new StringOutput().Script(assignment), position));
            return edits;
        }
        // Otherwise every pair in the enclosing statement is handled now. Each pair receives the
        // running count for its sequence; for example, three references to one sequence get
        // increments 1, 2 and 3, and one BuildQualifiedColumn statement with count 3 is appended
        // after the statement.
        var parentStatement = reference.FindParentOfType<Statement>();
        var pairs = parentStatement.GetAllChildrenRecursivelyOfType<ExpressionPairNode>().ToArray();
        var counts = new Dictionary<FullyQualifiedName, int>();
        foreach (var pair in pairs)
        {
            // Add both claims the pair and skips pairs that an earlier call has already
            // claimed.
            if (context.SequenceRanges.Add(pair.TextRange))
            {
                // count the number of values taken from each sequence
                if (!counts.TryAdd(pair.First.FullName2, 1))
                {
                    counts[pair.First.FullName2]++;
                }
                // The count read here has already been increased for this pair, so the first
                // reference gets 1.
                edits.Add((BuildSequenceCall(null, counts[pair.First.FullName2]), pair.TextRange));
            }
        }
        foreach (var count in counts)
        {
            var assignment = BuildQualifiedColumn(count.Key, null, count.Value);
            var position = new TextRange(parentStatement.EndOffset, parentStatement.EndOffset);
            edits.Add((Environment.NewLine + new StringOutput().Script(assignment), position));
        }
        return edits;

        // Prints BuildColumnWithDefault's node, built from reference.First with the given source
        // and increment.
        string BuildSequenceCall(SqlExpression? source, int increment)
        {
            var column = BuildColumnWithDefault(reference.First, source, increment);
            var printer = new StringOutput();
            printer.PrintNode(column);
            return printer.ToString();
        }
    }

    /// <summary>
    /// Adds an int declaration for every name in AdditionalVars to the extra statements.
    /// BuildStatementEdit turns them into edits against the statement. Nothing is returned when
    /// there is nothing to declare.
    /// </summary>
    private (string Text, TextRange TextRange)[] BuildAdditionalDeclarations(HashSet<string> variables, Statement statement, List<Statement> statements)
    {
        if (!IReadOnlyCollectionExtensions.IsNullOrEmpty(variables))
        {
            statements.AddRange(variables.Select(v => CreateVariableDeclaration(v, DataTypeSpec.Create3(DataType.Int), null)));
        }
        if (statements.Count <= 0)
        {
            return Array.Empty<(string, TextRange)>();
        }
        return BuildStatementEdit(statement, statements.ToArray(), true, false);
    }

    /// <summary>
    /// Builds the create table statement followed by the constraints that belong to it
    /// </summary>
    private IReadOnlyList<TranslatedStatement> AssignProceduresTranslator(CreateTableStatement4 table, string ddlBody, AlterTableStatement3[] alterTableStatements, TransformationOptions options)
    {
        FullyQualifiedName? name = table == null ? null : ((IObjectDeclaration)table).DeclaredName.FullName2;
        MetadataObjectType? type = table == null ? null : ((IObjectDeclaration)table).ObjectType;
        var ddlStatements = new List<TranslatedStatement>();
        var constraints = new List<AlterTableStatement3>();

        // The body comes first. Constraints, if any, follow after a separator line.
        var ddlBuilder = new StringBuilder();
        ddlBuilder.AppendLine(ddlBody);
        // BuildColumnConstraints and BuildTableConstraints produce alter-table statements for the
        // column definition nodes and the table constraint items.
        foreach (var item in table.Columns)
        {
            switch (item.GetItemType())
            {
                case TableItemType.ColumnDefinition:
                    constraints.AddRange(BuildColumnConstraints(item.DefaultValue, table.Name));
                    break;
                case TableItemType.Constraint:
                    constraints.AddRange(BuildTableConstraints(item.Options, table.Name));
                    break;
            }
        }
        // Add key constraints of the alter table statements
        var constraintsToMove = alterTableStatements.Where(s => s.ConstraintItems.Any(c =>
            c.GetTableItemType() == TableItemType.Constraint
            && c.Definition.GetConstraintType() is AlterTableConstraintType.PrimaryKey or AlterTableConstraintType.Unique or AlterTableConstraintType.ForeignKey)
            && GetEffectiveName(s.TableName).Equals(GetEffectiveName(table.Name)));
        // Every alter-table statement of the script on this table that holds a primary, unique or
        // foreign key constraint item is appended here as a whole.
        constraints.AddRange(constraintsToMove);
        // A fixed separator line goes between the body and the first constraint. AppendTableItems
        // puts the same separator between the constraints.
        if (constraints != null && constraints.Count > 0)
        {
            ddlBuilder.AppendLine(StringResolver.GetString(-322481757));
            AppendTableItems(constraints, ddlBuilder);
        }

        // The table and its constraints form one translated statement. A collation view, when one
        // is needed, follows as a second statement.
        ddlStatements.Add(TranslatedStatement.Build(name, type, ddlBuilder.ToString()));
        // Runs for every table, because it also removes the table's redirection entry when no view
        // is needed.
        var tableCreated = GenerateIdentityColumnsToSetCreatedTable(table, options);

        if (tableCreated is not null)
        {
            ddlStatements.Add(tableCreated);
        }

        return ddlStatements;
    }

    /// <summary>
    /// Creates a valid ddl statement with the routine and its body
    /// </summary>
    private IReadOnlyList<TranslatedStatement> TransformToStatements(Statement statement, string ddlBody, AlterTableStatement3[] alterTableStatements, TokenRecord[] tokens, bool hasTableValuedRewrite, TransformationOptions options)
    {
        // Statements that declare no object get null name and type.
        var declaration = statement as IObjectDeclaration;
        FullyQualifiedName? name = declaration?.DeclaredName.FullName2;
        MetadataObjectType? type = declaration?.ObjectType;
        switch (statement)
        {
            // A table can expand into a table statement plus a view.
            case CreateTableStatement4 table:
                return AssignProceduresTranslator(table, ddlBody, alterTableStatements, options);
            // Functions whose table-valued body was not rewritten are split by TempTableRewriter,
            // using the tokens extracted earlier.
            case CreateFunctionStatement function when !hasTableValuedRewrite:
                return TempTableRewriter.TranslateStatement(function, ddlBody, tokens);
        }
        return [TranslatedStatement.Build(name, type, ddlBody)];
    }

    /// <summary>
    /// A sequence becomes three objects built as syntax trees and emitted in this order: a table
    /// named after the sequence, a value function, and an increment procedure. Both routines begin
    /// with the declarations from CreateSequenceDeclarations.
    /// </summary>
    private static IReadOnlyList<TranslatedStatement> TransformSequence(CreateSequenceStatement2 sequence)
    {
        var counterVariable = CreateSequenceDeclarations(sequence);
        return [BuildCounterTableStatement(sequence), BuildNextValueFunction(), BuildIncrementProcedure()];

        // Computes a value for a given step parameter from the sequence table. It selects a stored
        // term plus a multiplier times (parameter − 1) into the result variable. A null result is
        // then recomputed, a result below the lower limit is handled, and then a result above the
        // upper limit.
        TranslatedStatement BuildNextValueFunction()
        {
            var declaration = CreateVariableDeclaration(StringResolver.GetString(-322465010), DataTypeSpec.Create3(sequence.Options?.GetDataType() ?? DataType.Int), null);
            var assignment = new AssignmentNode2(TextRange.Empty);
            assignment.SetColumnKind(ColumnExpressionType.VarOperation);
            assignment.Name = SimpleName.Create(StringResolver.GetString(-322465010));
            assignment.SetOperatorKind(AssignmentOperatorType.Assignment);
            // Example: with the stored term 5, the multiplier 2 and parameter 3, the result is 5 +
            // 2 × (3 − 1) = 9.
            assignment.Value = BinaryExpression2.Create(
                SimpleName.Create(StringResolver.GetString(-322465021)),
                OperatorType.Addition,
                DelegatingExpression.Wrap(BinaryExpression2.Create(
                    SimpleName.Create(StringResolver.GetString(-322464824)),
                    OperatorType.Multiplication,
                    DelegatingExpression.Wrap(BinaryExpression2.Create(SimpleName.Create(StringResolver.GetString(-322465120)), OperatorType.Subtraction, NumericLiteral.FromValue(1))))));
            var selectList = new NodeListNode(TextRange.Empty);
            selectList.Nodes.Add(assignment);
            var select = new SelectStatement(TextRange.Empty)
            {
                SelectClause = new QueryExpressionNode(TextRange.Empty)
                {
                    Body = new QueryExpression2(TextRange.Empty)
                    {
                        Query = new QuerySpecification(TextRange.Empty)
                        {
                            SelectClause = selectList,
                            GroupByClause = TableSourceList.FromTableName(sequence.SequenceName),
                            FromClause = new ToggleOptionNode(TextRange.Empty) { Condition = NumericLiteral.FromValue(1) }
                        }
                    }
                }
            };
            // Past the upper limit: when the flag variable is 0 the result is set to a fixed
            // variable. Otherwise it wraps by the amount past the limit; for example, with added
            // term 1, limit 10 and result 12 it becomes 1 + 12 − 10 = 3.
            var aboveMaximum = IfElseStatement.Create(
                BinaryExpression2.Create(SimpleName.Create(StringResolver.GetString(-322464775)), OperatorType.Equality, NumericLiteral.FromValue(0)),
                CreateAssignment<SetStatement>(SimpleName.Create(StringResolver.GetString(-322465068)), StringResolver.GetString(-322465010)));
            aboveMaximum.ElseStatement = CreateAssignment<SetStatement>(
                BinaryExpression2.Create(
                    BinaryExpression2.Create(SimpleName.Create(StringResolver.GetString(-322464833)), OperatorType.Addition, SimpleName.Create(StringResolver.GetString(-322465010))),
                    OperatorType.Subtraction,
                    SimpleName.Create(StringResolver.GetString(-322464805))),
                StringResolver.GetString(-322465010));
            var upperCheck = IfElseStatement.Create(
                BinaryExpression2.Create(SimpleName.Create(StringResolver.GetString(-322465010)), OperatorType.GreaterThan, SimpleName.Create(StringResolver.GetString(-322464805))),
                StatementBlock3.FromStatements(new Statement[] { aboveMaximum }));
            // Below the lower limit, with the same flag test. Wrapping gives term − (lower −
            // result); for example, term 100, lower limit 1 and result −2 give 100 − 3 = 97.
            var belowMinimum = IfElseStatement.Create(
                BinaryExpression2.Create(SimpleName.Create(StringResolver.GetString(-322464775)), OperatorType.Equality, NumericLiteral.FromValue(0)),
                CreateAssignment<SetStatement>(SimpleName.Create(StringResolver.GetString(-322465068)), StringResolver.GetString(-322465010)));
            belowMinimum.ElseStatement = CreateAssignment<SetStatement>(
                BinaryExpression2.Create(
                    SimpleName.Create(StringResolver.GetString(-322464833)),
                    OperatorType.Subtraction,
                    DelegatingExpression.Wrap(BinaryExpression2.Create(SimpleName.Create(StringResolver.GetString(-322464854)), OperatorType.Subtraction, SimpleName.Create(StringResolver.GetString(-322465010))))),
                StringResolver.GetString(-322465010));
            var lowerCheck = IfElseStatement.Create(
                BinaryExpression2.Create(SimpleName.Create(StringResolver.GetString(-322465010)), OperatorType.LessThan, SimpleName.Create(StringResolver.GetString(-322464854))),
                StatementBlock3.FromStatements(new Statement[] { belowMinimum }));
            // The nullCheck branch recomputes the result with BuildCounterOffset from another
            // variable, meaning that variable plus multiplier × (parameter − 1).
            var nullCheck = IfElseStatement.Create(
                new NotExpression2(TextRange.Empty) { Operand = SimpleName.Create(StringResolver.GetString(-322465010)) },
                CreateAssignment<SetStatement>(BuildCounterOffset(StringResolver.GetString(-322464833)), StringResolver.GetString(-322465010)));
            // The result variable is the returned expression.
            var returnStatement = new SingleExpressionStatement(TextRange.Empty) { Expression = SimpleName.Create(StringResolver.GetString(-322465010)) };
            var function = new CreateFunctionStatement(TextRange.Empty);
            function.SetFunctionType(FunctionType.Block);
            function.FunctionName = FullyQualifiedNameNode.CreateFromSchemaObject(sequence.SequenceName.GetSchemaName4(), StringResolver.GetString(-322465102) + sequence.SequenceName.GetObjectName4());
            function.ReturnType = DataTypeSpec.Create3(sequence.Options?.GetDataType() ?? DataType.Int);
            var body = new StatementBlock3(TextRange.Empty);
            function.Parameters.Add(new OptionFlagsNode(TextRange.Empty)
            {
                Target = SimpleName.Create(StringResolver.GetString(-322465120)),
                Source = DataTypeSpec.Create3(sequence.Options?.GetDataType() ?? DataType.Int)
            });
            // The null check comes before both range checks, so a recomputed value is
            // range-checked too.
            body.Statements.AddRange(new Statement[] { counterVariable, declaration, select, nullCheck, lowerCheck, upperCheck, returnStatement });
            function.FunctionOptions = body;
            return TranslatedStatement.Build(function.FunctionName.FullName2, MetadataObjectType.Function, new StringOutput().Script(function));
        }

        // The procedure sets the result to a stored term plus multiplier × parameter.
        // BuildCounterLoopCondition applies range handling with its own wrap formulas, and the
        // update then writes the result back to the sequence table.
        TranslatedStatement BuildIncrementProcedure()
        {
            // Example: stored term 9, multiplier 2 and parameter 3 give 9 + 2 × 3 = 15.
            var increment = BinaryExpression2.Create(
                SimpleName.Create(StringResolver.GetString(-322464795)),
                OperatorType.Addition,
                DelegatingExpression.Wrap(BinaryExpression2.Create(SimpleName.Create(StringResolver.GetString(-322464824)), OperatorType.Multiplication, SimpleName.Create(StringResolver.GetString(-322465120)))));
            var update = new UpdateStatement2(TextRange.Empty);
            update.Filter = sequence.SequenceName;
            var setItem = new UpdateSetItemNode(TextRange.Empty);
            setItem.SetUpdateSetItemType(UpdateSetItemType.Operator);
            setItem.Value = FullyQualifiedNameNode.CreateFromObject(StringResolver.GetString(-322465021));
            setItem.Expression = SimpleName.Create(StringResolver.GetString(-322465010));
            setItem.SetAssignmentOperatorType(AssignmentOperatorType.Assignment);
            update.Hints.Add(setItem);
            // Declarations, the seed query, counter declarations and the init query come from
            // helpers and are placed before the assignment, the range check and the update.
            var body = StatementBlock3.FromStatements(new Statement[]
            {
                counterVariable,
                BuildSequenceSeedQuery(sequence),
                CreateCounterDeclarations(sequence),
                BuildSequenceInitQuery(sequence),
                CreateAssignment<SetStatement>(increment, StringResolver.GetString(-322465010)),
                BuildCounterLoopCondition(),
                update
            });
            var procedure = new CreateProcedureStatement(TextRange.Empty)
            {
                ProcedureName = FullyQualifiedNameNode.CreateFromSchemaObject(sequence.SequenceName.GetSchemaName4(), StringResolver.GetString(-322547402) + sequence.SequenceName.GetObjectName4())
            };
            procedure.Statements.Add(body);
            procedure.ProcedureParameters.Add(new OptionFlagsNode(TextRange.Empty)
            {
                Target = SimpleName.Create(StringResolver.GetString(-322465120)),
                Source = DataTypeSpec.Create3(sequence.Options?.GetDataType() ?? DataType.Int)
            });
            return TranslatedStatement.Build(procedure.ProcedureName.FullName2, MetadataObjectType.Procedure, new StringOutput().Script(procedure));
        }
    }

    /// <summary>
    /// Prints each alter-table statement with trailing spaces, newlines and semicolons stripped,
    /// then appends a fixed ending. The separator goes between items but not after the last; for
    /// example, two items give item, separator, item.
    /// </summary>
    internal void AppendTableItems(List<AlterTableStatement3> items, StringBuilder builder)
    {
        for (int i = 0; i < items.Count; i++)
        {
            var item = items[i];
            builder.AppendLine($"{new StringOutput().Script(item).TrimEnd(' ', '\n', '\r', ';')}{StringResolver.GetString(-322571422)}");
            if (i < items.Count - 1)
            {
                builder.AppendLine(StringResolver.GetString(-322481757));
            }
        }
    }

    /// <summary>
    /// Collects edits for a create table. Per column it removes a keyword span, check constraints
    /// and collated columns, and prefixes computed expressions. Identity and column constraints are
    /// rewritten for ordinary tables and for variable-named tables that may be rewritten. Indexes,
    /// table constraints and table options are removed as allowed.
    /// </summary>
    private IEnumerable<(string Text, TextRange TextRange)> TransformTableCreation(CreateTableStatement4 table, AstNode[] nodes, TransformationContext context)
    {
        var edits = new List<(string Text, TextRange TextRange)>();
        bool isVariableName = IsVariableName(table.Name.GetObjectName4());
        // On a column item, DefaultValue holds the column definition node, which is what all the
        // column helpers below read.
        var columns = table.Columns.Where(c => c.GetItemType() == TableItemType.ColumnDefinition).Select(c => c.DefaultValue).ToArray();
        bool hasIdentity = columns.Any(c => c.Extra != null);
        bool canRewrite = false;
        // Only variable-named tables are tested. Ordinary tables keep canRewrite false, but
        // !isVariableName still lets their identities and constraints be rewritten.
        if (isVariableName)
        {
            canRewrite = CanRewriteSequence(nodes, table.Name.ObjectIdentifier, hasIdentity, context);
        }
        foreach (var column in columns)
        {
            RemoveKeyword(column);
            RemoveCheckConstraint(column);
            // Computed column expressions get the same token-prefix edit as wrapped expressions in
            // RewriteStatement.
            edits.AddRange(CreateTokenPrefixEdit(column.ComputedExpression));
            RemoveCollatedColumn(column);
            if (!isVariableName || canRewrite)
            {
                RewriteIdentity(column);
                RewriteColumnConstraints(column);
            }
        }
        // Index items are commented out in full.
        foreach (var index in table.Columns.Where(c => c.GetItemType() == TableItemType.Index))
        {
            edits.Add(CreateCommentEdit(index.TextRange));
        }
        // A variable-named table that may be rewritten gets a distribution edit. One that may not
        // is recorded, with its range, in NonDistributedTempTables, which later stops data type
        // mapping inside that range.
        bool rewriteAsSequence = isVariableName && canRewrite;
        if (isVariableName && !rewriteAsSequence)
        {
            context.NonDistributedTempTables.Add((table.Name.FullName2, table.TextRange));
        }
        if (rewriteAsSequence)
        {
            edits.AddRange(BuildDistributionEdit(table));
        }
        // Table options are handled last, after all column edits.
        RemoveConstraints(rewriteAsSequence);
        RemoveTableOptions();
        return edits;

        // Variable-named tables keep their options. For other tables, a comment range starts at
        // the table's offset plus the index of the last case-insensitive match of a fixed text in
        // the table's text. Nothing is done when there is no match.
        void RemoveTableOptions()
        {
            var tableOptions = table.TableOptions;
            if (tableOptions == null || tableOptions.Count <= 0)
            {
                return;
            }
            if (isVariableName)
            {
                return;
            }
            int index = Lex.GetText(table.TextRange).LastIndexOf(StringResolver.GetString(-322467341), StringComparison.OrdinalIgnoreCase);
            if (index == -1)
            {
                return;
            }
            TextRange range = table.TextRange;
            int offset = range.Offset + index;
            range = table.TextRange;
            range.Offset = offset;
            edits.Add(CreateCommentEdit(range));
        }

        // An identity with no bounds and no flag stays. A default identity, as judged by
        // IsNonDefaultIdentity, becomes a fixed text. Any other identity is removed, or replaced
        // by the needsNotNull text when the column states no nullability.
        void RewriteIdentity(ColumnDefinitionNode2 column)
        {
            var identity = column.Extra;
            if (identity == null)
            {
                return;
            }
            if (identity.LowerBound == null && identity.UpperBound == null && !identity.GetFlag())
            {
                return;
            }
            if (!IsNonDefaultIdentity(identity, out _, out _))
            {
                edits.Add(CreateReplaceEdit(identity.TextRange, StringResolver.GetString(-322443997)));
                return;
            }
            var nullability = column.GetNullability();
            bool hasNullability = nullability is NullabilityType.NotNull or NullabilityType.Null;
            string replacement = !hasNullability ? StringResolver.GetString(-322479383) : string.Empty;
            edits.Add(CreateReplaceEdit(identity.TextRange, replacement));
        }

        // A variable-named table loses its table constraints only when it is rewritten. An
        // ordinary table always loses them.
        void RemoveConstraints(bool asSequence)
        {
            if (IsVariableName(table.Name.GetObjectName4()) && !asSequence)
            {
                return;
            }
            var constraints = table.Columns.Where(c => c != null && c.GetItemType() == TableItemType.Constraint);
            edits.AddRange(constraints.Select(c => CreateCommentEdit(c.TextRange)));
        }

        // Only the first check constraint of a column is commented out.
        void RemoveCheckConstraint(ColumnDefinitionNode2 column)
        {
            var check = column.Options.FirstOrDefault(o => o.GetConstraintType() == ColumnConstraintType.Check);
            if (check == null)
            {
                return;
            }
            edits.Add(CreateCommentEdit(check.TextRange));
        }

        // Looks for a fixed text in the column's source, case-insensitively, and comments out 10
        // characters from the match. It skips when the match index is at or past the first
        // option's offset. Example: column offset 100 and match index 7 give the range 107 to 117.
        void RemoveKeyword(ColumnDefinitionNode2 column)
        {
            int index = Lex.GetText(column.TextRange).IndexOf(StringResolver.GetString(-322680419), StringComparison.OrdinalIgnoreCase);
            if (index == -1)
            {
                return;
            }
            var firstOption = column.Options.FirstOrDefault();
            if (firstOption != null && index >= firstOption.TextRange.Offset - column.TextRange.Offset)
            {
                return;
            }
            int offset = column.TextRange.Offset;
            edits.Add(CreateCommentEdit(new TextRange(offset + index, offset + index + 10)));
        }

        // Primary keys become the needsNotNull text when the column has no identity and no stated
        // nullability; otherwise they are removed. Default, foreign and unique key constraints are
        // commented out, and other kinds stay.
        void RewriteColumnConstraints(ColumnDefinitionNode2 column)
        {
            foreach (var constraint in column.Options)
            {
                switch (constraint.GetConstraintType())
                {
                    case ColumnConstraintType.PrimaryKey:
                        // An identity column gets no added text, and neither does a column that
                        // already states its nullability.
                        bool needsNotNull = column.Extra == null;
                        if (needsNotNull)
                        {
                            var columnNullability = column.GetNullability();
                            needsNotNull = !(columnNullability is NullabilityType.NotNull or NullabilityType.Null);
                        }
                        string replacement = needsNotNull ? StringResolver.GetString(-322479383) : string.Empty;
                        edits.Add(CreateReplaceEdit(constraint.TextRange, replacement));
                        break;
                    case ColumnConstraintType.Default:
                    case ColumnConstraintType.ForeignKey:
                    case ColumnConstraintType.UniqueKey:
                        edits.Add(CreateCommentEdit(constraint.TextRange));
                        break;
                }
            }
        }

        // A column with a collation is commented out in full.
        // GenerateIdentityColumnsToSetCreatedTable exposes its Collation value through the
        // generated view.
        void RemoveCollatedColumn(ColumnDefinitionNode2 column)
        {
            if (column.Collation == null)
            {
                return;
            }
            edits.Add(CreateCommentEdit(column.TextRange));
        }
    }

    /// <summary>
    /// With table options present, the span from the first option's start to the last option's end
    /// is replaced by a fixed text. Otherwise the table's final character is replaced by a fixed
    /// text, with that character kept in front when it is one fixed closing text and after when it
    /// is a fixed terminator text, so neither is lost.
    /// </summary>
    private (string Text, TextRange TextRange)[] BuildDistributionEdit(CreateTableStatement4 table)
    {
        var tableOptions = table.TableOptions;
        if (tableOptions != null && tableOptions.Count > 0)
        {
            TextRange first = tableOptions.First().TextRange;
            TextRange last = tableOptions.Last().TextRange;
            return [CreateReplaceEdit(new TextRange(first.Offset, last.Offset + last.Length), StringResolver.GetString(-322596296))];
        }
        // A one-character range at the very end of the table's text.
        var range = new TextRange(table.EndOffset - 1, table.EndOffset);
        string lastCharacter = Lex.GetText(range);
        string terminator = lastCharacter.EqualsSimple(StringResolver.GetString(-322463873)) ? StringResolver.GetString(-322463873) : string.Empty;
        string closing = lastCharacter.EqualsSimple(StringResolver.GetString(-322502800)) ? StringResolver.GetString(-322502800) : string.Empty;
        return [(closing + StringResolver.GetString(-322571294) + terminator, range)];
    }

    /// <summary>
    /// The name is the shared table prefix plus the variable name without leading '@'. With
    /// mapTypes, only column definitions that have a definition node are kept, each with its type
    /// passed through MapColumnType. Without it, every item, constraints included, is copied.
    /// </summary>
    private CreateTableStatement4 BuildTableVariableReplacement(OwnedList<TableColumnDefinition> columns, string name, bool mapTypes)
    {
        var table = new CreateTableStatement4(TextRange.Empty)
        {
            Name = FullyQualifiedNameNode.CreateFromObject(StringResolver.GetString(-322521094) + name.TrimStart('@'))
        };
        if (!mapTypes)
        {
            table.Columns.AddRange(columns);
        }
        else
        {
            table.Columns.AddRange(columns.Where(c => c != null && c.GetItemType() == TableItemType.ColumnDefinition && c.DefaultValue != null).Select(MapColumnType));
        }
        return table;
    }

    /// <summary>
    /// Creates a view over the created table that returns the collated columns
    /// </summary>
    private TranslatedStatement? GenerateIdentityColumnsToSetCreatedTable(CreateTableStatement4 table, TransformationOptions options)
    {
        // Collated columns are column items whose definition node has a Collation. The view
        // selects every column plus one item per collated column, which gives its Collation value
        // under the column's name.
        var collatedColumns = table.Columns
            .Where(c => c != null && c.GetItemType() == TableItemType.ColumnDefinition && c.DefaultValue != null && c.DefaultValue.Collation != null)
            .Select(c => c.DefaultValue);
        // No view is produced, so any redirection left for this table is dropped and references
        // are not sent to a view that does not exist.
        if (!collatedColumns.Any())
        {
            options.RedirectionMap.TryRemove(table.Name.FullName2, out _);
            return null;
        }

        // The view name is the table name between two fixed texts, in the table's schema. The
        // mapped name goes into the redirection map and the view definition, while the returned
        // statement is labelled with the unmapped name.
        var newFunctionName = new FullyQualifiedName(table.Name.GetSchemaName4(), StringResolver.GetString(-322571633) + table.Name.ObjectIdentifier.Name + StringResolver.GetString(-322571641));
        // Schema mapping applies only when GetSchemaMappedName is set and a schema or table
        // mapping rule is configured.
        var aliasedFunctionName = options.GetSchemaMappedName != null && (!string.IsNullOrEmpty(options.MappingRules?.SchemaMapping) || !string.IsNullOrEmpty(options.MappingRules?.TableMapping)) ? options.GetSchemaMappedName(newFunctionName) : newFunctionName;
        // Registered for the statements processed after this one. TryAdd keeps an entry that
        // already exists for the table.
        options.RedirectionMap.TryAdd(table.Name.FullName2, aliasedFunctionName);

        var tableSources = new TableSourceList(TextRange.Empty);
        var tableSource = new TableSourceNode(TextRange.Empty);
        tableSource.TableReference = new NamedObjectReference(TextRange.Empty) { Name = table.Name };
        tableSource.SetSourceType(TableSourceType.TableNameAlias);
        tableSources.TableSources.Add(tableSource);

        var selectListColumns = new NodeListNode(TextRange.Empty);
        var allColumns = new AssignmentNode2(TextRange.Empty);
        allColumns.SetColumnKind(ColumnExpressionType.Standard);
        // The first select item is a fixed name, the same one BuildRowCountSelect uses as its
        // argument.
        allColumns.Value = FullyQualifiedNameNode.CreateFromObject(StringResolver.GetString(-322505900));
        selectListColumns.Nodes.Add(allColumns);
        foreach (var column in collatedColumns ?? [])
        {
            var item = new AssignmentNode2(TextRange.Empty);
            item.SetColumnKind(ColumnExpressionType.Standard);
            item.Value = column.Collation;
            item.Target = column.Name;
            selectListColumns.Nodes.Add(item);
        }
        var query = new QuerySpecification(TextRange.Empty)
        {
            GroupByClause = tableSources,
            SelectClause = selectListColumns,
        };
        var select = new SelectStatement(TextRange.Empty)
        {
            SelectClause = new QueryExpressionNode(TextRange.Empty)
            {
                Body = new QueryExpression2(TextRange.Empty) { Query = query }
            }
        };
        var view = new CreateViewStatement3(TextRange.Empty)
        {
            Name = FullyQualifiedNameNode.CreateFromObject(aliasedFunctionName.AsString),
            Select = select,
        };

        // Parse the generated view again so that it can be transformed
        var compilationUnit = Api.ParseScript(new StringOutput().Script(view), out var queryLexer);
        // A view that does not parse back yields no extra statement.
        if (compilationUnit.Statements.IsNullOrEmpty())
        {
            return null;
        }
        var parsedView = compilationUnit.Statements.Cast<Statement>().First() as CreateViewStatement3;
        // The reparsed text carries no binding, so the table reference is given Info resolving it
        // as a table. Name-based rewrites then treat it like any bound table reference.
        parsedView.Select.SelectClause.Body.Query.GroupByClause.TableSources.First().TableReference.Name.AssignInfo(new ContextInfo(table.Name.FullName2, ResolvedKind.Resolved, ContextType.Table, null));

        var transformer = new RefactorToFabricWarehouse(queryLexer);
        // The nested run uses a binder resolved for the table's scope and an empty redirection
        // map. The view's own reference to the table is therefore not redirected to the view.
        var scopedOptions = options with
        {
            Binder = ResolveSpecificBinder(options.Binder, table.Scope),
            RedirectionMap = new ConcurrentDictionary<FullyQualifiedName, FullyQualifiedName>()
        };

        // InsertNewStatements is off so that no variable declarations are added to the view. A
        // null context makes the nested run start with fresh state.
        var translated = transformer.Transform(parsedView, Array.Empty<AlterTableStatement3>(), scopedOptions with { InsertNewStatements = false }, null).FirstOrDefault();
        // When the nested transform returns nothing, the view statement has empty text.
        return TranslatedStatement.Build(newFunctionName, MetadataObjectType.View, translated?.Ddl ?? string.Empty);
    }

    /// <summary>
    /// Order of decisions: a column with a default identity gets a fixed replacement type, a
    /// user-defined type is resolved from its source, and any other type goes through MapDataType.
    /// No edit is made when MapDataType returns null.
    /// </summary>
    private IEnumerable<(string Text, TextRange TextRange)> RewriteDataType(DataTypeSpec dataType, HashSet<FullyQualifiedName> executedNames, TransformationOptions options)
    {
        if (dataType.ParentNode is ColumnDefinitionNode2 column)
        {
            var identity = column.Extra;
            if (identity != null && !IsNonDefaultIdentity(identity, out _, out _))
            {
                return [CreateReplaceEdit(dataType.TextRange, StringResolver.GetString(-322534869))];
            }
        }
        if (dataType.GetDataType() == DataType.UserDefined)
        {
            return RewriteUserDefinedType(dataType, executedNames, options);
        }
        var mapped = MapDataType(dataType, dataType.ParentNode, executedNames, options.GetTypeMapper());
        if (mapped == null)
        {
            return Array.Empty<(string, TextRange)>();
        }
        var printer = new StringOutput();
        printer.PrintDataTypeDefinition(mapped);
        return [CreateReplaceEdit(dataType.TextRange, printer.ToString())];
    }

    /// <summary>
    /// Fetches the bound user type's source through GetObjectSource, parses it, and takes the
    /// definition of the first statement if it is an AlterColumnStatement. That definition is
    /// mapped like a built-in type, or printed unchanged when mapping returns null. A missing
    /// binding, callback, source or definition leaves the type as written.
    /// </summary>
    private IEnumerable<(string Text, TextRange TextRange)> RewriteUserDefinedType(DataTypeSpec dataType, HashSet<FullyQualifiedName> executedNames, TransformationOptions options)
    {
        if (dataType == null)
        {
            return Array.Empty<(string, TextRange)>();
        }
        if (dataType.GetDataType() != DataType.UserDefined || dataType.FirstName.Info == null || dataType.FirstName.Info.Type != ContextType.Type || options.GetObjectSource == null)
        {
            return Array.Empty<(string, TextRange)>();
        }
        var name = GetEffectiveName(dataType.FirstName);
        string source = options.GetObjectSource(name);
        if (string.IsNullOrEmpty(source))
        {
            return Array.Empty<(string, TextRange)>();
        }
        var alter = Api.ParseScript(source, out _).Statements.FirstOrDefault() as AlterColumnStatement;
        var definition = alter?.Definition;
        if (definition == null)
        {
            return Array.Empty<(string, TextRange)>();
        }
        var printer = new StringOutput();
        printer.PrintDataTypeDefinition(MapDataType(definition, dataType.ParentNode, executedNames, options.GetTypeMapper()) ?? definition);
        return [CreateReplaceEdit(dataType.TextRange, printer.ToString())];
    }

    /// <summary>
    /// Returns a new spec, or null to mean the type stays as written. Parameters and variables of
    /// NChar, NVarChar or NText whose names are in executedNames keep their type. Otherwise the
    /// configured mapper wins, and DataTypeNormalizer3 is the fallback.
    /// </summary>
    private DataTypeSpec? MapDataType(DataTypeSpec? dataType, AstNode? parent, HashSet<FullyQualifiedName>? executedNames, DataTypeMapper? mapper)
    {
        SimpleName? name = parent switch
        {
            OptionFlagsNode parameter => parameter.Target,
            DeclaredTypeNode variable => variable.Identifier,
            _ => null
        };
        if (dataType == null)
        {
            return null;
        }
        // MapColumnType passes a null parent and a null set; name is then null, so the set is
        // never read.
        if (name != null
            && dataType.GetDataType() is DataType.NChar or DataType.NVarchar or DataType.NText
            && executedNames.Contains(name.FullName2))
        {
            return null;
        }
        var mapped = mapper?.MapType(dataType, null);
        if (mapped != null)
        {
            // Only the mapped type and its first and second child are carried into the new spec.
            return DataTypeSpec.Create2(mapped.GetDataType(), mapped.FirstChild, mapped.SecondChild);
        }
        return DataTypeNormalizer3.Normalize(dataType);
    }

    /// <summary>
    /// Applies the option-clause edit, then, when a row-count limit precedes the select, combines
    /// it with the select's TOP count. Without a TOP count, the query's FromClause is passed to
    /// RewriteTopClause as the toggle whose Condition holds the current limit.
    /// </summary>
    private IEnumerable<(string Text, TextRange TextRange)> RewriteSelectRowCount(SelectStatement select, SetStatement[] setStatements, TransformationContext context)
    {
        var edits = new List<(string Text, TextRange TextRange)>();
        if (select.QueryOption != null)
        {
            edits.AddRange(TransformOptionClause(select.QueryOption));
        }
        if (setStatements == null || setStatements.Length <= 0)
        {
            return edits;
        }
        // GetPrecedingDefault picks the limit from the set statements by the select's start
        // offset. Null means no limit applies, and an empty array is returned.
        var rowCount = GetPrecedingDefault(setStatements, select.StartOffset);
        if (rowCount == null)
        {
            return Array.Empty<(string, TextRange)>();
        }
        var top = select.SelectClause?.Body?.Query?.FromClause?.Condition;
        if (top != null)
        {
            edits.AddRange(RewriteTopExpression(select, top, rowCount, context.AdditionalVars));
        }
        else
        {
            edits.AddRange(RewriteTopClause(select, select.SelectClause?.Body?.Query?.FromClause, rowCount, context.AdditionalVars));
        }
        return edits;
    }

    /// <summary>
    /// Applies the preceding row-count limit to every update and delete among the candidates. An
    /// empty set list returns nothing.
    /// </summary>
    private IEnumerable<(string Text, TextRange TextRange)> RewriteModificationRowCount(AstNode[] nodes, SetStatement[] setStatements, TransformationContext context)
    {
        if (setStatements == null || setStatements.Length <= 0)
        {
            return Array.Empty<(string, TextRange)>();
        }
        var edits = new List<(string Text, TextRange TextRange)>();
        foreach (var update in nodes.OfType<UpdateStatement2>().ToArray())
        {
            edits.AddRange(RewriteUpdateRowCount(update, setStatements, context.AdditionalVars));
        }
        foreach (var delete in nodes.OfType<DeleteStatement>().ToArray())
        {
            edits.AddRange(RewriteDeleteRowCount(delete, setStatements, context.AdditionalVars));
        }
        return edits;
    }

    private IEnumerable<(string Text, TextRange TextRange)> RewriteUpdateRowCount(UpdateStatement2 update, SetStatement[] setStatements, HashSet<string> additionalVariables)
    {
        var edits = new List<(string Text, TextRange TextRange)>();
        if (setStatements == null || setStatements.Length <= 0)
        {
            return Array.Empty<(string, TextRange)>();
        }
        var rowCount = GetPrecedingDefault(setStatements, update.StartOffset);
        if (rowCount == null)
        {
            return Array.Empty<(string, TextRange)>();
        }
        // The update's With node is passed as the toggle whose Condition is the current limit.
        edits.AddRange(RewriteTopClause(update, update.With, rowCount, additionalVariables));
        return edits;
    }

    private IEnumerable<(string Text, TextRange TextRange)> RewriteDeleteRowCount(DeleteStatement delete, SetStatement[] setStatements, HashSet<string> additionalVariables)
    {
        var edits = new List<(string Text, TextRange TextRange)>();
        if (setStatements == null || setStatements.Length <= 0)
        {
            return Array.Empty<(string, TextRange)>();
        }
        var rowCount = GetPrecedingDefault(setStatements, delete.StartOffset);
        if (rowCount == null)
        {
            return Array.Empty<(string, TextRange)>();
        }
        // The delete's WithClause is passed as the toggle whose Condition is the current limit.
        edits.AddRange(RewriteTopClause(delete, delete.WithClause, rowCount, additionalVariables));
        return edits;
    }

    /// <summary>
    /// Used when a TOP count expression exists. A needed variable assignment is inserted before the
    /// statement, and the count is replaced by the limit or by the variable.
    /// </summary>
    private IEnumerable<(string Text, TextRange TextRange)> RewriteTopExpression(Statement statement, SqlExpression top, SqlExpression rowCount, HashSet<string> additionalVariables)
    {
        var edits = new List<(string Text, TextRange TextRange)>();
        var limit = UnwrapParentheses(rowCount);
        var current = UnwrapParentheses(top);
        var (assignment, expression) = BuildRowCountLimit(limit, current, additionalVariables);
        if (assignment != null)
        {
            string assignmentText = new StringOutput().Script(assignment);
            edits.Add((assignmentText + Environment.NewLine, new TextRange(statement.StartOffset, statement.StartOffset)));
        }
        if (expression == null)
        {
            return edits;
        }
        var printer = new StringOutput();
        printer.PrintNode(expression);
        edits.Add(CreateReplaceEdit(top.TextRange, printer.ToString()));
        return edits;
    }

    /// <summary>
    /// Like RewriteTopExpression but for a toggle node. The new limit is printed in parentheses
    /// after a fixed text and replaces the toggle's range.
    /// </summary>
    private IEnumerable<(string Text, TextRange TextRange)> RewriteTopClause(Statement statement, ToggleOptionNode? top, SqlExpression rowCount, HashSet<string> additionalVariables)
    {
        var edits = new List<(string Text, TextRange TextRange)>();
        var limit = UnwrapParentheses(rowCount);
        var current = UnwrapParentheses(top?.Condition);
        var (assignment, expression) = BuildRowCountLimit(limit, current, additionalVariables);
        if (assignment != null)
        {
            string assignmentText = new StringOutput().Script(assignment);
            edits.Add((assignmentText + Environment.NewLine, new TextRange(statement.StartOffset, statement.StartOffset)));
        }
        if (expression != null)
        {
            // Without a toggle node, the text is inserted at a fixed 6 characters past the
            // statement start.
            int position = statement.StartOffset + 6;
            TextRange range = top?.TextRange ?? new TextRange(position, position);
            var printer = new StringOutput();
            printer.PrintNode(WrapInParentheses(expression));
            edits.Add(($"{StringResolver.GetString(-322571593)}{printer}", range));
        }
        return edits;
    }

    /// <summary>
    /// Decides the limit to apply. When both values are integer literals and current ≤ limit,
    /// nothing changes (TOP 5 under limit 10). A larger current is replaced by the limit (TOP 20
    /// under 10 becomes 10), and a missing current takes the limit; a literal limit of 0 means no
    /// limit and changes nothing. Anything non-literal makes a
    /// variable that is assigned at run time by BuildLimitExpression.
    /// </summary>
    private (Statement? Assignment, SqlExpression? Expression) BuildRowCountLimit(SqlExpression limit, SqlExpression? current, HashSet<string> additionalVariables)
    {
        bool isDynamic = false;
        int currentValue = 0;
        int limitValue = 0;
        // Only literals whose text parses as int count as numbers. A decimal, or a value beyond
        // int.MaxValue, makes the limit dynamic.
        bool limitIsNumber = limit is NumericLiteral limitLiteral && int.TryParse(limitLiteral.GetName(), out limitValue);
        bool currentIsNumber = current is NumericLiteral currentLiteral && int.TryParse(currentLiteral.GetName(), out currentValue);
        if (!limitIsNumber || current != null && !currentIsNumber)
        {
            isDynamic = true;
        }
        if (!isDynamic && (limitValue == 0 || current != null && currentValue <= limitValue))
        {
            return (null, null);
        }
        // The variable name is registered so BuildAdditionalDeclarations declares it as int.
        if (isDynamic)
        {
            additionalVariables.Add(StringResolver.GetString(-322571606));
            return (CreateAssignment<SetStatement>(BuildLimitExpression(limit, current), StringResolver.GetString(-322571606)), SimpleName.Create(StringResolver.GetString(-322571606)));
        }
        return (null, limit);
    }

    /// <summary>
    /// Builds a clause list led by limit, whose conditions in Items and values in OtherItems are
    /// added in matching order. limit = 0 pairs with int.MaxValue, and limit &gt; current pairs
    /// with current, the second pair only when current exists.
    /// </summary>
    private static ClauseListNode4 BuildLimitExpression(SqlExpression limit, SqlExpression? current)
    {
        var expression = new ClauseListNode4(TextRange.Empty) { LeadItem = limit };
        expression.Items.Add(BinaryExpression2.Create(limit, OperatorType.Equality, NumericLiteral.FromValue(0)));
        if (current != null)
        {
            expression.Items.Add(BinaryExpression2.Create(limit, OperatorType.GreaterThan, current));
        }
        expression.OtherItems.Add(NumericLiteral.FromValue(int.MaxValue));
        if (current != null)
        {
            expression.OtherItems.Add(current);
        }
        return expression;
    }

    /// <summary>
    /// Finds the target table's columns, from the script or through GetObjectSource. If the insert
    /// omits the identity column, it adds the column, a seed query and per-row values. It also adds
    /// omitted columns that have defaults. Targets recorded as non-distributed and names starting
    /// with a fixed prefix get no identity rewrite.
    /// </summary>
    private void RewriteInsertIdentity(OwnedList<TableColumnDefinition>? columns, Statement statement, TransformationContext context, bool hasRowCount, TransformationOptions options, List<(string Text, TextRange TextRange)> edits)
    {
        if (statement is not InsertStatement insert)
        {
            return;
        }
        BoundedRange? identity = null;
        var defaults = Array.Empty<(SimpleName, SqlExpression, int)>();
        if (columns != null && columns.Count > 0)
        {
            if (!context.NonDistributedTempTableNames.Contains(insert.TableName.FullName2) && !insert.TableName.GetObjectName4().StartsWith(StringResolver.GetString(-322441981)))
            {
                identity = GetIdentitySpec(columns);
            }
            // Script columns have no named defaults, so an empty list is merged in.
            defaults = CollectColumnDefaults(columns, Array.Empty<(SimpleName, SqlExpression)>());
        }
        else
        {
            // Without a source callback or a table binding there is no way to learn the columns,
            // so the insert is left as is.
            if (options.GetObjectSource == null || insert.TableName.Info?.Type != ContextType.Table)
            {
                return;
            }
            string source = options.GetObjectSource(GetEffectiveName(insert.TableName));
            if (!source.IsNullOrEmpty())
            {
                var compilationUnit = Api.ParseScript(source, out _);
                // Named default constraints from alter-table statements in the fetched source are
                // merged with inline defaults by CollectColumnDefaults.
                var namedDefaults = compilationUnit.Statements.OfType<AlterTableStatement3>()
                    .SelectMany(s => s.ConstraintItems)
                    .Where(c => c.GetTableItemType() == TableItemType.Constraint && c.Definition.GetConstraintType() == AlterTableConstraintType.Default)
                    .Select(c => (c.Definition.ColumnRef, c.Definition.DefaultExpression))
                    .ToArray();
                // The fetched source must contain a create table; otherwise nothing is rewritten.
                var table = compilationUnit.Statements.OfType<CreateTableStatement4>().FirstOrDefault();
                if (table == null)
                {
                    return;
                }
                if (identity == null && !context.NonDistributedTempTableNames.Contains(insert.TableName.FullName2) && !insert.TableName.GetObjectName4().StartsWith(StringResolver.GetString(-322441981)))
                {
                    identity = GetIdentitySpec(table.Columns);
                }
                defaults = CollectColumnDefaults(table.Columns, namedDefaults);
            }
        }

        bool rewriteIdentity;
        // LowerBound supplies the seed and UpperBound the increment, as their use below
        // shows. Seed 1 with increment 1 is not rewritten, and neither is an insert that already
        // names the identity column, compared case-insensitively.
        if (identity?.Target != null && !(identity.LowerBound == 1L && identity.UpperBound == 1L))
        {
            rewriteIdentity = !insert.Columns.Any(c => c.GetObjectName4().Equals(identity?.Target.Name, StringComparison.OrdinalIgnoreCase));
        }
        else
        {
            rewriteIdentity = false;
        }
        // Defaults count only for columns that the insert's column list does not name.
        var missingDefaults = defaults
            .Where(d => d.Item1 != null && !insert.Columns.Any(c => c.GetObjectName4().Equals(d.Item1.Name, StringComparison.OrdinalIgnoreCase)))
            .ToArray();
        if (!rewriteIdentity && (missingDefaults == null || missingDefaults.Length <= 0))
        {
            return;
        }
        var statements = new List<Statement>();
        // The identity rewrite adds the column to the list, registers the seed variable for
        // declaration, inserts the seed query before the insert, then adds the values.
        if (rewriteIdentity)
        {
            AddIdentityColumn(insert, identity.Target, identity.Position, edits);
            context.AdditionalVars.Add(StringResolver.GetString(-322571459));
            var seedQuery = BuildIdentitySeedQuery(insert.TableName, FullyQualifiedNameNode.CreateFromObject(identity.Target.Name), identity.LowerBound, identity.UpperBound);
            string seedText = new StringOutput().Script(seedQuery).TrimEnd();
            // The seed query text is followed by a fixed text and a newline, inserted at the
            // insert's start.
            edits.Add((seedText + StringResolver.GetString(-322508315) + Environment.NewLine, new TextRange(insert.StartOffset, insert.StartOffset)));
            AddIdentityValues(insert, identity, edits);
        }
        if (missingDefaults != null && missingDefaults.Length > 0)
        {
            AddDefaultValues(missingDefaults, insert, hasRowCount, context, statements, edits);
        }
        // A set statement among the extras reads the added count variable, so its name is
        // registered for declaration.
        if (statements.Any(s => s is SetStatement))
        {
            context.AdditionalVars.Add(StringResolver.GetString(-322596099));
        }
        // Descending on the key puts non-set statements before set statements. Each is inserted at
        // the insert's end position.
        foreach (var added in statements.OrderByDescending(s => s is SetStatement ? 0 : 1))
        {
            edits.Add((Environment.NewLine + new StringOutput().Script(added), new TextRange(insert.EndOffset, insert.EndOffset)));
        }
    }

    /// <summary>
    /// Does nothing without a column list. Otherwise the bracketed identity column is inserted
    /// before the column at its position, or, when the position is past the end, after the last
    /// column between fixed texts. Example: position 1 in (a, b) inserts before b, and position 5
    /// appends after b.
    /// </summary>
    private void AddIdentityColumn(InsertStatement insert, SimpleName column, int position, List<(string Text, TextRange TextRange)> edits)
    {
        if (insert.Columns.Count <= 0)
        {
            return;
        }
        var anchor = insert.Columns.ElementAt(Math.Min(position, insert.Columns.Count - 1));
        var printer = new StringOutput();
        printer.PrintNode(new FullyQualifiedNameNode(new BracketedIdentifier2(column.Name, TextRange.Empty)));
        if (position <= insert.Columns.Count - 1)
        {
            edits.Add((printer.ToString() + StringResolver.GetString(-322571478), new TextRange(anchor.StartOffset, anchor.StartOffset)));
            return;
        }
        edits.Add(($"{StringResolver.GetString(-322508515)}{printer}{StringResolver.GetString(-322508315)}{StringResolver.GetString(-322571439)}{StringResolver.GetString(-322508315)}", new TextRange(anchor.EndOffset, anchor.EndOffset)));
    }

    /// <summary>
    /// Adds the identity value to the insert's source. An insert-select gets one expression, the
    /// seed variable plus or minus CreateEmptySelect times |increment|, under the column's name. A
    /// VALUES list gets a literal offset per row. The operator follows the increment's sign.
    /// </summary>
    private void AddIdentityValues(InsertStatement insert, BoundedRange identity, List<(string Text, TextRange TextRange)> edits)
    {
        long? upperBound = identity.UpperBound;
        if (!upperBound.HasValue)
        {
            return;
        }
        // Increment from UpperBound; its sign picks the operator and its absolute value the
        // step.
        long increment = upperBound.GetValueOrDefault();
        var query = insert.Top?.SelectClause?.Body?.Query;
        if (query != null)
        {
            var expression = new BinaryExpression2(TextRange.Empty) { Left = FullyQualifiedNameNode.CreateFromObject(StringResolver.GetString(-322571459)) };
            var product = new BinaryExpression2(TextRange.Empty) { Left = DelegatingExpression.Wrap(CreateEmptySelect()), Right = NumericLiteral.FromValue(Math.Abs(increment)) };
            product.SetOperatorType(OperatorType.Multiplication);
            expression.Right = product;
            expression.SetOperatorType(increment < 0L ? OperatorType.Subtraction : OperatorType.Addition);
            var printer = new StringOutput();
            printer.PrintNode(expression);
            // The item at the identity's position, clamped to the last item. Nothing is added when
            // that item already targets the identity column.
            var item = query.SelectClause.Nodes.ElementAt(Math.Min(identity.Position, query.SelectClause.Nodes.Count - 1));
            var target = item.Target;
            if (target == null || !target.FullName2.Equals(identity.Target.FullName2))
            {
                if (identity.Position <= query.SelectClause.Nodes.Count - 1)
                {
                    edits.Add(($"{printer}{StringResolver.GetString(-322571399)}{identity.Target.Name}{StringResolver.GetString(-322571411)}{StringResolver.GetString(-322571439)}{StringResolver.GetString(-322502845)}", new TextRange(item.StartOffset, item.StartOffset)));
                    return;
                }
                edits.Add(($"{StringResolver.GetString(-322508515)}{printer}{StringResolver.GetString(-322571399)}{identity.Target.Name}{StringResolver.GetString(-322571411)}{StringResolver.GetString(-322571439)}{StringResolver.GetString(-322508315)}", new TextRange(item.EndOffset, item.EndOffset)));
                return;
            }
        }
        else if (insert.Values?.Count > 0)
        {
            // Row offsets start at 1 step from the seed. For example, increment −2 over three rows
            // gives seed − 2, seed − 4 and seed − 6.
            long row = 1L;
            foreach (var values in insert.Values)
            {
                var expression = new BinaryExpression2(TextRange.Empty) { Left = FullyQualifiedNameNode.CreateFromObject(StringResolver.GetString(-322571459)) };
                expression.Right = NumericLiteral.FromValue(row++ * Math.Abs(increment));
                expression.SetOperatorType(increment < 0L ? OperatorType.Subtraction : OperatorType.Addition);
                var printer = new StringOutput();
                printer.PrintNode(expression);
                // The entry at the identity position is the insertion anchor, clamped to the last
                // entry. A position past the end appends after it.
                var value = values.Entries.ElementAt(Math.Min(identity.Position, values.Entries.Count - 1));
                if (identity.Position <= values.Entries.Count - 1)
                {
                    edits.Add((printer.ToString() + StringResolver.GetString(-322571478), new TextRange(value.StartOffset, value.StartOffset)));
                }
                else
                {
                    edits.Add(($"{StringResolver.GetString(-322508515)}{printer}{StringResolver.GetString(-322508315)}{StringResolver.GetString(-322571439)}{StringResolver.GetString(-322508315)}", new TextRange(value.EndOffset, value.EndOffset)));
                }
            }
        }
    }

    /// <summary>
    /// For each omitted column with a default, adds the column name to the column list and the
    /// value to the source: under the column's name for an insert-select, or in every row of
    /// VALUES. Sequence defaults get per-row numbers plus count statements. Edits at one position
    /// are concatenated, so several columns inserted before the same anchor keep their order.
    /// </summary>
    private void AddDefaultValues((SimpleName, SqlExpression, int)[] defaults, InsertStatement insert, bool hasRowCount, TransformationContext context, List<Statement> statements, List<(string Text, TextRange TextRange)> edits)
    {
        // counts starts empty when the statement uses the fixed wrapped name, and otherwise holds
        // each sequence key at 0. TryGetValue below treats a missing key as 0 either way.
        Dictionary<FullyQualifiedName, int> counts = hasRowCount
            ? new Dictionary<FullyQualifiedName, int>()
            : defaults.Select(d => d.Item2).OfType<ExpressionPairNode>().ToDictionary(p => p.First.FullName2, p => 0);
        var pending = new List<(string Text, TextRange TextRange)>();
        foreach (var (column, value, position) in defaults)
        {
            if (column == null || value == null)
            {
                continue;
            }
            SqlExpression expression = value;
            // ParentNode is cleared before the expression is printed inside the insert.
            expression.ParentNode = null;
            if (insert.Columns.Count > 0)
            {
                var anchor = insert.Columns.ElementAt(Math.Min(position, insert.Columns.Count - 1));
                var columnPrinter = new StringOutput();
                columnPrinter.PrintNode(new FullyQualifiedNameNode(new BracketedIdentifier2(column.Name, TextRange.Empty)));
                if (position <= insert.Columns.Count - 1)
                {
                    pending.Add((columnPrinter.ToString() + StringResolver.GetString(-322571478), new TextRange(anchor.StartOffset, anchor.StartOffset)));
                }
                else
                {
                    pending.Add(($"{StringResolver.GetString(-322508515)}{columnPrinter}{StringResolver.GetString(-322508315)}{StringResolver.GetString(-322571439)}{StringResolver.GetString(-322508315)}", new TextRange(anchor.EndOffset, anchor.EndOffset)));
                }
            }
            var query = insert.Top?.SelectClause?.Body?.Query;
            if (query != null)
            {
                // In an insert-select, a sequence default uses CreateEmptySelect with increment 1.
                // The position after the insert is recorded once per insert, and the count
                // statement uses the added count variable.
                if (value is ExpressionPairNode pair)
                {
                    expression = BuildColumnWithDefault(pair.First, CreateEmptySelect(), 1);
                    if (!statements.Any(s => s is SetStatement))
                    {
                        context.SequenceSelectCountRanges.Add(new TextRange(insert.EndOffset, insert.EndOffset));
                        context.AdditionalVars.Add(StringResolver.GetString(-322596099));
                    }
                    statements.Add(BuildQualifiedColumn(pair.First.FullName2, SimpleName.Create(StringResolver.GetString(-322596099)), 1));
                }
                var valuePrinter = new StringOutput();
                valuePrinter.PrintNode(expression);
                var item = query.SelectClause.Nodes.ElementAt(Math.Min(position, query.SelectClause.Nodes.Count - 1));
                var target = item.Target;
                // The value is not added when the item at the position already targets this
                // column.
                if (target == null || !target.FullName2.Equals(column.FullName2))
                {
                    if (position <= query.SelectClause.Nodes.Count - 1)
                    {
                        pending.Add(($"{valuePrinter}{StringResolver.GetString(-322571399)}{column.Name}{StringResolver.GetString(-322571411)}{StringResolver.GetString(-322571439)}{StringResolver.GetString(-322502845)}", new TextRange(item.StartOffset, item.StartOffset)));
                    }
                    else
                    {
                        pending.Add(($"{StringResolver.GetString(-322508515)}{valuePrinter}{StringResolver.GetString(-322571399)}{column.Name}{StringResolver.GetString(-322571411)}{StringResolver.GetString(-322571439)}{StringResolver.GetString(-322508315)}", new TextRange(item.EndOffset, item.EndOffset)));
                    }
                }
            }
            else
            {
                var rows = insert.Values;
                if (rows != null && rows.Count > 0)
                {
                    foreach (var values in insert.Values)
                    {
                        // For VALUES, each row takes the next number for its sequence; two rows
                        // give increments 1 and 2.
                        if (value is ExpressionPairNode valuePair)
                        {
                            var key = valuePair.First.FullName2;
                            counts.TryGetValue(key, out int used);
                            counts[key] = used + 1;
                            expression = BuildColumnWithDefault(valuePair.First, null, used + 1);
                        }
                        expression.ParentNode = null;
                        var rowPrinter = new StringOutput();
                        rowPrinter.PrintNode(expression);
                        var entry = values.Entries.ElementAt(Math.Min(position, values.Entries.Count - 1));
                        if (position <= values.Entries.Count - 1)
                        {
                            pending.Add((rowPrinter.ToString() + StringResolver.GetString(-322571478), new TextRange(entry.StartOffset, entry.StartOffset)));
                        }
                        else
                        {
                            pending.Add(($"{StringResolver.GetString(-322508515)}{rowPrinter}{StringResolver.GetString(-322508315)}{StringResolver.GetString(-322571439)}{StringResolver.GetString(-322508315)}", new TextRange(entry.EndOffset, entry.EndOffset)));
                        }
                    }
                    // One BuildQualifiedColumn statement per sequence, with its running total.
                    foreach (var (sequenceName, total) in counts)
                    {
                        statements.Add(BuildQualifiedColumn(sequenceName, null, total));
                    }
                }
            }
        }
        // Edits at the same position are combined into one
        var combined = pending
            .GroupBy(e => e.TextRange)
            .Select(g => (string.Concat(g.Select(e => e.Text)), g.Key))
            .ToArray();
        edits.AddRange(combined);
    }

    /// <summary>
    /// Builds a select that assigns to the identity variable a fixed function over the column's
    /// aggregate and the literal seed − increment. A negative increment picks one aggregate name
    /// and any other increment the other. Example: seed 100 and increment 5 give the literal 95.
    /// </summary>
    private static Statement[] BuildIdentitySeedQuery(FullyQualifiedNameNode table, FullyQualifiedNameNode column, long? seed, long? increment)
    {
        var function = new QueryOptionsNode(TextRange.Empty) { Name = new FullyQualifiedNameNode(new SimpleName(StringResolver.GetString(-322561641), TextRange.Empty)) };
        string aggregateName = increment < 0L ? StringResolver.GetString(-322440597) : StringResolver.GetString(-322566353);
        var aggregate = new QueryOptionsNode(TextRange.Empty) { Name = new FullyQualifiedNameNode(new SimpleName(aggregateName, TextRange.Empty)) };
        aggregate.Options.Add(new WrappedNode6(TextRange.Empty) { Operand = column });
        function.Options.AddRange(new WrappedNode6[]
        {
            new WrappedNode6(TextRange.Empty) { Operand = aggregate },
            new WrappedNode6(TextRange.Empty) { Operand = SimpleName.Create($"{seed - increment}") }
        });
        // The table name is rewritten like the other renames. A name with the first fixed prefix
        // gets the table prefix and loses its first character. A name with the variable prefix
        // becomes lowercase under the fixed schema with its first two characters removed.
        var tableName = table.GetObjectName4().StartsWith(StringResolver.GetString(-322441981))
            ? FullyQualifiedNameNode.CreateFromObject(StringResolver.GetString(-322521094) + table.GetObjectName4().Substring(1))
            : table.GetObjectName4().StartsWith(StringResolver.GetString(-322464340))
                ? FullyQualifiedNameNode.CreateFromSchemaObject(StringResolver.GetString(-322596154), table.GetObjectName4().Substring(2).ToLowerInvariant())
                : table;
        var tableSource = new TableSourceNode(TextRange.Empty);
        tableSource.TableReference = new NamedObjectReference(TextRange.Empty) { Name = tableName };
        tableSource.SetSourceType(TableSourceType.TableNameAlias);
        var tableSources = new TableSourceList(TextRange.Empty);
        tableSources.TableSources.Add(tableSource);
        var select = CreateSelectAssignment(function, StringResolver.GetString(-322571459), tableSources);
        return new Statement[] { select };
    }

    private IEnumerable<(string Text, TextRange TextRange)> TransformInsert(AstNode[] nodes, InsertStatement insert, TransformationContext context, TransformationOptions options)
    {
        var edits = new List<(string Text, TextRange TextRange)>();
        CollectInsertEdits(nodes, insert, context, options, edits);
        return edits;
    }

    /// <summary>
    /// Looks up the insert's target first among the candidate create tables by effective name, then
    /// among table-typed variable declarations by exact name. When neither matches, columns stay
    /// null and RewriteInsertIdentity falls back to GetObjectSource.
    /// </summary>
    private void CollectInsertEdits(AstNode[] nodes, InsertStatement insert, TransformationContext context, TransformationOptions options, List<(string Text, TextRange TextRange)> edits)
    {
        if (insert == null)
        {
            return;
        }
        // Same fixed wrapped name as in AddRowCountAssignments. It selects how AddDefaultValues
        // initializes its sequence counts.
        bool hasRowCount = nodes.Any(n => n is WrappedExpressionNode wrapped && wrapped.Inner9.Name.EqualsSimple(StringResolver.GetString(-322551291)));
        var columns = nodes.OfType<CreateTableStatement4>().FirstOrDefault(t => GetEffectiveName(t.Name).Equals(GetEffectiveName(insert.TableName)))?.Columns;
        if (columns == null || columns.Count <= 0)
        {
            var tableVariable = nodes.OfType<DeclaredTypeNode>().FirstOrDefault(v => v?.DataType?.GetDataType() == DataType.Table && v.Identifier.FullName2.Equals(insert.TableName.FullName2));
            if (tableVariable?.DataType is DataTypeSpec dataType)
            {
                columns = dataType.Columns;
            }
        }
        RewriteInsertIdentity(columns, insert, context, hasRowCount, options, edits);
    }

    /// <summary>
    /// Keeps only label options. With none, the whole clause is commented out; with some, the
    /// clause is reprinted holding only the labels; with all labels, it stays unchanged.
    /// </summary>
    private IEnumerable<(string Text, TextRange TextRange)> TransformOptionClause(OptionClause clause)
    {
        var edits = new List<(string Text, TextRange TextRange)>();
        var labels = clause.Options.Where(o => o.GetOptionType() == QueryOptionType.Label).ToArray();
        if (labels.Length == 0)
        {
            edits.Add(CreateCommentEdit(clause.TextRange));
        }
        else if (labels.Length < clause.Options.Count)
        {
            var filtered = new OptionClause(clause.TextRange);
            filtered.Options.AddRange(labels);
            var printer = new StringOutput();
            string text = printer.FormatOptionClause(filtered);
            edits.Add(CreateReplaceEdit(clause.TextRange, text));
        }
        return edits;
    }

    /// <summary>
    /// The same fixed text is used as the value in BuildCursorTable's fetch-counter reset.
    /// </summary>
    private (string Text, TextRange TextRange) ReplaceWithPlaceholder(TextRange range)
    {
        return (StringResolver.GetString(-322539946), range);
    }

    /// <summary>
    /// Replaces the option call with a fixed function applied to another fixed function applied to
    /// an argument-less call, modulo 100000. Inside a binary or unary expression the result is
    /// wrapped in a DelegatingExpression so it stays one operand.
    /// </summary>
    private IEnumerable<(string Text, TextRange TextRange)> BuildModuloReplacement(QueryOptionsNode option)
    {
        var edits = new List<(string Text, TextRange TextRange)>();
        if (option == null)
        {
            return Array.Empty<(string, TextRange)>();
        }
        var expression = new BinaryExpression2(TextRange.Empty)
        {
            Left = new QueryOptionsNode(TextRange.Empty)
            {
                Name = FullyQualifiedNameNode.CreateFromObject(StringResolver.GetString(-322444977)),
                Options =
                {
                    new WrappedNode6(TextRange.Empty)
                    {
                        Operand = new QueryOptionsNode(TextRange.Empty)
                        {
                            Name = FullyQualifiedNameNode.CreateFromObject(StringResolver.GetString(-322445085)),
                            Options =
                            {
                                new WrappedNode6(TextRange.Empty)
                                {
                                    Operand = new QueryOptionsNode(TextRange.Empty) { Name = FullyQualifiedNameNode.CreateFromObject(StringResolver.GetString(-322571521)) }
                                }
                            }
                        }
                    }
                }
            },
            Right = NumericLiteral.FromValue(100000)
        };
        expression.SetOperatorType(OperatorType.Modulo);
        if (option.ParentNode is BinaryExpression2 or UnaryExpression3)
        {
            var wrapped = new DelegatingExpression(TextRange.Empty) { Inner6 = expression };
            var printer = new StringOutput();
            printer.PrintNode(wrapped);
            edits.Add(CreateReplaceEdit(option.TextRange, printer.ToString()));
        }
        else
        {
            var printer = new StringOutput();
            printer.PrintNode(expression);
            edits.Add(CreateReplaceEdit(option.TextRange, printer.ToString()));
        }
        return edits;
    }

    /// <summary>
    /// Each parameter default is cut from the signature, from the end of its type to the end of its
    /// value. It is then set at the body start as parameter = fixed function(parameter, default). A
    /// trailing empty expression statement, at top level or last in a single body block, is
    /// commented out.
    /// </summary>
    private IEnumerable<(string Text, TextRange TextRange)> TransformProcedureParameters(CreateProcedureStatement procedure)
    {
        var edits = new List<(string Text, TextRange TextRange)>();
        var parametersWithDefaults = procedure.ProcedureParameters.Where(p => p.Value != null).ToArray();
        var statements = procedure.Statements;
        foreach (var parameter in parametersWithDefaults)
        {
            // The default value is removed and assigned at the start of the body instead
            var range = new TextRange(parameter.Source.EndOffset, parameter.Value.EndOffset);
            edits.Add(CreateCommentEdit(range));
            var function = new QueryOptionsNode(TextRange.Empty) { Name = new FullyQualifiedNameNode(new SimpleName(StringResolver.GetString(-322561641), TextRange.Empty)) };
            function.Options.Add(new WrappedNode6(TextRange.Empty) { Operand = parameter.Target });
            function.Options.Add(new WrappedNode6(TextRange.Empty) { Operand = parameter.Value });
            var assignment = new SetStatement(TextRange.Empty);
            assignment.SetSetKind(SetType.LocalVarOperation);
            assignment.SetAssignmentKind(AssignmentOperatorType.Assignment);
            assignment.LanguageLiteral = parameter.Target;
            assignment.AnsiNullsOption = function;
            string text = Parser.TSQL.Base.StringOutput.FormatStatement(assignment).TrimEnd();
            if (statements.FirstOrDefault() is StatementBlock3 block)
            {
                // Inside a leading block, the assignment goes 5 characters past the block start,
                // preceded by a fixed text.
                int position = block.StartOffset + 5;
                edits.Add((StringResolver.GetString(-322571557) + text, new TextRange(position, position)));
            }
            else if (statements.Any)
            {
                // Without a leading block, the assignment goes before the first statement,
                // followed by the fixed text.
                int offset = statements[0].StartOffset;
                edits.Add((text + StringResolver.GetString(-322571557), new TextRange(offset, offset)));
            }
        }
        if (statements.LastOrDefault() is SingleExpressionStatement lastStatement && lastStatement.Expression == null)
        {
            edits.Add(CreateCommentEdit(lastStatement.TextRange));
        }
        if (statements != null && statements.Count == 1 && statements[0] is StatementBlock3 body)
        {
            if (body.Statements.LastOrDefault() is SingleExpressionStatement lastInBlock && lastInBlock.Expression == null)
            {
                edits.Add(CreateCommentEdit(lastInBlock.TextRange));
            }
        }
        return edits;
    }

    /// <summary>
    /// Only views with a ColumnSpec get attribute edits.
    /// </summary>
    private IEnumerable<(string Text, TextRange TextRange)> TransformViewAttributes(CreateViewStatement3 view)
    {
        var edits = new List<(string Text, TextRange TextRange)>();
        var attributes = view.ColumnSpec;
        if (attributes != null)
        {
            edits.AddRange(RemoveViewAttributes(attributes));
        }
        return edits;
    }

    /// <summary>
    /// Keeps only schema-binding attributes, with the same three cases as TransformOptionClause:
    /// remove all, reprint a subset, or leave as is.
    /// </summary>
    private IEnumerable<(string Text, TextRange TextRange)> RemoveViewAttributes(ExpressionList attributes)
    {
        var edits = new List<(string Text, TextRange TextRange)>();
        var kept = attributes.Entries.Where(a => a.GetAttributeType() == ViewAttributeType.SchemaBinding).ToArray();
        if (kept.Length == 0)
        {
            edits.Add(CreateCommentEdit(attributes.TextRange));
        }
        else if (kept.Length < attributes.Entries.Count)
        {
            var filtered = new ExpressionList(attributes.TextRange);
            filtered.Entries.AddRange(kept);
            var printer = new StringOutput();
            string text = printer.FormatFragment(filtered);
            edits.Add(CreateReplaceEdit(attributes.TextRange, text));
        }
        return edits;
    }

    /// <summary>
    /// Replaces each cursor with a numbered work table. The declaration becomes counter
    /// declarations, a create table, an insert of the cursor's select and a count select. Open and
    /// deallocate are removed, each fetch becomes a select of one row by number, the fetch-status
    /// test compares counters, and close becomes a drop.
    /// </summary>
    private (string Text, TextRange TextRange)[] RewriteCursors(AstNode[] nodes, DeclareVariableStatement[] cursors, TransformationOptions options)
    {
        var edits = new List<(string Text, TextRange TextRange)>();
        if (cursors == null || cursors.Length <= 0)
        {
            return Array.Empty<(string, TextRange)>();
        }
        var tableNames = new Dictionary<FullyQualifiedName, string>();
        var scopedOptions = options with { Binder = ResolveSpecificBinder(options.Binder, null) };
        foreach (var cursor in cursors)
        {
            // reused is true when an earlier declaration of the same cursor in this statement
            // already created a table. That table name is taken over, and only the fetch counter
            // is reset.
            bool reused = tableNames.TryGetValue(cursor.Target.FullName2, out string? tableName);
            if (tableName == null)
            {
                tableName = StringResolver.GetString(-322521094) + cursor.Target.AsString;
            }
            var selectItems = GetCursorSelectItems(cursor);
            string counterName = StringResolver.GetString(-322596263) + cursor.Target.Name;
            string fetchVariable = StringResolver.GetString(-322596282) + cursor.Target.Name;
            // At least one fetch must follow the declaration, because First() below throws when
            // the list is empty.
            var (fetches, redeclared) = FindFetchStatements(nodes, cursor, false);
            CollectFetchTargets(selectItems, fetches.First(), out var targets);
            edits.AddRange(BuildCursorTable(cursor, fetches.First(), targets, tableName, counterName, fetchVariable, reused));
            // When the cursor is declared again before its first fetch, those fetches belong to
            // the later declaration. The open, fetch and close edits are made when that
            // declaration is processed.
            if (!redeclared)
            {
                var (open, deallocate, close, fetchStatus) = FindCursorStatements(nodes, cursor);
                edits.AddRange(RemoveOpenStatement(open));
                edits.AddRange(BuildFetchStatements(fetches, cursor, targets, tableName, counterName, fetchVariable));
                edits.AddRange(BuildFetchStatusCondition(fetchStatus, fetches.First(), cursor, counterName, fetchVariable));
                edits.AddRange(RemoveDeallocateStatement(deallocate));
                edits.AddRange(BuildCloseStatement(close, tableName));
            }
            if (!reused)
            {
                tableNames.TryAdd(cursor.Target.FullName2, tableName);
            }
        }
        return edits.ToArray();

        (string Text, TextRange TextRange)[] BuildCursorTable(DeclareVariableStatement cursorDeclaration, FetchStatement fetch, List<FullyQualifiedNameNode> columns, string cursorTable, string counter, string fetchCounter, bool isReused)
        {
            var table = new CreateTableStatement4(TextRange.Empty) { Name = FullyQualifiedNameNode.CreateFromObject(cursorTable) };
            // Each select column must match one fetch variable. A mismatch throws
            // NotImplementedException.
            if (columns.Count != fetch?.Variables.Count)
            {
                throw new NotImplementedException(StringResolver.GetString(-322596235));
            }
            // The row-number column comes first. BuildCursorInsert fills it and BuildFetchSelect
            // filters on it.
            table.Columns.Add(TableColumnDefinition.Create(ColumnDefinitionNode2.Create(StringResolver.GetString(-322595381), DataTypeSpec.Create3(DataType.Int))));
            // Types are mapped only when the cursor's select has no built-in table source. Each
            // column takes the type of its fetch variable's declaration or parameter, and an
            // unknown type throws TranspilationException.
            bool mapTypes = !HasBuiltInTableSource(cursorDeclaration.Value.Name);
            for (int i = 0; i < columns.Count; i++)
            {
                var variableType = FindVariableDataType(fetch.Variables[i].Name, nodes, scopedOptions);
                if (variableType == null)
                {
                    throw new TranspilationException(StringResolver.GetString(-322595673));
                }
                var columnType = !mapTypes
                    ? variableType
                    : MapDataType(variableType, variableType.ParentNode, new HashSet<FullyQualifiedName>(), options.GetTypeMapper()) ?? variableType;
                table.Columns.Add(TableColumnDefinition.Create(ColumnDefinitionNode2.Create(columns[i].GetObjectName4(), columnType)));
            }
            var countSelect = BuildRowCountSelect(cursorTable, counter);
            var insert = BuildCursorInsert(cursorDeclaration, columns, cursorTable, scopedOptions);
            var declarations = new List<DeclareVariableStatement>();
            SetStatement? reset = null;
            // The first declaration declares the counter and a fetch variable starting at 1. A
            // reused one resets the fetch variable instead.
            if (!isReused)
            {
                declarations = BuildCounterDeclarations(counter, fetchCounter);
            }
            else
            {
                var assignment = new SetStatement(fetch.TextRange);
                assignment.AnsiNullsOption = SimpleName.Create(StringResolver.GetString(-322539946));
                assignment.SetSetKind(SetType.LocalVarOperation);
                assignment.LanguageLiteral = SimpleName.Create(fetchCounter);
                assignment.SetAssignmentKind(AssignmentOperatorType.Assignment);
                reset = assignment;
            }
            var statements = declarations
                .Concat<Statement?>(new Statement?[] { reset, table, insert, countSelect })
                .Where(s => s != null)
                .ToArray();
            // Outside an if or a while (ConditionalStatement7), the pieces are joined as separate
            // statements. Inside one, they are wrapped in a block so the branch still holds one statement.
            if (cursorDeclaration.ParentNode is not (IfElseStatement or ConditionalStatement7))
            {
                return [(JoinStatements(statements!, mapTypes), cursorDeclaration.TextRange)];
            }
            var block = new StatementBlock3(TextRange.Empty);
            block.Statements.AddRange(statements!);
            return [(new StringOutput().Script(block).TrimEnd(), cursorDeclaration.TextRange)];
        }
    }

    private void CollectFetchTargets(OwnedList<AssignmentNode2> items, FetchStatement fetch, out List<FullyQualifiedNameNode> targets)
    {
        targets = new List<FullyQualifiedNameNode>();
        if (items.Count != fetch?.Variables.Count)
        {
            throw new NotImplementedException(StringResolver.GetString(-322596235));
        }
        for (int i = 0; i < items.Count; i++)
        {
            if (items[i].Value is FullyQualifiedNameNode column)
            {
                if (column.AsString.StartsWith(StringResolver.GetString(-322441981)))
                {
                    string name = column.AsString.Substring(1);
                    targets.Add(FullyQualifiedNameNode.CreateFromObject(name));
                }
                else
                {
                    targets.Add(column);
                }
            }
            else
            {
                targets.Add(FullyQualifiedNameNode.CreateFromObject(fetch.Variables[i].Name.Substring(1)));
            }
        }
    }

    /// <summary>
    /// Looks for a declared variable first and then a parameter, matching names case-insensitively,
    /// and resolves user-defined types. Returns null when neither is found.
    /// </summary>
    private static DataTypeSpec? FindVariableDataType(string name, AstNode[] nodes, TransformationOptions options)
    {
        var dataType = (DataTypeSpec?)nodes.OfType<DeclaredTypeNode>().FirstOrDefault(v => v.Identifier.Name.Equals(name, StringComparison.OrdinalIgnoreCase))?.DataType;
        if (dataType != null)
        {
            return ResolveUserDefinedType(dataType, options);
        }
        dataType = (DataTypeSpec?)nodes.OfType<OptionFlagsNode>().FirstOrDefault(p => p.Target.Name.Equals(name, StringComparison.OrdinalIgnoreCase))?.Source;
        return ResolveUserDefinedType(dataType, options);
    }

    /// <summary>
    /// Same lookup as RewriteUserDefinedType, but returns the spec. Any missing piece or parse
    /// exception returns the original type.
    /// </summary>
    private static DataTypeSpec? ResolveUserDefinedType(DataTypeSpec? dataType, TransformationOptions options)
    {
        if (dataType?.GetDataType() != DataType.UserDefined)
        {
            return dataType;
        }
        if (options.GetObjectSource == null)
        {
            return dataType;
        }
        var info = dataType.FirstName.Info;
        if (info == null || info.Type != ContextType.Type)
        {
            return dataType;
        }
        var name = GetEffectiveName(dataType.FirstName);
        string source = options.GetObjectSource(name);
        AlterColumnStatement? definition = null;
        if (source != null)
        {
            try
            {
                if (Api.ParseScript(source, out _).Statements.FirstOrDefault() is AlterColumnStatement alter)
                {
                    definition = alter;
                }
            }
            catch (Exception)
            {
                return dataType;
            }
        }
        if (definition == null)
        {
            return dataType;
        }
        // Normalize may return null; the raw definition is used then.
        return DataTypeNormalizer3.Normalize(definition.Definition) ?? definition.Definition;
    }

    /// <summary>
    /// Select that assigns to the counter a call built from two fixed names over the work table.
    /// BuildFetchStatusCondition and BuildFetchLastAssignment compare against this counter.
    /// </summary>
    private static SelectStatement BuildRowCountSelect(string tableName, string counterName)
    {
        var tableSources = new TableSourceList(TextRange.Empty);
        var tableSource = new TableSourceNode(TextRange.Empty);
        tableSource.TableReference = new NamedObjectReference(TextRange.Empty) { Name = FullyQualifiedNameNode.CreateFromObject(tableName) };
        tableSource.SetSourceType(TableSourceType.TableNameAlias);
        tableSources.TableSources.Add(tableSource);
        var selectList = new NodeListNode(TextRange.Empty);
        var assignment = new AssignmentNode2(TextRange.Empty);
        assignment.SetColumnKind(ColumnExpressionType.VarOperation);
        assignment.SetOperatorKind(AssignmentOperatorType.Assignment);
        assignment.Name = SimpleName.Create(counterName);
        assignment.Value = new ExtendedStatement(TextRange.Empty)
        {
            Left = SimpleName.Create(StringResolver.GetString(-322438180)),
            Right = FullyQualifiedNameNode.CreateFromObject(StringResolver.GetString(-322505900))
        };
        selectList.Nodes.Add(assignment);
        var query = new QuerySpecification(TextRange.Empty) { GroupByClause = tableSources, SelectClause = selectList };
        return new SelectStatement(TextRange.Empty)
        {
            SelectClause = new QueryExpressionNode(TextRange.Empty)
            {
                Body = new QueryExpression2(TextRange.Empty) { Query = query }
            }
        };
    }

    /// <summary>
    /// The insert lists the row-number column and then the target columns. Its source is the
    /// cursor's select reparsed, with a row-number item prepended.
    /// </summary>
    private InsertStatement BuildCursorInsert(DeclareVariableStatement cursor, List<FullyQualifiedNameNode> targets, string tableName, TransformationOptions options)
    {
        var insert = new InsertStatement(TextRange.Empty) { TableName = FullyQualifiedNameNode.CreateFromObject(tableName) };
        insert.Columns.Add(FullyQualifiedNameNode.CreateFromObject(StringResolver.GetString(-322595381)));
        foreach (var target in targets)
        {
            insert.Columns.Add(FullyQualifiedNameNode.CreateFromObject(target.GetObjectName4()));
        }
        var rowNumber = new AssignmentNode2(TextRange.Empty)
        {
            Value = CreateEmptySelect(),
            Target = SimpleName.Create(StringResolver.GetString(-322595381))
        };
        rowNumber.SetColumnKind(ColumnExpressionType.Standard);
        var cursorQuery = cursor.Value.Name;
        // A select at offset 0 is printed instead of read from the lexer.
        string queryText = cursorQuery.TextRange.Offset > 0 ? Lex.GetText(cursorQuery.TextRange) : new StringOutput().Script(cursorQuery).TrimEnd();
        // ParseAndBind throws on syntax errors, and the guard requires exactly one select
        // statement.
        ParseAndBind(queryText, out _, out var compilationUnit, options);
        var select = Guard.EnsureSingleElementOfType<SelectStatement>(compilationUnit.Statements.ToArray<object>(), null);
        insert.Top = select;
        insert.Top.SelectClause.Body.Query.SelectClause.Nodes.Insert(0, rowNumber);
        return insert;
    }

    private static (string Text, TextRange TextRange)[] RemoveOpenStatement(NegatableStatement? statement)
    {
        if (statement == null)
        {
            return Array.Empty<(string, TextRange)>();
        }
        // An empty replacement over the statement's range deletes it.
        return [(string.Empty, statement.TextRange)];
    }

    private static (string Text, TextRange TextRange)[] RemoveDeallocateStatement(FlaggedStatement2? statement)
    {
        if (statement == null)
        {
            return Array.Empty<(string, TextRange)>();
        }
        return [(string.Empty, statement.TextRange)];
    }

    /// <summary>
    /// Replaces the first fetch-status comparison after the cursor. For forward fetches (next or no
    /// mode) it becomes fetch variable ≤ counter, which with counter 3 holds for 1, 2 and 3. Other
    /// modes give fetch variable &gt; 0.
    /// </summary>
    private static (string Text, TextRange TextRange)[] BuildFetchStatusCondition(BinaryExpression2? status, FetchStatement fetch, DeclareVariableStatement cursor, string counterName, string fetchVariable)
    {
        if (cursor.ParentNode == null || status == null)
        {
            return Array.Empty<(string, TextRange)>();
        }
        var edits = new List<(string Text, TextRange TextRange)>();
        var condition = new BinaryExpression2(status.TextRange);
        condition.Left = SimpleName.Create(fetchVariable);
        bool isForward = fetch.GetFetchMode() is FetchMode.Invalid or FetchMode.Next;
        condition.SetOperatorType(isForward ? OperatorType.LessThanOrEqual : OperatorType.GreaterThan);
        condition.Right = isForward ? SimpleName.Create(counterName) : NumericLiteral.FromValue(0);
        var printer = new StringOutput();
        string text = printer.Script((IExpression)condition).TrimEnd();
        edits.Add((text, condition.TextRange));
        return edits.ToArray();
    }

    private static List<DeclareVariableStatement> BuildCounterDeclarations(string counterName, string fetchVariable)
    {
        var declarations = new List<DeclareVariableStatement>();
        TextRange range = TextRange.Empty;
        var counter = new DeclareVariableStatement(range);
        counter.SetDeclareType(DeclareType.Variables);
        counter.Declarations.Add(new DeclaredTypeNode(range) { Identifier = SimpleName.Create(counterName), DataType = DataTypeSpec.Create3(DataType.Int) });
        declarations.Add(counter);
        var fetchCounter = new DeclareVariableStatement(range);
        fetchCounter.SetDeclareType(DeclareType.Variables);
        // The counter has no initial value, and the fetch variable starts at 1.
        fetchCounter.Declarations.Add(new DeclaredTypeNode(range) { Identifier = SimpleName.Create(fetchVariable), DataType = DataTypeSpec.Create3(DataType.Int), Value = NumericLiteral.FromValue(1) });
        declarations.Add(fetchCounter);
        return declarations;
    }

    /// <summary>
    /// Select that assigns each fetch variable from its target column of the work table, limited to
    /// the row whose row-number column equals the fetch variable. A count mismatch throws.
    /// </summary>
    private static SelectStatement BuildFetchSelect(FetchStatement fetch, List<FullyQualifiedNameNode> targets, string tableName, string fetchVariable)
    {
        var tableSources = new TableSourceList(TextRange.Empty);
        var tableSource = new TableSourceNode(TextRange.Empty);
        tableSource.TableReference = new NamedObjectReference(TextRange.Empty) { Name = FullyQualifiedNameNode.CreateFromObject(tableName) };
        tableSource.SetSourceType(TableSourceType.TableNameAlias);
        tableSources.TableSources.Add(tableSource);
        var selectList = new NodeListNode(TextRange.Empty);
        if (targets.Count != fetch.Variables.Count)
        {
            throw new NotImplementedException(StringResolver.GetString(-322595332));
        }
        for (int i = 0; i < targets.Count; i++)
        {
            string column = targets[i].GetObjectName4();
            var assignment = new AssignmentNode2(TextRange.Empty);
            assignment.SetColumnKind(ColumnExpressionType.VarOperation);
            assignment.SetOperatorKind(AssignmentOperatorType.Assignment);
            assignment.Name = fetch.Variables[i];
            var value = new SimpleName(TextRange.Empty);
            value.Name = column;
            assignment.Value = value;
            selectList.Nodes.Add(assignment);
        }
        var filter = new BinaryExpression2(TextRange.Empty);
        filter.SetOperatorType(OperatorType.Equality);
        var left = new SimpleName(TextRange.Empty);
        left.Name = StringResolver.GetString(-322595381);
        filter.Left = left;
        var right = new SimpleName(TextRange.Empty);
        right.Name = fetchVariable;
        filter.Right = right;
        var where = new WhereClause2(TextRange.Empty) { Expression = filter };
        var query = new QuerySpecification(TextRange.Empty) { GroupByClause = tableSources, SelectClause = selectList, HavingClause = where };
        return new SelectStatement(TextRange.Empty)
        {
            SelectClause = new QueryExpressionNode(TextRange.Empty)
            {
                Body = new QueryExpression2(TextRange.Empty) { Query = query }
            }
        };
    }

    /// <summary>
    /// Scans forward from the cursor's position and collects fetches on the cursor's name. A later
    /// declaration of the same name before any fetch switches the scan to that declaration and sets
    /// redeclared. One found after fetches ends the scan.
    /// </summary>
    private static (FetchStatement[] Fetches, bool Redeclared) FindFetchStatements(AstNode[] nodes, DeclareVariableStatement cursor, bool redeclared)
    {
        var fetches = new List<FetchStatement>();
        // Lookup by reference. A cursor that is not in the array yields no fetches.
        int index = Array.IndexOf<AstNode>(nodes, cursor);
        if (index == -1)
        {
            return (Array.Empty<FetchStatement>(), false);
        }
        for (int i = index + 1; i < nodes.Length; i++)
        {
            var node = nodes[i];
            if (node is DeclareVariableStatement declaration && declaration.Target?.Name == cursor.Target?.AsString)
            {
                if (fetches.Count != 0)
                {
                    break;
                }
                cursor = declaration;
                redeclared = true;
                continue;
            }
            if (node is FetchStatement fetch && fetch.CursorExpression?.FullName2 != null && fetch.CursorExpression.FullName2.Equals(cursor.Target.FullName2))
            {
                fetches.Add(fetch);
            }
        }
        return (fetches.ToArray(), redeclared);
    }

    /// <summary>
    /// Takes the first open, deallocate and close after the cursor that match its name. The
    /// fetch-status comparison is the first binary comparison whose left side is a wrapped name
    /// containing a fixed text, whatever cursor it belongs to. The scan stops once all four are
    /// found.
    /// </summary>
    private static (NegatableStatement? Open, FlaggedStatement2? Deallocate, ComparisonStatement? Close, BinaryExpression2? FetchStatus) FindCursorStatements(AstNode[] nodes, DeclareVariableStatement cursor)
    {
        int index = Array.IndexOf<AstNode>(nodes, cursor);
        if (index == -1)
        {
            return (null, null, null, null);
        }
        NegatableStatement? open = null;
        FlaggedStatement2? deallocate = null;
        ComparisonStatement? close = null;
        BinaryExpression2? fetchStatus = null;
        for (int i = index + 1; i < nodes.Length; i++)
        {
            var node = nodes[i];
            if (open == null && node is NegatableStatement openCandidate && openCandidate.Body.FullName2.Equals(cursor.Target.FullName2))
            {
                open = openCandidate;
            }
            if (deallocate == null && node is FlaggedStatement2 deallocateCandidate && deallocateCandidate.Body.FullName2.Equals(cursor.Target.FullName2))
            {
                deallocate = deallocateCandidate;
            }
            if (close == null && node is ComparisonStatement closeCandidate && closeCandidate.Left.FullName2.Equals(cursor.Target.FullName2))
            {
                close = closeCandidate;
            }
            if (fetchStatus == null && node is BinaryExpression2 comparison && comparison.Left is WrappedExpressionNode status && status.Inner9.Name.Contains(StringResolver.GetString(-322595527), StringComparison.OrdinalIgnoreCase))
            {
                fetchStatus = comparison;
            }
            if (open != null && deallocate != null && close != null && fetchStatus != null)
            {
                break;
            }
        }
        return (open, deallocate, close, fetchStatus);
    }

    /// <summary>
    /// Reads the select list of the cursor's query specification.
    /// </summary>
    private static OwnedList<AssignmentNode2> GetCursorSelectItems(DeclareVariableStatement cursor)
    {
        return cursor.Value.Name.SelectClause.Body.Query.SelectClause.Nodes;
    }

    /// <summary>
    /// Kinds matched here are commented out in full. Each one also appears in IsRewriteCandidate,
    /// because only candidate nodes are tested.
    /// </summary>
    private bool IsUnsupportedStatement(AstNode node)
    {
        return node switch
        {
            CreateUserTypeStatement
                or FlaggedStatement3
                or AlterDatabaseStatement
                or AlterServerRoleStatement
                or MultiPartStatement3
                or WrappedStatement5
                or DbccStatement2
                or AlterStatement
                or GroupedItemsStatement
                or CreateExternalTableStatement
                or StatementWrapper2
                or IndexDefinition3
                or DropIndexStatement
                or AlterIndexStatement
                or OptionListNode2
                or NameNode => true,
            ExecuteAsStatement execute => IsUnsupportedExecuteAs(execute),
            _ => false
        };
    }

    /// <summary>
    /// False when the statement has no Options.
    /// </summary>
    private bool IsUnsupportedExecuteAs(ExecuteAsStatement statement)
    {
        return statement.Options != null && UnsupportedExecuteOptions.Contains(statement.Options.GetObjectName4());
    }

    /// <summary>
    /// Filters the node list for RewriteStatement; a kind missing here is never seen by any pass.
    /// Conditional entries: option calls with an unsupported unschemed name, binary expressions
    /// over a wrapped expression, names accepted by IsRedirectedOrQualified, the fixed wrapped
    /// name, declarations accepted by IsScalarDeclaration, fetches that name a cursor, and
    /// row-count set statements with a value.
    /// </summary>
    private bool IsRewriteCandidate(AstNode node, Statement statement, TransformationOptions options)
    {
        return node switch
        {
            StatementAndBlockNode
                or CreateTableStatement4
                or SelectStatement
                or InsertStatement
                or UpdateStatement2
                or DropStatement
                or CompoundStatement2
                or DeleteStatement
                or MergeStatement8
                or DataTypeSpec
                or NamedObjectReference
                or DerivedTableNode => true,
            QueryOptionsNode option when option.Name != null && !option.Name.HasSchema() && UnsupportedQueryOptions.Contains(option.Name.GetObjectName4()) => true,
            ExpressionPairNode
                or PairNode
                or NameNode
                or IndexDefinition3
                or AlterIndexStatement
                or OptionListNode2 => true,
            SqlExpression { Inner: not null } => true,
            BinaryExpression2 binary => binary.Left is WrappedExpressionNode,
            FullyQualifiedNameNode name => IsRedirectedOrQualified(name),
            WrappedExpressionNode wrapped => wrapped.Inner9.Name.EqualsSimple(StringResolver.GetString(-322551291)),
            CreateUserTypeStatement
                or FlaggedStatement3
                or DropIndexStatement
                or AlterDatabaseStatement
                or AlterServerRoleStatement
                or MultiPartStatement3
                or WrappedStatement5
                or DbccStatement2
                or AlterStatement
                or GroupedItemsStatement
                or CreateExternalTableStatement
                or StatementWrapper2 => true,
            ExecuteAsStatement execute => IsUnsupportedExecuteAs(execute) || IsTempTableDeclaration(execute),
            DeclareVariableStatement declaration => IsScalarDeclaration(declaration),
            FetchStatement fetch => fetch.CursorExpression?.FullName2 != null,
            FlaggedStatement2
                or NegatableStatement
                or ComparisonStatement
                or OptionFlagsNode
                or DeclaredTypeNode
                or IfElseStatement
                or ConditionalStatement7
                or SingleExpressionStatement => true,
            SetStatement setStatement => setStatement.GetSetKind() == SetType.RowCount && setStatement.FormatOnlyOption != null,
            _ => false
        };

        // A name qualifies when it refers to a table (created in the script, or bound as a table
        // and not an alias) and is not already redirected. It also qualifies when any of these
        // hold: schema plus a column or alias reference, database plus a reference kind in
        // QualifiedReferenceTypes, letter case differing from the bound name, no schema plus an
        // alias reference, or the variable prefix.
        bool IsRedirectedOrQualified(FullyQualifiedNameNode name)
        {
            // Inside a create table, redirected names still count, because redirection is not
            // applied there.
            bool notRedirected = !options.RedirectionMap.ContainsKey(name.FullName2) || statement is CreateTableStatement4;
            bool referencesCreatedTable = name.Info?.EndReference?.Construct is CreateTableStatement4;
            bool referencesTable = name.Info?.EndReference?.Type == ContextType.Table;
            bool isNotAlias = name.Info?.Type != ContextType.DatasetAlias;
            bool hasDatabase = name != null && name.DatabaseIdentifier != null && name.Info?.EndReference != null
                && QualifiedReferenceTypes.Contains(name.Info.EndReference.Type);
            bool hasSchema = name != null && name.SchemaIdentifier != null
                && name.Info?.EndReference?.Type is ContextType.TableColumn or ContextType.DatasetAlias or ContextType.DataSetColumn;
            var endReference = name.Info?.EndReference;
            bool isDifferentlyCased = endReference != null
                && endReference.Name.Equals(GetEffectiveName(name))
                && !endReference.Name.AsString.Equals(GetEffectiveName(name).AsString);
            bool referencesAlias = name != null && !name.HasSchema() && name.Info?.ReferenceTo?.Type == ContextType.DatasetAlias;
            bool isVariable = name.GetObjectName4().StartsWith(StringResolver.GetString(-322464340));
            // The non-short-circuit | evaluates every test before combining them.
            return (notRedirected && (referencesCreatedTable || referencesTable && isNotAlias)) | hasSchema | isDifferentlyCased | hasDatabase | referencesAlias | isVariable;
        }
    }

    /// <summary>
    /// Table named like the sequence, with four columns of the sequence's data type (int when none
    /// is given) and a bit column.
    /// </summary>
    internal static TranslatedStatement BuildCounterTableStatement(CreateSequenceStatement2 sequence)
    {
        var table = new CreateTableStatement4(sequence.TextRange) { Name = sequence.SequenceName };
        table.Columns.AddRange(new TableColumnDefinition[]
        {
            TableColumnDefinition.Create(ColumnDefinitionNode2.Create(StringResolver.GetString(-322465021), sequence.Options ?? DataTypeSpec.Create3(DataType.Int))),
            TableColumnDefinition.Create(ColumnDefinitionNode2.Create(StringResolver.GetString(-322464977), sequence.Options ?? DataTypeSpec.Create3(DataType.Int))),
            TableColumnDefinition.Create(ColumnDefinitionNode2.Create(StringResolver.GetString(-322464929), sequence.Options ?? DataTypeSpec.Create3(DataType.Int))),
            TableColumnDefinition.Create(ColumnDefinitionNode2.Create(StringResolver.GetString(-322523523), sequence.Options ?? DataTypeSpec.Create3(DataType.Int))),
            TableColumnDefinition.Create(ColumnDefinitionNode2.Create(StringResolver.GetString(-322464945), DataTypeSpec.Create3(DataType.Bit)))
        });
        return TranslatedStatement.Build(table.Name.FullName2, MetadataObjectType.Procedure, new StringOutput().Script(table));
    }

    /// <summary>
    /// When the result is above the upper limit or below the lower one, a flag value of 0 raises
    /// the fixed delimited statement built with 5001 and 1. Otherwise the result wraps using
    /// BuildCounterOffset; for example, with term 1, offset 12 and upper 10 it becomes 1 + 12 − 10
    /// = 3.
    /// </summary>
    internal static IfElseStatement BuildCounterLoopCondition()
    {
        var outOfRange = BinaryExpression2.Create(
            BinaryExpression2.Create(SimpleName.Create(StringResolver.GetString(-322465010)), OperatorType.GreaterThan, SimpleName.Create(StringResolver.GetString(-322464805))),
            OperatorType.Or,
            DelegatingExpression.Wrap(BinaryExpression2.Create(SimpleName.Create(StringResolver.GetString(-322465010)), OperatorType.LessThan, SimpleName.Create(StringResolver.GetString(-322464854)))));
        var cycleCheck = IfElseStatement.Create(
            BinaryExpression2.Create(SimpleName.Create(StringResolver.GetString(-322464775)), OperatorType.Equality, NumericLiteral.FromValue(0)),
            StatementBlock3.FromStatements(new Statement[] { DelimitedStatement.CreateDelimited(StringResolver.GetString(-322465077), 5001, 1) }));
        var wrapAbove = CreateAssignment<SetStatement>(
            BinaryExpression2.Create(
                BinaryExpression2.Create(SimpleName.Create(StringResolver.GetString(-322464833)), OperatorType.Addition, DelegatingExpression.Wrap(BuildCounterOffset(StringResolver.GetString(-322464795)))),
                OperatorType.Subtraction,
                SimpleName.Create(StringResolver.GetString(-322464805))),
            StringResolver.GetString(-322465010));
        var aboveCheck = IfElseStatement.Create(
            BinaryExpression2.Create(SimpleName.Create(StringResolver.GetString(-322465010)), OperatorType.GreaterThan, SimpleName.Create(StringResolver.GetString(-322464805))),
            StatementBlock3.FromStatements(new Statement[] { wrapAbove }));
        var wrapBelow = CreateAssignment<SetStatement>(
            BinaryExpression2.Create(
                SimpleName.Create(StringResolver.GetString(-322464833)),
                OperatorType.Subtraction,
                DelegatingExpression.Wrap(BinaryExpression2.Create(
                    SimpleName.Create(StringResolver.GetString(-322464854)),
                    OperatorType.Subtraction,
                    DelegatingExpression.Wrap(BuildCounterOffset(StringResolver.GetString(-322464795)))))),
            StringResolver.GetString(-322465010));
        var belowCheck = IfElseStatement.Create(
            BinaryExpression2.Create(SimpleName.Create(StringResolver.GetString(-322465010)), OperatorType.LessThan, SimpleName.Create(StringResolver.GetString(-322464854))),
            StatementBlock3.FromStatements(new Statement[] { wrapBelow }));
        cycleCheck.ElseStatement = StatementBlock3.FromStatements(new Statement[] { aboveCheck, belowCheck });
        return IfElseStatement.Create(outOfRange, StatementBlock3.FromStatements(new Statement[] { cycleCheck }));
    }

    /// <summary>
    /// Builds name + multiplier × (parameter − 1). For example, name 10, multiplier 5 and parameter
    /// 3 give 10 + 5 × 2 = 20.
    /// </summary>
    internal static BinaryExpression2 BuildCounterOffset(string name)
    {
        return BinaryExpression2.Create(
            SimpleName.Create(name),
            OperatorType.Addition,
            DelegatingExpression.Wrap(BinaryExpression2.Create(
                SimpleName.Create(StringResolver.GetString(-322464824)),
                OperatorType.Multiplication,
                DelegatingExpression.Wrap(BinaryExpression2.Create(SimpleName.Create(StringResolver.GetString(-322465120)), OperatorType.Subtraction, NumericLiteral.FromValue(1))))));
    }

    /// <summary>
    /// With no parent, names or mapper, only DataTypeNormalizer3 applies. Types it cannot normalize
    /// keep their original spec.
    /// </summary>
    private TableColumnDefinition MapColumnType(TableColumnDefinition column)
    {
        return TableColumnDefinition.Create(ColumnDefinitionNode2.Create(
            column.DefaultValue.Name.Name,
            MapDataType((DataTypeSpec)column.DefaultValue.DataType, null, null, null) ?? column.DefaultValue.DataType));
    }

    /// <summary>
    /// Prints each statement on its own line. Create tables go through TerminateStatement when
    /// asked, so they get the fixed ending.
    /// </summary>
    internal static string JoinStatements(Statement[] statements, bool terminateTables)
    {
        var builder = new StringBuilder();
        foreach (var statement in statements)
        {
            builder.AppendLine(statement is CreateTableStatement4 && terminateTables
                ? TerminateStatement(new StringOutput().Script(statement))
                : new StringOutput().Script(statement));
        }
        return builder.ToString().TrimEnd();
    }

    /// <summary>
    /// One replacement per fetch, covering the fetch's own range: an optional last-row assignment,
    /// a counter update for every fetch after the first, then the row select. A cursor without a
    /// parent gives nothing.
    /// </summary>
    internal static (string Text, TextRange TextRange)[] BuildFetchStatements(FetchStatement[] fetches, DeclareVariableStatement cursor, List<FullyQualifiedNameNode> targets, string cursorName, string counterName, string counterFetchVariable)
    {
        var edits = new List<(string Text, TextRange TextRange)>();
        if (cursor.ParentNode == null)
        {
            return Array.Empty<(string, TextRange)>();
        }
        for (int i = 0; i < fetches.Length; i++)
        {
            edits.Add(BuildFetch(fetches[i], i));
        }
        return edits.ToArray();

        (string Text, TextRange TextRange) BuildFetch(FetchStatement fetch, int index)
        {
            var lastAssignment = BuildFetchLastAssignment(fetch, counterName, counterFetchVariable);
            var counterUpdate = BuildFetchCounterUpdate(fetch, counterFetchVariable, index);
            var select = BuildFetchSelect(fetch, targets, cursorName, counterFetchVariable);
            var statements = new Statement?[] { lastAssignment, counterUpdate, select }.Where(s => s != null);
            var printer = new StringOutput();
            return (printer.Script(statements!).TrimEnd(), fetch.TextRange);
        }
    }

    /// <summary>
    /// The first fetch reads the row the fetch variable starts at. Later fetches move it by one:
    /// next or no mode adds, prior subtracts, and any other mode throws. For example, the second
    /// FETCH NEXT sets it to itself + 1.
    /// </summary>
    internal static SetStatement? BuildFetchCounterUpdate(FetchStatement fetch, string variable, int index)
    {
        if (index == 0)
        {
            return null;
        }
        OperatorType operatorType = fetch.GetFetchMode() switch
        {
            FetchMode.Next => OperatorType.Addition,
            FetchMode.Prior => OperatorType.Subtraction,
            FetchMode.Invalid => OperatorType.Addition,
            _ => throw new NotImplementedException(StringResolver.GetString(-322595591))
        };
        var assignment = new SetStatement(fetch.TextRange);
        var increment = new BinaryExpression2(TextRange.Empty) { Left = SimpleName.Create(variable) };
        increment.SetOperatorType(operatorType);
        increment.Right = NumericLiteral.FromValue(1);
        assignment.AnsiNullsOption = increment;
        assignment.SetSetKind(SetType.LocalVarOperation);
        assignment.LanguageLiteral = SimpleName.Create(variable);
        assignment.SetAssignmentKind(AssignmentOperatorType.Assignment);
        return assignment;
    }

    /// <summary>
    /// A last-row fetch sets the fetch variable to the counter, the highest row number.
    /// </summary>
    internal static SetStatement? BuildFetchLastAssignment(FetchStatement fetch, string counterName, string variable)
    {
        if (fetch.GetFetchMode() != FetchMode.Last)
        {
            return null;
        }
        var assignment = new SetStatement(fetch.TextRange);
        assignment.AnsiNullsOption = SimpleName.Create(counterName);
        assignment.SetSetKind(SetType.LocalVarOperation);
        assignment.LanguageLiteral = SimpleName.Create(variable);
        assignment.SetAssignmentKind(AssignmentOperatorType.Assignment);
        return assignment;
    }

    /// <summary>
    /// Close becomes a drop-if-exists of the work table, replacing the close statement's range.
    /// </summary>
    internal static (string Text, TextRange TextRange)[] BuildCloseStatement(ComparisonStatement? close, string tableName)
    {
        if (close == null)
        {
            return Array.Empty<(string, TextRange)>();
        }
        var drop = new DropStatement(TextRange.Empty);
        drop.DropTargets.AddRange(new FullyQualifiedNameNode[] { FullyQualifiedNameNode.CreateFromObject(tableName) });
        drop.SetIfExists(true);
        var printer = new StringOutput();
        string text = printer.Script(drop).TrimEnd();
        return [(text, close.TextRange)];
    }

    /// <summary>
    /// True for declarations with a Value (cursors). Without one, only declarations containing a
    /// table-typed variable count, so plain scalar declarations are not candidates.
    /// </summary>
    internal static bool IsScalarDeclaration(DeclareVariableStatement declaration)
    {
        if (declaration == null || declaration.Value == null)
        {
            return declaration.Declarations.Any(d => d?.DataType?.GetDataType() == DataType.Table);
        }
        return true;
    }
}
