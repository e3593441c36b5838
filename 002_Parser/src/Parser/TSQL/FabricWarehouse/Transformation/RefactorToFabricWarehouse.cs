/*
 * Rewrites parsed SQL Server statements by collecting text edits and applying them to each
 * statement's original text; each edit pairs a replacement string with a source range. The public
 * Transform overloads parse or accept a batch and hold back every AlterTableStatement3. They then
 * run one fresh instance per remaining statement. TransformStatement first applies edits chosen by
 * statement type, then walks the descendants that ShouldReplaceNode accepts and adds edits for
 * tables, row-count limits, inserts, data types, calls, names and whole unsupported statements. A
 * shared TransformationContext carries temp-table ranges and helper variable names from one
 * statement to the next. BuildCollationView fills options.RedirectionMap and later statements read
 * it, so a table must be transformed before the statements that should be redirected to its view.
 */
using System.Collections.Concurrent;
using System.Collections.Frozen;
using System.Text;
using Meta;
using Parser.Base;
using Parser.Base.Binding;
using Parser.Base.Interfaces;
using Parser.Base.Interfaces.Ast;
using Parser.Base.Models;
using Parser.TSQL.Base;
using Parser.TSQL.Base.Ast;
using Parser.TSQL.Base.Models;
using Parser.TSQL.SqlServer;
using Util.Extensions;
using static Parser.TSQL.Base.BaseTSqlTransformations;

namespace Parser.TSQL.FabricWarehouse.Transformation;

/// <summary>
/// Each instance is bound to one lexer, whose raw text Lex.GetText reads for character-level
/// checks, so a new instance is created for every statement and for every generated view.
/// </summary>
public class RefactorToFabricWarehouse : BaseTSqlTransformations
{
    internal RefactorToFabricWarehouse(BaseLexer lex) : base(lex) { }

    // The context types of a table-like reference, whose database part a rewritable name may carry (as the Synapse sibling).
    private static readonly HashSet<ContextType> TableContextTypes = [ContextType.Table, ContextType.TemporaryTable, ContextType.View];

    /// <summary>
    /// Procedure names whose execute statements are commented out in full; IsSkippedProcedureCall
    /// matches the called object name against this set without regard to case.
    /// </summary>
    private static readonly FrozenSet<string> DDLStatements = new[]
    {
        StringResolver.GetString(-322572176),
        StringResolver.GetString(-322571365),
        StringResolver.GetString(-322571389),
        StringResolver.GetString(-322571355),
        StringResolver.GetString(-322548983),
    }.ToFrozenSet(StringComparer.OrdinalIgnoreCase);

    /// <summary>
    /// Function names whose schema-less calls ShouldReplaceNode admits into the walked node set; a
    /// call not named here is walked only when its expression has an Inner part. The first entry is
    /// the same resolver string the modulo rewrite matches, and the third and fourth are the names
    /// TransformObjectNameCalls replaces.
    /// </summary>
    private static readonly FrozenSet<string> AffectedByMemoryOptimized = new[]
    {
        StringResolver.GetString(-322443445),
        StringResolver.GetString(-322444198),
        StringResolver.GetString(-322548927),
        StringResolver.GetString(-322444214),
    }.ToFrozenSet(StringComparer.OrdinalIgnoreCase);

    /// <summary>
    /// Used only by AddDateTime2Edits, despite its name: calls or wrapped expressions named here,
    /// in the select list of a table defined from a query, get wrapped in a cast to DateTime2 with
    /// precision 6.
    /// </summary>
    private static readonly FrozenSet<string> UnsupportedDDLStatements = new[]
    {
        StringResolver.GetString(-322561564),
        StringResolver.GetString(-322442530),
        StringResolver.GetString(-322561787),
        StringResolver.GetString(-322446867),
        StringResolver.GetString(-322446889),
        StringResolver.GetString(-322561698),
    }.ToFrozenSet(StringComparer.OrdinalIgnoreCase);

    /// <summary>
    /// Parses the script and binds it when options carry a binder; a script with syntax errors
    /// throws a TranspilationException describing the first error. Each statement is then
    /// transformed and the resulting DDL is joined with the platform newline. A generated collation
    /// view comes out as its own entry in the join, right after its table.
    /// </summary>
    public static string Transform(string definition, TransformationOptions options = null!,
        TransformationContext context = null!)
    {
        // ParseApplyOptions replaces a null options only for its own use, so a null argument here
        // means no binding happens; the list overload then creates its own default options.
        ParseApplyOptions(definition, out var lex, out var cu, options);

        return string.Join(Environment.NewLine,
            Transform(cu.Statements.Cast<Statement>(), lex, options, context).Select(x => x.Ddl));
    }

    /// <summary>
    /// ALTER TABLE statements are never translated on their own. They are pulled out first and
    /// handed to every statement, and TransformFinal appends the ones carrying primary, foreign or
    /// unique key constraints to the output of their table's definition. When context is null,
    /// every statement gets its own new context, so temp-table ranges and helper variables do not
    /// carry from one statement to the next.
    /// </summary>
    public static IReadOnlyList<TranslatedStatement> Transform(IEnumerable<Statement> statements, BaseLexer lex,
        TransformationOptions options = null!, TransformationContext context = null!)
    {
        var combinedStatements = new List<TranslatedStatement>();

        options ??= new TransformationOptions();

        var arr = statements.ToArray();
        // Materialized once, so the same array reaches every statement's transform.
        var alterTables = arr.OfType<AlterTableStatement3>().ToArray();

        foreach (var stmt in (arr))
        {
            if (stmt is AlterTableStatement3)
            {
                continue;
            }

            var refactor = new RefactorToFabricWarehouse(lex);

            // One statement can yield several entries: a table definition may be followed by its
            // collation view.
            var transformedStmt = refactor.TransformStatement(stmt, alterTables, options, context);

            combinedStatements.AddRange(transformedStmt);
        }

        return combinedStatements;
    }

    private static void ParseApplyOptions(string definition, out BaseLexer lex, out BaseCompilationUnit cu, TransformationOptions options)
    {
        options ??= new TransformationOptions();
        cu = Api.ParseScript(definition, out lex);
        if (cu.HasSyntaxErrors)
        {
            // No transformation is attempted on a script that fails to parse, and only the first
            // error is described.
            throw new TranspilationException(Parser.Base.Helper.DescribeFirstError(cu.SyntaxErrors, definition));
        }
        // Binding attaches the Info and EndReference data that ShouldRewriteName, redirection and
        // the insert handling read later.
        options.Binder?.Bind(cu);
    }

    /// <summary>
    /// Works in three phases. First comes a type-specific pass on the top-level statement, then the
    /// CollectEdits walk over all accepted descendants, and last ApplyTextEdits on the statement
    /// text followed by NormalizeSqlText and TransformFinal. Every edit is a (text, range) pair
    /// over the original source: a zero-width range inserts text, a non-empty range is replaced,
    /// and CreateCommentEdit produces edits that comment a range out.
    /// </summary>
    private IReadOnlyList<TranslatedStatement> TransformStatement(Statement stmt,
        AlterTableStatement3[] alterTables, TransformationOptions options, TransformationContext? context)
    {
        List<(string, TextRange)> changes = [];

        // A null context gets a fresh one here, so callers that want temp-table and variable state
        // shared across statements must pass the same context each time.
        context ??= new TransformationContext();
        switch (stmt)
        {
            case CreateTableStatement3 createTable:
                // The top-level table gets an empty node array, so its temp-table rewrite check
                // sees no other nodes; tables found among the walked descendants are handled in
                // CollectEdits with the full node array.
                changes.AddRange(TransformStatementCreateTable(createTable, [], context));
                break;
            case CreateExternalTableStatement external:
                changes.AddRange(BuildStatementEdits(external));
                break;
            case CreateProcedureStatement proc:
                changes.AddRange(TransformStatementCreate(proc));
                break;
            case CreateViewStatement3 view:
                changes.AddRange(TransformStatementCreateView(view));
                break;
            case CreateViewStatement2 viewWithOptions:
                changes.AddRange(TransformStatementCreateViewOptions(viewWithOptions));
                break;
            case StatementAndBlockNode block:
                changes.AddRange(GetOptionalClauseEdit(block));
                break;
            case InsertStatement insert:
                changes.AddRange(TransformStatementInsert([], insert, context, options));
                break;
        }

        // Runs after the switch so that the IsEditedNode checks inside the walk already see the
        // type-specific edits.
        CollectEdits();

        // Edits apply to this statement's own text, and the result is normalized before
        // TransformFinal builds the output entries.
        string newdef = ApplyTextEdits(stmt, [.. changes]);
        return TransformFinal(stmt, NormalizeSqlText(newdef), alterTables, options);

        // Order matters inside the walk. Table and row-count edits come first. Per-node rewrites
        // follow, each checked through IsEditedNode against everything gathered so far. Names are
        // qualified near the end. The optional variable declarations come last, because they need
        // AdditionalVars filled by the earlier row-count and identity steps.
        void CollectEdits()
        {
            // ShouldReplaceNode limits the walk to node kinds that some later step handles; every
            // other node is left untouched by this pass.
            var nodes = stmt.GetAllChildrenRecursivelyOfType<AstNode>()
                .Where(x => ShouldReplaceNode(x, stmt, options)).ToArray();
            var tables = nodes.OfType<CreateTableStatement3>().ToArray();
            var selects = nodes.OfType<SelectStatement>().ToArray();
            // Starts empty and is filled only inside TransformCreateProcedureBody, which turns its
            // contents into one statement edit.
            List<Statement> declarations = [];

            foreach (var table in tables)
            {
                AddDistinctEdits(changes, TransformStatementCreateTable(table, nodes, context));
            }

            // ShouldReplaceNode admits a WrappedNode3 only when its set kind is RowCount and it
            // has a FormatOnlyOption, so these are the row-count set statements. Each one is
            // commented out, and its value is folded into the UPDATE, DELETE and SELECT statements
            // that follow it.
            var rowCounts = nodes.OfType<WrappedNode3>().ToArray();
            foreach (var rowCount in rowCounts)
            {
                AddDistinctEdits(changes, [CreateCommentEdit(rowCount.TextRange)]);
            }

            // Update and delete limits are merged in first; the select loop below then checks each
            // select against them through IsEditedNode.
            AddDistinctEdits(changes, TransformUpdateDeleteRowCount(nodes, rowCounts, context));

            foreach (var select in selects)
            {
                if (!IsEditedNode(changes, select))
                {
                    changes.AddRange(TransformSelectRowCount(select, rowCounts, context));
                }
            }

            // Inserts get identity and default-column emulation. The walked nodes are passed along
            // so that a table created in the same statement can supply its column definitions.
            foreach (var insertNode in nodes.OfType<InsertStatement>())
            {
                if (!IsEditedNode(changes, insertNode))
                {
                    changes.AddRange(TransformStatementInsert(nodes, insertNode, context, options));
                }
            }

            var dataTypes = nodes.OfType<DataTypeReference>();
            // Names taken from the left side of the arguments of execute statements that
            // IsTempTableDeclaration accepts. MapDataType leaves NChar, NVarChar and NText types
            // unmapped when their declared name is in this set.
            var executedNames = nodes.Where(x => IsTempTableDeclaration(x))
                .OfType<ExecuteAsStatement>()
                .SelectMany(x => x.Arguments)
                .Select(x => x.Left)
                .OfType<INameNode>()
                .Select(x => x.FullName2)
                .Distinct()
                .ToHashSet();

            foreach (var dataType in dataTypes)
            {
                // Types inside the range of a temp table that was not rewritten keep their
                // original text. A user-defined type never counts as inside such a range here, so
                // a user-defined column with an identity frame can still be replaced by
                // TransformDataType.
                var inNonDistributedTemp = dataType.GetDataType() != DataType.UserDefined &&
                                           IsNonDistributedTempRange(context.NonDistributedTempTables, dataType.TextRange);
                if (!IsEditedNode(changes, dataType) && !inNonDistributedTemp)
                {
                    changes.AddRange(TransformDataType(dataType, executedNames, options));
                }
            }

            var calls = nodes.OfType<QueryOptionsNode>().ToArray();
            // Inside a procedure, schema-less calls to two known functions with a matching
            // argument are replaced by the quoted procedure schema or the quoted procedure name.
            if (stmt is CreateProcedureStatement procedure)
            {
                AddDistinctEdits(changes, TransformObjectNameCalls(calls, procedure.ProcedureName));
            }

            // Each schema-less call named by the first AffectedByMemoryOptimized entry is replaced
            // by a modulo expression; Distinct keeps the same node from being rewritten twice.
            foreach (var call in calls
                         .Where(x => !x.Name.HasSchema() && x.Name.GetObjectName4().Equals(StringResolver.GetString(-322443445), StringComparison.OrdinalIgnoreCase))
                         .Distinct())
            {
                if (!IsEditedNode(changes, call))
                {
                    changes.AddRange(ReplaceFunctionWithModulo(call));
                }
            }

            foreach (var call in DistinctColumns(calls))
            {
                if (!IsEditedNode(changes, call))
                {
                    changes.AddRange(BuildDefaultNameEdit(call));
                }
            }

            // Only the database part's own range is commented out, and only when that part has no
            // edit yet; the rest of the reference stays as written.
            foreach (var reference in nodes.OfType<NamedObjectReference>().Where(x => x != null && x.Database != null))
            {
                if (!IsEditedNode(changes, reference.Database))
                {
                    changes.Add(CreateCommentEdit(reference.Database.TextRange));
                }
            }

            // A rename is replaced by a procedure call unless an earlier edit already covers it.
            foreach (var rename in nodes.OfType<RenameStatement2>())
            {
                if (!IsEditedNode(changes, rename))
                {
                    changes.AddRange(TransformStatementRename(rename));
                }
            }

            foreach (var blockNode in nodes.OfType<StatementAndBlockNode>())
            {
                AddDistinctEdits(changes, GetOptionalClauseEdit(blockNode));
            }

            // BuildTableNameEdits receives the edits gathered so far, so it can work around ranges
            // that are already changed.
            AddDistinctEdits(changes, BuildTableNameEdits(stmt, changes));

            // Whole unsupported statements are commented out after the per-node rewrites; they go
            // in through AddDistinctEdits like the other bulk additions.
            var unsupported = nodes.Where(IsUnsupportedStatement);
            AddDistinctEdits(changes, unsupported.Select(x => CreateCommentEdit(x.TextRange)));

            // ShouldReplaceNode admits any SqlExpression with an Inner part, and each of these
            // gets token-prefix edits for that inner part.
            var defaults = nodes.OfType<SqlExpression>().Where(x => x != null && x.Inner != null);
            AddDistinctEdits(changes, defaults.SelectMany(x => CreateTokenPrefixEdit(x.Inner)));

            // The table definition keeps its own name. In every other statement, names found in
            // RedirectionMap (keyed by effective name) are replaced with their target, passed
            // through GetSchemaMappedName when that hook is set. BuildCollationView adds these
            // entries, so a collation view only redirects statements transformed after its table.
            if (stmt is not CreateTableStatement3)
            {
                var redirections = options.RedirectionMap;
                if (redirections != null && !redirections.IsEmpty)
                {
                    foreach (var name in stmt.GetAllChildrenRecursivelyOfType<FullyQualifiedNameNode>()
                                 .Where(x => options.RedirectionMap.ContainsKey(GetEffectiveName(x)))
                                 .Distinct())
                    {
                        if (!IsEditedNode(changes, name))
                        {
                            var target = options.GetSchemaMappedName != null
                                ? options.GetSchemaMappedName(options.RedirectionMap[GetEffectiveName(name)])
                                : options.RedirectionMap[GetEffectiveName(name)];
                            changes.Add(CreateReplaceEdit(name.TextRange, target.AsString));
                        }
                    }
                }
            }

            // Runs after every replacement has been recorded, so it sees which names are already
            // edited.
            QualifyUnresolvedNames(nodes, changes);

            // With InsertNewStatements set, every name collected in context.AdditionalVars so far
            // is declared through one statement edit, together with any gathered declarations.
            if (options.InsertNewStatements)
            {
                changes.AddRange(TransformCreateProcedureBody(context.AdditionalVars, stmt, declarations));
            }
        }
    }

    /// <summary>
    /// Appends each cached name to newContent as an Int variable declaration with no initial value.
    /// Returns no edit when the combined list is empty. Because the set lives in the context, a
    /// shared context makes a later statement also declare the names that earlier statements added.
    /// </summary>
    private (string, TextRange)[] TransformCreateProcedureBody(
        HashSet<string> cachedParamNames,
        Statement stmt, List<Statement> newContent)
    {
        if (!cachedParamNames.IsNullOrEmpty())
        {
            newContent.AddRange(cachedParamNames.Select(x => CreateVariableDeclaration(x, DataTypeReference.Create(DataType.Int), null)));
        }

        if (newContent.Count <= 0)
        {
            return [];
        }

        return BuildStatementEdit(stmt, [.. newContent], true, false);
    }

    /// <summary>
    /// Builds the edits for one table definition; the column definition nodes are read through each
    /// item's DefaultValue. For a temp table (name starting with '#'), CanRewriteSequence decides
    /// whether it gets the same nullability, constraint and identity handling as a permanent table.
    /// A temp table that is not rewritten is recorded in context, so later type mapping leaves its
    /// range alone.
    /// </summary>
    private IEnumerable<(string, TextRange)> TransformStatementCreateTable(CreateTableStatement3 table,
        AstNode[] nodes, TransformationContext context)
    {
        List<(string, TextRange)> edits = [];

        var isTemp = table.TableName.GetObjectName4().StartsWith('#');
        var columns = table.Columns
            .Where(x => x.GetItemType() == TableItemType.ColumnDefinition)
            .Select(x => x.DefaultValue)
            .ToArray();
        // True when any column has an Extra frame, the part that AddNullabilityEdit and
        // TransformDataType test with IsNonDefaultIdentity.
        var hasExtra = columns.Any(x => x.Extra != null);
        var canRewrite = false;

        if (isTemp)
        {
            canRewrite = CanRewriteSequence(nodes, table.TableName.ObjectIdentifier, hasExtra, context);
        }

        // Identity keyword, check constraint and computed-expression edits apply to every column;
        // nullability and column constraint edits apply only to permanent tables or to temp tables
        // that can be rewritten.
        foreach (var column in columns)
        {
            AddIdentityKeywordEdit(column);
            ReviewColumnDefinition(column);
            AddCheckEdit(column);
            edits.AddRange(CreateTokenPrefixEdit(column.ComputedExpression));
            if (!isTemp || canRewrite)
            {
                AddNullabilityEdit(column);
                AddColumnConstraintEdits(column);
            }
        }

        // Table-level index items are always commented out, whether the table is temp or not.
        foreach (var index in table.Columns.Where(x => x.GetItemType() == TableItemType.Index))
        {
            edits.Add(CreateCommentEdit(index.TextRange));
        }

        // Example: '#t' with canRewrite false is recorded as non-distributed and gets neither
        // TransformIdentityOption nor constraint removal. '#t' with canRewrite true is handled
        // like a permanent table and also gets the identity option edit. 'dbo.t' never calls
        // CanRewriteSequence.
        var rewriteTemp = isTemp && canRewrite;
        if (isTemp && !rewriteTemp)
        {
            context.NonDistributedTempTables.Add((table.TableName.FullName2, table.TextRange));
        }

        // Only rewritten temp tables get TransformIdentityOption; for a permanent table,
        // AddTableTerminator comments the identity option out instead.
        if (rewriteTemp)
        {
            edits.AddRange(TransformIdentityOption(table));
        }

        AddIndexEdits(rewriteTemp);
        AddTableTerminator();

        // Present only for a table defined from a query; that query's select list gets the
        // DateTime2 casts.
        var selectColumns = table.Options?.SelectClause?.Body?.Query?.SelectClause;
        if (selectColumns != null)
        {
            AddDateTime2Edits(selectColumns);
        }

        return edits;

        // Comments out the table-level IdentityOption of permanent tables; temp tables are skipped
        // here, because the rewrite path replaces their option or the table is kept as written.
        void AddTableTerminator()
        {
            var identity = table.IdentityOption;
            if (identity == null)
            {
                return;
            }

            if (table.TableName.GetObjectName4().StartsWith('#'))
            {
                return;
            }

            edits.Add(CreateCommentEdit(identity.TextRange));
        }

        // Rewrites a column's Extra frame; a frame with no bounds and a false flag is left alone.
        // When IsNonDefaultIdentity rejects the frame, its text is replaced by a fixed resolver
        // string. When it accepts the frame, the frame is replaced by another fixed string if the
        // column states no nullability, and removed if NULL or NOT NULL is already written.
        void AddNullabilityEdit(ColumnDefinitionNode2 column)
        {
            var frame = column.Extra;
            if (frame == null)
            {
                return;
            }

            if (frame.LowerBound == null && frame.UpperBound == null && !frame.GetFlag())
            {
                return;
            }

            if (!IsNonDefaultIdentity(frame, out _, out _))
            {
                edits.Add(CreateReplaceEdit(frame.TextRange, StringResolver.GetString(-322443997)));
                return;
            }

            var nullability = column.GetNullability();
            var hasNullability = nullability is NullabilityType.NotNull or NullabilityType.Null;
            var replacement = !hasNullability ? StringResolver.GetString(-322479383) : string.Empty;
            edits.Add(CreateReplaceEdit(frame.TextRange, replacement));
        }

        // Comments out table-level Constraint items, despite the name; temp tables that are not
        // rewritten are skipped. The null check skips empty entries in the item list.
        void AddIndexEdits(bool rewrite)
        {
            if (table.TableName.GetObjectName4().StartsWith('#') && !rewrite)
            {
                return;
            }

            var constraints = table.Columns.Where(x => x != null && x.GetItemType() == TableItemType.Constraint);
            edits.AddRange(constraints.Select(x => CreateCommentEdit(x.TextRange)));
        }

        // Only the first check constraint on a column is commented out; any further check options
        // on that column stay.
        void AddCheckEdit(ColumnDefinitionNode2 column)
        {
            var check = column.Options.FirstOrDefault(x => x.GetConstraintType() == ColumnConstraintType.Check);
            if (check == null)
            {
                return;
            }

            edits.Add(CreateCommentEdit(check.TextRange));
        }

        // Searches the column's raw text for a keyword, ignoring case, and comments out ten
        // characters from the match. The index is relative to the column's start, so it is shifted
        // by the column offset: a column at offset 200 with a match at index 15 gives the range
        // 215 to 225. No edit is made when the index is not below the first column option's
        // offset.
        void AddIdentityKeywordEdit(ColumnDefinitionNode2 column)
        {
            var index = Lex.GetText(column.TextRange).IndexOf(StringResolver.GetString(-322680419), StringComparison.OrdinalIgnoreCase);
            if (index == -1)
            {
                return;
            }

            var firstConstraint = column.Options.FirstOrDefault();
            if (firstConstraint != null && index >= firstConstraint.TextRange.Offset - column.TextRange.Offset)
            {
                return;
            }

            var start = column.TextRange.Offset;
            edits.Add(CreateCommentEdit(new TextRange(start + index, start + index + 10)));
        }

        // A primary key option is replaced by a fixed string only when the column has no Extra
        // frame and no explicit nullability; otherwise it is removed. Default, foreign key and
        // unique options are commented out. Other option kinds are left as written.
        void AddColumnConstraintEdits(ColumnDefinitionNode2 column)
        {
            foreach (var constraint in column.Options)
            {
                switch (constraint.GetConstraintType())
                {
                    case ColumnConstraintType.PrimaryKey:
                        var addNotNull = column.Extra == null &&
                                         column.GetNullability() is not (NullabilityType.NotNull or NullabilityType.Null);
                        var replacement = addNotNull ? StringResolver.GetString(-322479383) : string.Empty;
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

        // Wraps each matching call or wrapped expression in a typed pair whose value is DateTime2
        // with precision 6. The pair is formatted, and the result replaces the original node's
        // text.
        void AddDateTime2Edits(NodeListNode select)
        {
            var calls = select.GetAllChildrenRecursivelyWhere(x =>
                    x is QueryOptionsNode call && UnsupportedDDLStatements.Contains(call.Name.GetObjectName4()) ||
                    x is WrappedExpressionNode wrapped && UnsupportedDDLStatements.Contains(wrapped.Inner9.Name))
                .OfType<TypedNodeBase>();

            foreach (var call in calls)
            {
                var cast = new TypedPairNode(TextRange.Empty)
                {
                    Key = call,
                    Value = DataTypeReference.Create(DataType.DateTime2, NumericLiteral.FromValue(6), null)
                };
                var output = new StringOutput();
                output.FormatExpression(cast);
                edits.Add(CreateReplaceEdit(call.TextRange, output.ToString()));
            }
        }
    }

    /// <summary>
    /// When the identity option lists items, the whole option is replaced by one fixed string.
    /// Otherwise the table's last character is replaced by an inserted string. That character is
    /// emitted again before the string when it matches one resolver string, or after it when it
    /// matches another; it does not appear in the output when it matches neither.
    /// </summary>
    private (string, TextRange)[] TransformIdentityOption(CreateTableStatement3 table)
    {
        var identity = table.IdentityOption;
        if (identity != null)
        {
            var items = identity.Items;
            if (items != null && items.Count > 0)
            {
                return [CreateReplaceEdit(table.IdentityOption.TextRange, StringResolver.GetString(-322571320))];
            }
        }

        var range = new TextRange(table.EndOffset - 1, table.EndOffset);
        var lastChar = Lex.GetText(range);
        var terminator = lastChar.EqualsSimple(StringResolver.GetString(-322463873)) ? StringResolver.GetString(-322463873) : string.Empty;
        var closing = lastChar.EqualsSimple(StringResolver.GetString(-322502800)) ? StringResolver.GetString(-322502800) : string.Empty;

        return [(closing + StringResolver.GetString(-322571294) + terminator, range)];
    }

    /// <summary>
    /// Emulates identity and default values for an INSERT. Column definitions come from a table
    /// created in the same statement when one is found. Otherwise, if the target is bound as a
    /// table and GetObjectSource is set, the table's source script is parsed and its first CREATE
    /// TABLE and its ALTER TABLE default constraints are used. Identity emulation is skipped for
    /// non-distributed temp tables and for names starting with a fixed prefix.
    /// </summary>
    private void AddIdentityAndDefaultEdits(OwnedList<TableItem>? columns, Statement stmt, TransformationContext context,
        TransformationOptions options, List<(string, TextRange)> edits)
    {
        var insert = stmt as InsertStatement;
        if (insert == null)
        {
            return;
        }

        BoundedRange? identity = null;
        (SimpleName, SqlExpression, int)[] defaults = [];

        if (columns != null && columns.Count > 0)
        {
            if (!context.NonDistributedTempTableNames.Contains(insert.TableName.FullName2) &&
                !insert.TableName.GetObjectName4().StartsWith(StringResolver.GetString(-322441981)))
            {
                identity = GetIdentitySpec(columns);
            }

            defaults = CollectColumnDefaults(columns, Array.Empty<(SimpleName, SqlExpression)>());
        }
        else
        {
            // Without a source hook or a table binding nothing can be looked up, so no identity or
            // default emulation happens.
            if (options.GetObjectSource == null || insert.TableName.Info?.Type != ContextType.Table)
            {
                return;
            }

            var source = options.GetObjectSource(GetEffectiveName(insert.TableName));
            if (!source.IsNullOrEmpty())
            {
                // The source is parsed with a separate lexer, and its syntax errors are not
                // checked; a script with no CREATE TABLE ends the emulation.
                var cu = Api.ParseScript(source, out _);
                // ALTER TABLE default constraints in the source are paired as (column name,
                // expression) and handed to CollectColumnDefaults together with the table's
                // columns.
                var alterDefaults = cu.Statements.OfType<AlterTableStatement3>()
                    .SelectMany(x => x.ConstraintItems)
                    .Where(x => x.GetTableItemType() == TableItemType.Constraint &&
                                x.Definition.GetConstraintType() == AlterTableConstraintType.Default)
                    .Select<ConstraintNode2, (SimpleName, SqlExpression)>(x => (x.Definition.ColumnRef, x.Definition.DefaultExpression))
                    .ToArray();
                var createTable = cu.Statements.OfType<CreateTableStatement3>().FirstOrDefault();
                if (createTable == null)
                {
                    return;
                }

                if (identity == null &&
                    !context.NonDistributedTempTableNames.Contains(insert.TableName.FullName2) &&
                    !insert.TableName.GetObjectName4().StartsWith(StringResolver.GetString(-322441981)))
                {
                    identity = GetIdentitySpec(createTable.Columns);
                }

                defaults = CollectColumnDefaults(createTable.Columns, alterDefaults);
            }
        }

        // Identity is emulated only when three things hold: a target column exists, the bounds are
        // not exactly 1 and 1, and the insert's column list does not already name that column.
        // Explicitly supplied identity values are therefore left alone.
        var addIdentity = identity?.Target != null &&
                          !(identity.LowerBound == 1 && identity.UpperBound == 1) &&
                          !insert.Columns.Any(c => c.GetObjectName4().Equals(identity?.Target.Name, StringComparison.OrdinalIgnoreCase));

        // A default is added only for a column the insert does not name; an insert without a
        // column list names nothing, so every default counts as unmatched.
        var unmatchedDefaults = defaults
            .Where(d => d.Item1 != null &&
                        !insert.Columns.Any(c => c.GetObjectName4().Equals(d.Item1.Name, StringComparison.OrdinalIgnoreCase)))
            .ToArray();

        if (!addIdentity && unmatchedDefaults.Length <= 0)
        {
            return;
        }

        if (addIdentity)
        {
            // The identity steps run in order. The column name is inserted into the column list,
            // and the seed variable name is recorded for later declaration. A seed assignment is
            // placed before the insert through a zero-width range at its start, and then the
            // per-row values are added.
            AddIdentityColumn(insert, identity!.Target, identity.Position, edits);
            context.AdditionalVars.Add(StringResolver.GetString(-322571459));
            var statements = BuildIdentitySeedStatements(insert.TableName,
                FullyQualifiedNameNode.CreateFromObject(identity.Target.Name),
                identity.LowerBound,
                identity.UpperBound);
            var script = new StringOutput().Script(statements).TrimEnd();
            edits.Add((script + StringResolver.GetString(-322508315) + Environment.NewLine,
                new TextRange(insert.StartOffset, insert.StartOffset)));
            AddIdentityValues(insert, identity, edits);
        }

        if (unmatchedDefaults.Length > 0)
        {
            AddDefaultValues(unmatchedDefaults, insert, context, edits);
        }
    }

    /// <summary>
    /// Inserts the identity column name into the insert's column list at its position. Example:
    /// with columns (a, b), position 1 puts the name before b; position 5 is past the end, so the
    /// name goes after b between fixed strings. An insert without a column list gets nothing here.
    /// </summary>
    private void AddIdentityColumn(InsertStatement insert, SimpleName column, int position, List<(string, TextRange)> edits)
    {
        if (insert.Columns.Count <= 0)
        {
            return;
        }

        var anchor = insert.Columns.ElementAt(Math.Min(position, insert.Columns.Count - 1));
        var output = new StringOutput();
        output.FormatExpression(new FullyQualifiedNameNode(new BracketedIdentifier2(column.Name, TextRange.Empty)));

        if (position <= insert.Columns.Count - 1)
        {
            edits.Add((output.ToString() + StringResolver.GetString(-322571478), new TextRange(anchor.StartOffset, anchor.StartOffset)));
            return;
        }

        edits.Add(($"{StringResolver.GetString(-322508515)}{output.ToString()}{StringResolver.GetString(-322508315)}{StringResolver.GetString(-322571439)}{StringResolver.GetString(-322508315)}",
            new TextRange(anchor.EndOffset, anchor.EndOffset)));
    }

    /// <summary>
    /// Each row's identity value is the seed variable plus or minus a multiple of the step, and the
    /// step is the identity's upper bound. For VALUES rows the multiple is the row number: a step
    /// of 5 over three rows gives seed + 5, seed + 10 and seed + 15, and a step of -2 gives seed -
    /// 2, seed - 4. A null upper bound adds nothing.
    /// </summary>
    private void AddIdentityValues(InsertStatement insert, BoundedRange identity, List<(string, TextRange)> edits)
    {
        var upper = identity.UpperBound;
        if (!upper.HasValue)
        {
            return;
        }

        var step = upper.GetValueOrDefault();
        var query = insert.Top?.SelectClause?.Body?.Query;

        // For INSERT ... SELECT, the multiplier is the expression built from CreateEmptySelect
        // times the absolute step, emitted together with the identity column name. Nothing is
        // added when the select item at that position already targets the identity column.
        if (query != null)
        {
            var valueExpression = new BinaryExpression2(TextRange.Empty)
            {
                Left = FullyQualifiedNameNode.CreateFromObject(StringResolver.GetString(-322571459))
            };
            var increment = new BinaryExpression2(TextRange.Empty)
            {
                Left = DelegatingExpression.Wrap(CreateEmptySelect()),
                Right = NumericLiteral.FromValue(Math.Abs(step))
            };
            increment.SetOperatorType(OperatorType.Multiplication);
            valueExpression.Right = increment;
            valueExpression.SetOperatorType(step < 0 ? OperatorType.Subtraction : OperatorType.Addition);

            var output = new StringOutput();
            output.FormatExpression(valueExpression);

            var anchor = query.SelectClause.Nodes.ElementAt(Math.Min(identity.Position, query.SelectClause.Nodes.Count - 1));
            var target = anchor.Target;
            if (target == null || !target.FullName2.Equals(identity.Target.FullName2))
            {
                if (identity.Position <= query.SelectClause.Nodes.Count - 1)
                {
                    edits.Add(($"{output.ToString()}{StringResolver.GetString(-322571399)}{identity.Target.Name}{StringResolver.GetString(-322571411)}{StringResolver.GetString(-322571439)}{StringResolver.GetString(-322502845)}",
                        new TextRange(anchor.StartOffset, anchor.StartOffset)));
                    return;
                }

                edits.Add(($"{StringResolver.GetString(-322508515)}{output.ToString()}{StringResolver.GetString(-322571399)}{identity.Target.Name}{StringResolver.GetString(-322571411)}{StringResolver.GetString(-322571439)}{StringResolver.GetString(-322508315)}",
                    new TextRange(anchor.EndOffset, anchor.EndOffset)));
            }
        }
        else if (insert.Values?.Count > 0)
        {
            // Rows are numbered from 1, so the first row lands exactly one step past the seed
            // value.
            long row = 1L;
            foreach (var values in insert.Values)
            {
                var valueExpression = new BinaryExpression2(TextRange.Empty)
                {
                    Left = FullyQualifiedNameNode.CreateFromObject(StringResolver.GetString(-322571459))
                };
                valueExpression.Right = NumericLiteral.FromValue(row++ * Math.Abs(step));
                valueExpression.SetOperatorType(step < 0 ? OperatorType.Subtraction : OperatorType.Addition);

                var output = new StringOutput();
                output.FormatExpression(valueExpression);

                var anchor = values.Entries.ElementAt(Math.Min(identity.Position, values.Entries.Count - 1));
                if (identity.Position <= values.Entries.Count - 1)
                {
                    edits.Add((output.ToString() + StringResolver.GetString(-322571478), new TextRange(anchor.StartOffset, anchor.StartOffset)));
                }
                else
                {
                    edits.Add(($"{StringResolver.GetString(-322508515)}{output.ToString()}{StringResolver.GetString(-322508315)}{StringResolver.GetString(-322571439)}{StringResolver.GetString(-322508315)}",
                        new TextRange(anchor.EndOffset, anchor.EndOffset)));
                }
            }
        }
    }

    /// <summary>
    /// Inserts each missing default into the column list and into the value source. The anchoring
    /// rule is the same as for the identity column: before the item at the default's position, or
    /// after the last item when the position is past the end. Each default expression is detached
    /// from its parent before it is formatted.
    /// </summary>
    private void AddDefaultValues((SimpleName, SqlExpression, int)[] defaults, InsertStatement insert,
        TransformationContext context, List<(string, TextRange)> edits)
    {
        List<(string, TextRange)> pending = [];

        foreach (var (column, value, position) in defaults)
        {
            if (column == null || value == null)
            {
                continue;
            }

            value.ParentNode = null;

            if (insert.Columns.Count > 0)
            {
                var anchor = insert.Columns.ElementAt(Math.Min(position, insert.Columns.Count - 1));
                var output = new StringOutput();
                output.FormatExpression(new FullyQualifiedNameNode(new BracketedIdentifier2(column.Name, TextRange.Empty)));
                if (position <= insert.Columns.Count - 1)
                {
                    pending.Add((output.ToString() + StringResolver.GetString(-322571478), new TextRange(anchor.StartOffset, anchor.StartOffset)));
                }
                else
                {
                    pending.Add(($"{StringResolver.GetString(-322508515)}{output.ToString()}{StringResolver.GetString(-322508315)}{StringResolver.GetString(-322571439)}{StringResolver.GetString(-322508315)}",
                        new TextRange(anchor.EndOffset, anchor.EndOffset)));
                }
            }

            // For INSERT ... SELECT, the default expression is added to the select list with the
            // column name, unless the item at that position already targets that column. For
            // VALUES, it is added to every row.
            var query = insert.Top?.SelectClause?.Body?.Query;
            if (query != null)
            {
                var output = new StringOutput();
                output.FormatExpression(value);
                var anchor = query.SelectClause.Nodes.ElementAt(Math.Min(position, query.SelectClause.Nodes.Count - 1));
                var target = anchor.Target;
                if (target == null || !target.Equals(column))
                {
                    if (position <= query.SelectClause.Nodes.Count - 1)
                    {
                        pending.Add(($"{output.ToString()}{StringResolver.GetString(-322571399)}{column.Name}{StringResolver.GetString(-322571411)}{StringResolver.GetString(-322571439)}{StringResolver.GetString(-322502845)}",
                            new TextRange(anchor.StartOffset, anchor.StartOffset)));
                    }
                    else
                    {
                        pending.Add(($"{StringResolver.GetString(-322508515)}{output.ToString()}{StringResolver.GetString(-322571399)}{column.Name}{StringResolver.GetString(-322571411)}{StringResolver.GetString(-322571439)}{StringResolver.GetString(-322508315)}",
                            new TextRange(anchor.EndOffset, anchor.EndOffset)));
                    }
                }
            }
            else if (insert.Values != null && insert.Values.Count > 0)
            {
                foreach (var values in insert.Values)
                {
                    value.ParentNode = null;
                    var output = new StringOutput();
                    output.FormatExpression(value);
                    var anchor = values.Entries.ElementAt(Math.Min(position, values.Entries.Count - 1));
                    if (position <= values.Entries.Count - 1)
                    {
                        pending.Add((output.ToString() + StringResolver.GetString(-322571478), new TextRange(anchor.StartOffset, anchor.StartOffset)));
                    }
                    else
                    {
                        pending.Add(($"{StringResolver.GetString(-322508515)}{output.ToString()}{StringResolver.GetString(-322508315)}{StringResolver.GetString(-322571439)}{StringResolver.GetString(-322508315)}",
                            new TextRange(anchor.EndOffset, anchor.EndOffset)));
                    }
                }
            }
        }

        // Edits that share a range are merged by concatenating their text in the order they were
        // made. Example: two defaults both past the end of a two-column list anchor at the end of
        // the second column, so both names join into one insertion there.
        var merged = pending
            .GroupBy(x => x.Item2)
            .Select(g => (string.Concat(g.Select(x => x.Item1)), g.Key))
            .ToArray();
        edits.AddRange(merged);
    }

    /// <summary>
    /// Builds one select that assigns to the seed variable the function held in coalesce, applied
    /// to two arguments: an aggregate over the identity column, and the lower bound minus the upper
    /// bound. Which of two aggregate names is used depends on whether the step is negative.
    /// Example: bounds 100 and 10 give a fallback of 90, and the first row's added step of 10
    /// brings it back to 100.
    /// </summary>
    private static Statement[] BuildIdentitySeedStatements(FullyQualifiedNameNode table, FullyQualifiedNameNode column,
        long? lowerBound, long? upperBound)
    {
        var coalesce = new QueryOptionsNode(TextRange.Empty)
        {
            Name = new FullyQualifiedNameNode(new SimpleName(StringResolver.GetString(-322561641), TextRange.Empty))
        };

        var aggregateName = upperBound < 0L ? StringResolver.GetString(-322440597) : StringResolver.GetString(-322566353);
        var aggregate = new QueryOptionsNode(TextRange.Empty)
        {
            Name = new FullyQualifiedNameNode(new SimpleName(aggregateName, TextRange.Empty))
        };
        aggregate.Options.Add(new WrappedNode6(TextRange.Empty) { Operand = column });

        coalesce.Options.AddRange(
        [
            new WrappedNode6(TextRange.Empty) { Operand = aggregate },
            new WrappedNode6(TextRange.Empty) { Operand = SimpleName.Create($"{lowerBound - upperBound}") }
        ]);

        var source = new TableSourceNode(TextRange.Empty)
        {
            TableReference = new NamedObjectReference(TextRange.Empty) { Name = table }
        };
        source.SetSourceType(TableSourceType.TableNameAlias);

        var sources = new TableSourceList(TextRange.Empty);
        sources.TableSources.Add(source);

        var select = CreateSelectAssignment(coalesce, StringResolver.GetString(-322571459), sources);
        return [select];
    }

    private IEnumerable<(string, TextRange)> TransformStatementInsert(AstNode[] nodes, InsertStatement insert,
        TransformationContext context, TransformationOptions options)
    {
        List<(string, TextRange)> edits = [];
        AddInsertEdits(nodes, insert, context, options, edits);
        return edits;
    }

    /// <summary>
    /// The matching table is searched only among the given nodes, compared by effective name; the
    /// call for a top-level insert passes an empty array and so relies on GetObjectSource.
    /// </summary>
    private void AddInsertEdits(AstNode[] nodes, InsertStatement insert, TransformationContext context,
        TransformationOptions options, List<(string, TextRange)> edits)
    {
        if (insert == null)
        {
            return;
        }

        var columns = nodes.OfType<CreateTableStatement3>()
            .FirstOrDefault(x => GetEffectiveName(x.TableName).Equals(GetEffectiveName(insert.TableName)))?.Columns;
        AddIdentityAndDefaultEdits(columns, insert, context, options, edits);
    }

    /// <summary>
    /// Rewrites schema-less calls that take a single argument, when that argument is a wrapped
    /// expression with a given name. One function name is replaced by the procedure's schema in
    /// quotes, falling back to a fixed schema when the procedure name has none. The other is
    /// replaced by the procedure's object name in quotes; all other calls are left alone.
    /// </summary>
    private IEnumerable<(string, TextRange)> TransformObjectNameCalls(QueryOptionsNode[] calls, FullyQualifiedNameNode procedureName)
    {
        List<(string, TextRange)> edits = [];
        var schema = procedureName.GetSchemaName4().IsNullOrEmpty()
            ? StringResolver.GetString(-322566374)
            : procedureName.GetSchemaName4();

        foreach (var call in calls)
        {
            if (call.Name.HasSchema())
            {
                continue;
            }

            var arguments = call.Options;
            if (arguments == null || arguments.Count != 1)
            {
                continue;
            }

            if (arguments[0]?.Operand is not WrappedExpressionNode argument ||
                !argument.Inner9.Name.EqualsSimple(StringResolver.GetString(-322548890)))
            {
                continue;
            }

            var name = call.Name.GetObjectName4();
            if (name.EqualsSimple(StringResolver.GetString(-322548927)))
            {
                edits.Add(CreateReplaceEdit(call.TextRange, StringResolver.GetString(-322503847) + schema + StringResolver.GetString(-322503847)));
            }
            else if (name.EqualsSimple(StringResolver.GetString(-322444214)))
            {
                edits.Add(CreateReplaceEdit(call.TextRange, StringResolver.GetString(-322503847) + procedureName.GetObjectName4() + StringResolver.GetString(-322503847)));
            }
        }

        return edits;
    }

    /// <summary>
    /// A non-table statement yields one entry, named by its declared name if it has one. A table
    /// yields its definition, followed by every batch ALTER TABLE of that table that carries a
    /// primary, foreign or unique key constraint, and then possibly a second entry for its
    /// collation view.
    /// </summary>
    private IReadOnlyList<TranslatedStatement> TransformFinal(Statement stmt, string definition,
        AlterTableStatement3[] alterTables, TransformationOptions options)
    {
        var declaration = stmt as IObjectDeclaration;
        var name = declaration?.DeclaredName.FullName2;
        var objectType = declaration?.ObjectType;

        if (stmt is not CreateTableStatement3 table)
        {
            return [TranslatedStatement.Build(name, objectType, definition)];
        }

        List<TranslatedStatement> result = [];
        List<AlterTableStatement3> constraints = [];
        var builder = new StringBuilder();
        builder.AppendLine(definition);

        constraints.AddRange(alterTables.Where(x => x.ConstraintItems.Any(c =>
            c.GetTableItemType() == TableItemType.Constraint &&
            c.Definition.GetConstraintType() is AlterTableConstraintType.PrimaryKey
                or AlterTableConstraintType.ForeignKey
                or AlterTableConstraintType.Unique) && GetEffectiveName(x.TableName).Equals(GetEffectiveName(table.TableName))));

        if (constraints.Count > 0)
        {
            // A separator line precedes the first appended ALTER script; AppendStatementLines puts
            // the same separator between scripts but not after the last one.
            builder.AppendLine(StringResolver.GetString(-322481757));
            AppendStatementLines(constraints, builder);
        }

        result.Add(TranslatedStatement.Build(name, objectType, builder.ToString()));

        var collationView = BuildCollationView(table, options);
        if (collationView != null)
        {
            result.Add(collationView);
        }

        return result;
    }

    /// <summary>
    /// Each statement is scripted, its trailing spaces, line breaks and semicolons are removed, and
    /// a fixed terminator is appended, so every script ends the same way whatever the formatter
    /// produced.
    /// </summary>
    internal void AppendStatementLines(List<AlterTableStatement3> statements, StringBuilder builder)
    {
        for (int i = 0; i < statements.Count; i++)
        {
            var script = new Parser.TSQL.SqlServer.StringOutput().Script(statements[i]).TrimEnd(' ', '\n', '\r', ';');
            builder.AppendLine($"{script}{StringResolver.GetString(-322571422)}");
            if (i < statements.Count - 1)
            {
                builder.AppendLine(StringResolver.GetString(-322481757));
            }
        }
    }

    /// <summary>
    /// Creates a view that selects every column of the table plus, for each collated column, its
    /// Collation expression under the column's name. It also registers the table name mapped to the
    /// view name in RedirectionMap. A table without collated columns has any existing entry for its
    /// name removed instead, so later statements are not redirected.
    /// </summary>
    private TranslatedStatement? BuildCollationView(CreateTableStatement3 table, TransformationOptions options)
    {
        var collatedColumns = table.Columns
            .Where(x => x != null && x.GetItemType() == TableItemType.ColumnDefinition && x.DefaultValue?.Collation != null)
            .Select(x => x.DefaultValue);

        if (!collatedColumns.Any())
        {
            options.RedirectionMap.TryRemove(table.TableName.FullName2, out _);
            return null;
        }

        // The view name is the table's schema with the table's object name between two fixed
        // strings, and GetSchemaMappedName applies only when a schema or table mapping rule is
        // set. The returned entry carries the unmapped name, while the view text uses the mapped
        // one.
        var viewName = new FullyQualifiedName(table.TableName.GetSchemaName4(),
            StringResolver.GetString(-322571633) + table.TableName.ObjectIdentifier.Name + StringResolver.GetString(-322571641));
        var mappedName = options.GetSchemaMappedName != null &&
                         (!string.IsNullOrEmpty(options.MappingRules?.SchemaMapping) || !string.IsNullOrEmpty(options.MappingRules?.TableMapping))
            ? options.GetSchemaMappedName(viewName)
            : viewName;
        options.RedirectionMap.TryAdd(table.TableName.FullName2, mappedName);

        var sources = new TableSourceList(TextRange.Empty);
        var source = new TableSourceNode(TextRange.Empty)
        {
            TableReference = new NamedObjectReference(TextRange.Empty) { Name = table.TableName }
        };
        source.SetSourceType(TableSourceType.TableNameAlias);
        sources.TableSources.Add(source);

        var selectList = new NodeListNode(TextRange.Empty);
        var allColumns = new AssignmentNode2(TextRange.Empty);
        allColumns.SetColumnKind(ColumnExpressionType.Standard);
        allColumns.Value = new FullyQualifiedNameNode(new SimpleName(StringResolver.GetString(-322505900), TextRange.Empty));
        selectList.Nodes.Add(allColumns);

        foreach (var column in collatedColumns)
        {
            var item = new AssignmentNode2(TextRange.Empty);
            item.SetColumnKind(ColumnExpressionType.Standard);
            item.Value = column.Collation;
            item.Target = column.Name;
            selectList.Nodes.Add(item);
        }

        var query = new QuerySpecification(TextRange.Empty) { GroupByClause = sources, SelectClause = selectList };
        var select = new SelectStatement(TextRange.Empty)
        {
            SelectClause = new QueryExpressionNode(TextRange.Empty)
            {
                Body = new QueryExpression2(TextRange.Empty) { Query = query }
            }
        };
        var view = new CreateViewStatement3(TextRange.Empty)
        {
            Name = new FullyQualifiedNameNode(new SimpleName(mappedName.AsString, TextRange.Empty)),
            Select = select
        };

        // The built view is scripted and parsed again with its own lexer, so its nodes carry real
        // text ranges that edits can target; an empty parse result drops the view.
        var cu = Api.ParseScript(new StringOutput().Script(view), out var lex);
        if (cu.Statements.IsNullOrEmpty())
        {
            return null;
        }

        var parsedView = cu.Statements.Cast<Statement>().First() as CreateViewStatement3;
        // The reparsed table reference is marked as resolved to the table, because the new tree
        // was never bound by the caller's binder.
        parsedView!.Select.SelectClause.Body.Query.GroupByClause.TableSources.First().TableReference.Name
            .AssignInfo(new ContextInfo(table.TableName.FullName2, ResolvedKind.Resolved, ContextType.Table, null));

        var transformer = new RefactorToFabricWarehouse(lex);
        // The view is transformed with a binder from ResolveSpecificBinder for the table's scope
        // and with an empty RedirectionMap, so the view's own reference to the table is not
        // redirected to the view itself. The null context gives it a fresh context.
        var viewOptions = options with
        {
            Binder = ResolveSpecificBinder(options.Binder, table.Scope),
            RedirectionMap = new ConcurrentDictionary<FullyQualifiedName, FullyQualifiedName>()
        };
        var translated = transformer.TransformStatement(parsedView, [], viewOptions, null).FirstOrDefault();

        return TranslatedStatement.Build(viewName, MetadataObjectType.View, translated?.Ddl ?? string.Empty);
    }

    /// <summary>
    /// A type under a column whose Extra frame IsNonDefaultIdentity rejects is replaced by a fixed
    /// string. User-defined types are otherwise kept. All other types are mapped and replaced with
    /// the printed result, or kept when no mapping applies.
    /// </summary>
    private IEnumerable<(string, TextRange)> TransformDataType(DataTypeReference type,
        HashSet<FullyQualifiedName> executedNames, TransformationOptions options)
    {
        if (type.ParentNode is ColumnDefinitionNode2 column)
        {
            var frame = column.Extra;
            if (frame != null && !IsNonDefaultIdentity(frame, out _, out _))
            {
                return [CreateReplaceEdit(type.TextRange, StringResolver.GetString(-322534869))];
            }
        }

        if (type.GetDataType() == DataType.UserDefined)
        {
            return [];
        }

        var mapped = MapDataType(type, type.ParentNode, executedNames, options.GetTypeMapper());
        if (mapped == null)
        {
            return [];
        }

        var output = new StringOutput();
        output.PrintTypeArguments(mapped);
        return [CreateReplaceEdit(type.TextRange, output.ToString())];
    }

    /// <summary>
    /// The declared name comes from an OptionFlagsNode target or a DeclaredTypeNode identifier, and
    /// NChar, NVarChar and NText types are skipped when that name is in executedNames. The options'
    /// type mapper is tried first; only a null result falls back to DataTypeNormalizer2, and a null
    /// from that means no change.
    /// </summary>
    private DataTypeReference? MapDataType(DataTypeReference type, AstNode parent,
        HashSet<FullyQualifiedName> executedNames, DataTypeMapper? mapper)
    {
        SimpleName? name = parent switch
        {
            OptionFlagsNode flags => flags.Target,
            DeclaredTypeNode declared => declared.Identifier,
            _ => null
        };

        var skip = type == null ||
                   name != null &&
                   type.GetDataType() is DataType.NChar or DataType.NVarchar or DataType.NText &&
                   executedNames.Contains(name.FullName2);
        if (skip)
        {
            return null;
        }

        var mapped = mapper?.MapType(type, null);
        if (mapped != null)
        {
            return DataTypeReference.Create(mapped.GetDataType(), mapped.FirstChild, mapped.SecondChild);
        }

        return DataTypeNormalizer2.Normalize(type);
    }

    /// <summary>
    /// Option clauses are reduced first. The select is then limited only when a row-count statement
    /// precedes it, found by the select's start offset. An existing TOP expression is capped;
    /// without one, the query's FromClause node goes to TransformRowLimit.
    /// </summary>
    private IEnumerable<(string, TextRange)> TransformSelectRowCount(SelectStatement select, WrappedNode3[] rowCounts,
        TransformationContext context)
    {
        List<(string, TextRange)> edits = [];
        if (select.QueryOption != null)
        {
            edits.AddRange(TransformOptionClause(select.QueryOption));
        }

        if (rowCounts == null || rowCounts.Length <= 0)
        {
            return edits;
        }

        var rowCount = GetPrecedingDefault(rowCounts, select.StartOffset);
        if (rowCount == null)
        {
            return [];
        }

        var top = select.SelectClause?.Body?.Query?.FromClause?.Condition;
        if (top != null)
        {
            edits.AddRange(TransformTopClause(select, top, rowCount, context.AdditionalVars));
        }
        else
        {
            edits.AddRange(TransformRowLimit(select, select.SelectClause?.Body?.Query?.FromClause, rowCount, context.AdditionalVars));
        }

        return edits;
    }

    /// <summary>
    /// Each UPDATE and DELETE among the walked nodes is limited by the row-count statement
    /// preceding it; nothing is produced when the batch has no row-count statements.
    /// </summary>
    private IEnumerable<(string, TextRange)> TransformUpdateDeleteRowCount(AstNode[] nodes, WrappedNode3[] rowCounts,
        TransformationContext context)
    {
        if (rowCounts == null || rowCounts.Length <= 0)
        {
            return [];
        }

        List<(string, TextRange)> edits = [];
        foreach (var update in nodes.OfType<UpdateStatement2>().ToArray())
        {
            edits.AddRange(TransformUpdateRowCount(update, rowCounts, context.AdditionalVars));
        }

        foreach (var delete in nodes.OfType<DeleteStatement>().ToArray())
        {
            edits.AddRange(TransformDeleteRowCount(delete, rowCounts, context.AdditionalVars));
        }

        return edits;
    }

    /// <summary>
    /// The update's With node is the condition the limit is folded into.
    /// </summary>
    private IEnumerable<(string, TextRange)> TransformUpdateRowCount(UpdateStatement2 update, WrappedNode3[] rowCounts,
        HashSet<string> vars)
    {
        List<(string, TextRange)> edits = [];
        if (rowCounts == null || rowCounts.Length <= 0)
        {
            return [];
        }

        var rowCount = GetPrecedingDefault(rowCounts, update.StartOffset);
        if (rowCount == null)
        {
            return [];
        }

        edits.AddRange(TransformRowLimit(update, update.With, rowCount, vars));
        return edits;
    }

    /// <summary>
    /// The delete's WithClause is the condition the limit is folded into.
    /// </summary>
    private IEnumerable<(string, TextRange)> TransformDeleteRowCount(DeleteStatement delete, WrappedNode3[] rowCounts,
        HashSet<string> vars)
    {
        List<(string, TextRange)> edits = [];
        if (rowCounts == null || rowCounts.Length <= 0)
        {
            return [];
        }

        var rowCount = GetPrecedingDefault(rowCounts, delete.StartOffset);
        if (rowCount == null)
        {
            return [];
        }

        edits.AddRange(TransformRowLimit(delete, delete.WithClause, rowCount, vars));
        return edits;
    }

    /// <summary>
    /// The row-count value and the TOP expression are unwrapped from parentheses and compared by
    /// BuildRowLimit. Any needed variable assignment goes before the statement, and the TOP
    /// expression is replaced by the resulting limit.
    /// </summary>
    private IEnumerable<(string, TextRange)> TransformTopClause(Statement stmt, SqlExpression top, SqlExpression rowCount,
        HashSet<string> vars)
    {
        List<(string, TextRange)> edits = [];
        var limit = UnwrapParentheses(rowCount);
        var current = UnwrapParentheses(top);
        var (declaration, expression) = BuildRowLimit(limit, current, vars);

        if (declaration != null)
        {
            var script = new StringOutput().Script(declaration);
            edits.Add((script + Environment.NewLine, new TextRange(stmt.StartOffset, stmt.StartOffset)));
        }

        if (expression == null)
        {
            return edits;
        }

        var output = new StringOutput();
        output.FormatExpression(expression);
        edits.Add(CreateReplaceEdit(top.TextRange, output.ToString()));
        return edits;
    }

    /// <summary>
    /// Folds the limit into the given condition node. The parenthesized limit expression, prefixed
    /// by a fixed string, replaces the node's whole range; when the node is absent, it is inserted
    /// six characters after the statement start.
    /// </summary>
    private IEnumerable<(string, TextRange)> TransformRowLimit(Statement stmt, ToggleOptionNode? where, SqlExpression rowCount,
        HashSet<string> vars)
    {
        List<(string, TextRange)> edits = [];
        var limit = UnwrapParentheses(rowCount);
        var condition = UnwrapParentheses(where?.Condition);
        var (declaration, expression) = BuildRowLimit(limit, condition, vars);

        if (declaration != null)
        {
            var script = new StringOutput().Script(declaration);
            edits.Add((script + Environment.NewLine, new TextRange(stmt.StartOffset, stmt.StartOffset)));
        }

        if (expression != null)
        {
            var position = stmt.StartOffset + 6;
            var range = where?.TextRange ?? new TextRange(position, position);
            var output = new StringOutput();
            output.FormatExpression(WrapInParentheses(expression));
            edits.Add(($"{StringResolver.GetString(-322571593)}{output}", range));
        }

        return edits;
    }

    /// <summary>
    /// Decides how a row-count value limits a statement. When the limit and the current value are
    /// both integer literals, nothing changes if current is at most the limit (TOP 10 under 50
    /// stays), and otherwise the limit replaces it (TOP 100 under 50 becomes 50). With no current
    /// value, a literal limit is used directly; a literal limit of 0 means no limit and changes
    /// nothing. Anything non-literal, including a literal too large
    /// for int, goes through a variable assigned BuildRowLimitCase's result.
    /// </summary>
    private (Statement?, SqlExpression?) BuildRowLimit(SqlExpression limit, SqlExpression? current, HashSet<string> vars)
    {
        var useVariable = false;
        var currentValue = 0;
        var limitValue = 0;
        var limitIsNumber = limit is NumericLiteral limitLiteral && int.TryParse(limitLiteral.GetName(), out limitValue);
        var currentIsNumber = current is NumericLiteral currentLiteral && int.TryParse(currentLiteral.GetName(), out currentValue);

        if (!limitIsNumber || current != null && !currentIsNumber)
        {
            useVariable = true;
        }

        if (!useVariable && (limitValue == 0 || current != null && currentValue <= limitValue))
        {
            return (null, null);
        }

        if (useVariable)
        {
            vars.Add(StringResolver.GetString(-322571606));
            return (CreateAssignment<WrappedNode3>(BuildRowLimitCase(limit, current), StringResolver.GetString(-322571606)),
                SimpleName.Create(StringResolver.GetString(-322571606)));
        }

        return (null, limit);
    }

    /// <summary>
    /// Builds a case-style node led by the limit. Its items are the conditions limit = 0 and, when
    /// a current value exists, limit &gt; current; its other items are int.MaxValue and the current
    /// value.
    /// </summary>
    private static ClauseListNode4 BuildRowLimitCase(SqlExpression limit, SqlExpression? current)
    {
        var caseExpression = new ClauseListNode4(TextRange.Empty) { LeadItem = limit };
        caseExpression.Items.Add(BinaryExpression2.Create(limit, OperatorType.Equality, NumericLiteral.FromValue(0)));
        if (current != null)
        {
            caseExpression.Items.Add(BinaryExpression2.Create(limit, OperatorType.GreaterThan, current));
        }

        caseExpression.OtherItems.Add(NumericLiteral.FromValue(int.MaxValue));
        if (current != null)
        {
            caseExpression.OtherItems.Add(current);
        }

        return caseExpression;
    }

    /// <summary>
    /// Keeps only label options. A clause with no labels is commented out whole, and a clause with
    /// a mix is reformatted to hold just its labels. A clause made only of labels is left
    /// unchanged. Example: three options of which one is a label become a clause with that label
    /// alone.
    /// </summary>
    private IEnumerable<(string, TextRange)> TransformOptionClause(OptionClause option)
    {
        List<(string, TextRange)> edits = [];
        var labels = option.Options.Where(x => x.GetOptionType() == QueryOptionType.Label).ToArray();

        if (labels.Length == 0)
        {
            edits.Add(CreateCommentEdit(option.TextRange));
        }
        else if (labels.Length < option.Options.Count)
        {
            var newOption = new OptionClause(option.TextRange);
            newOption.Options.AddRange(labels);
            var text = new Parser.TSQL.Base.StringOutput().FormatOptionClause(newOption);
            edits.Add(CreateReplaceEdit(option.TextRange, text));
        }

        return edits;
    }

    /// <summary>
    /// For each parameter with a default, the text from the end of its source node to the end of
    /// its value is commented out. An assignment of the parameter to the function in coalesce over
    /// itself and the default is then added to the body. Inside a leading StatementBlock3 it goes
    /// five characters after the block start, behind a fixed separator; otherwise it goes before
    /// the first statement, followed by that separator.
    /// </summary>
    private IEnumerable<(string, TextRange)> TransformStatementCreate(CreateProcedureStatement proc)
    {
        List<(string, TextRange)> changes = [];

        var parametersWithDefaults = proc.ProcedureParameters.Where(x => x.Value != null).ToArray();
        var statements = proc.Statements;

        foreach (var parameter in parametersWithDefaults)
        {
            var range = new TextRange(parameter.Source.EndOffset, parameter.Value.EndOffset);
            changes.Add(CreateCommentEdit(range));

            var coalesce = new QueryOptionsNode(TextRange.Empty)
            {
                Name = new FullyQualifiedNameNode(new SimpleName(StringResolver.GetString(-322561641), TextRange.Empty))
            };
            coalesce.Options.Add(new WrappedNode6(TextRange.Empty) { Operand = parameter.Target });
            coalesce.Options.Add(new WrappedNode6(TextRange.Empty) { Operand = parameter.Value });

            var assignment = new WrappedNode3(TextRange.Empty);
            assignment.SetSetKind(SetType.LocalVarOperation);
            assignment.SetAssignmentKind(AssignmentOperatorType.Assignment);
            assignment.LanguageLiteral = parameter.Target;
            assignment.AnsiNullsOption = coalesce;

            var text = Parser.TSQL.Base.StringOutput.FormatStatement(assignment).TrimEnd();
            var firstOffset = statements[0].StartOffset;

            if (statements.FirstOrDefault() is StatementBlock3 block)
            {
                var position = block.StartOffset + 5;
                changes.Add((StringResolver.GetString(-322571557) + text, new TextRange(position, position)));
            }
            else if (statements.Any)
            {
                changes.Add((text + StringResolver.GetString(-322571557), new TextRange(firstOffset, firstOffset)));
            }
        }

        // Procedure options are commented out whenever any are present.
        var options = proc.Options;
        if (options != null && options.Items.Count != 0)
        {
            changes.Add(CreateCommentEdit(options.TextRange));
        }

        // A trailing empty statement of the body, or of a single block that wraps the body, is
        // commented out.
        if (statements.Last() is SingleExpressionStatement last && last.Expression == null)
        {
            changes.Add(CreateCommentEdit(last.TextRange));
        }

        if (statements != null && statements.Count == 1 && statements[0] is StatementBlock3 body &&
            body.Statements.Last() is SingleExpressionStatement inner && inner.Expression == null)
        {
            changes.Add(CreateCommentEdit(inner.TextRange));
        }

        return changes;
    }

    /// <summary>
    /// A view's explicit column list is commented out, so the view takes its column names from its
    /// select.
    /// </summary>
    private IEnumerable<(string, TextRange)> TransformStatementCreateView(CreateViewStatement3 view)
    {
        List<(string, TextRange)> changes = [];
        var columns = view.ColumnSpec;
        if (columns != null && columns.Entries.Count != 0)
        {
            changes.Add(CreateCommentEdit(columns.TextRange));
        }

        return changes;
    }

    /// <summary>
    /// A keyword found before another keyword by RemoveKeywordBefore is commented out, and the
    /// view's options are always commented out.
    /// </summary>
    private IEnumerable<(string, TextRange)> TransformStatementCreateViewOptions(CreateViewStatement2 view)
    {
        List<(string, TextRange)> changes = [];
        if (RemoveKeywordBefore(view, StringResolver.GetString(-322526236), StringResolver.GetString(-322528254), out var range))
        {
            changes.Add(CreateCommentEdit(range));
        }

        changes.Add(CreateCommentEdit(view.Options.TextRange));
        return changes;
    }

    /// <summary>
    /// Replaces a rename with an execute of a fixed procedure that takes two quoted names. For
    /// database and column renames, the first name prefers the bound end reference's name over the
    /// raw clause. For tables, the new-name node is used the same way, falling back to its dotted
    /// form. Other rename kinds return no edits and keep their text.
    /// </summary>
    private IEnumerable<(string, TextRange)> TransformStatementRename(RenameStatement2 rename)
    {
        List<(string, TextRange)> changes = [];
        var exec = new ExecuteAsStatement(rename.TextRange)
        {
            Options = FullyQualifiedNameNode.CreateFromObject(StringResolver.GetString(-322571569))
        };

        switch (rename.GetRenameKind())
        {
            case RenameType.Database:
                var databaseName = rename.TableClause.Info?.EndReference?.Name.AsString ?? rename.TableClause.Name;
                exec.Arguments.AddRange(BuildRenameArguments(databaseName, rename.ColumnClause.AsString));
                break;
            case RenameType.Table:
                var tableName = rename.NewName.Info?.EndReference?.Name.AsString ?? rename.NewName.ToDottedName();
                exec.Arguments.AddRange(BuildRenameArguments(tableName, rename.OldName.AsString));
                break;
            case RenameType.TableColumn:
                var columnName = rename.SchemaClause.Info?.EndReference?.Name.AsString ?? rename.SchemaClause.Name;
                exec.Arguments.AddRange(BuildRenameArguments(columnName, rename.ObjectTypeClause.AsString));
                break;
            default:
                return [];
        }

        var text = new StringOutput().Script(exec).TrimEnd();
        changes.Add(CreateReplaceEdit(rename.TextRange, text));
        return changes;
    }

    /// <summary>
    /// Replaces a call with outer(middle(inner())) % 100000, where the three function names are
    /// fixed resolver strings. Inside a binary or unary expression the modulo is wrapped in a
    /// DelegatingExpression before formatting; anywhere else it is formatted bare.
    /// </summary>
    private IEnumerable<(string, TextRange)> ReplaceFunctionWithModulo(QueryOptionsNode call)
    {
        List<(string, TextRange)> changes = [];
        if (call == null)
        {
            return [];
        }

        var modulo = new BinaryExpression2(TextRange.Empty)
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
                                    Operand = new QueryOptionsNode(TextRange.Empty)
                                    {
                                        Name = FullyQualifiedNameNode.CreateFromObject(StringResolver.GetString(-322571521))
                                    }
                                }
                            }
                        }
                    }
                }
            },
            Right = NumericLiteral.FromValue(100000)
        };
        modulo.SetOperatorType(OperatorType.Modulo);

        if (call.ParentNode is BinaryExpression2 or UnaryExpression3)
        {
            var wrapped = new DelegatingExpression(TextRange.Empty) { Inner6 = modulo };
            var output = new StringOutput();
            output.FormatExpression(wrapped);
            changes.Add(CreateReplaceEdit(call.TextRange, output.ToString()));
        }
        else
        {
            var output = new StringOutput();
            output.FormatExpression(modulo);
            changes.Add(CreateReplaceEdit(call.TextRange, output.ToString()));
        }

        return changes;
    }

    /// <summary>
    /// Node kinds that the walk comments out whole; an execute counts only when it calls a name in
    /// DDLStatements. Each of these kinds is also accepted by ShouldReplaceNode, which is what
    /// brings it into the walk.
    /// </summary>
    private bool IsUnsupportedStatement(AstNode node)
    {
        switch (node)
        {
            case CreateUserTypeStatement:
            case FlaggedStatement3:
            case AlterDatabaseStatement:
            case AlterServerRoleStatement:
            case MultiPartStatement3:
            case WrappedStatement5:
            case DbccStatement2:
            case AlterStatement:
            case GroupedItemsStatement:
            case CreateExternalTableStatement:
            case StatementWrapper2:
            case AlterIndexStatement2:
            case DropIndexStatement:
            case AlterIndexStatement:
                return true;
            case ExecuteAsStatement exec:
                return IsSkippedProcedureCall(exec);
            default:
                return false;
        }
    }

    private bool IsSkippedProcedureCall(ExecuteAsStatement exec)
    {
        return exec.Options != null && DDLStatements.Contains(exec.Options.GetObjectName4());
    }

    /// <summary>
    /// Decides which descendants CollectEdits sees. Statement kinds, data types, object references
    /// and derived tables always pass. Expressions pass when they have an Inner part, are
    /// schema-less calls to AffectedByMemoryOptimized names, or are names ShouldRewriteName
    /// accepts. Executes pass when skipped or when they are temp-table declarations, and row-count
    /// set statements pass only with a FormatOnlyOption.
    /// </summary>
    private bool ShouldReplaceNode(AstNode node, Statement stmt, TransformationOptions options)
    {
        switch (node)
        {
            case StatementAndBlockNode:
            case CreateTableStatement3:
            case SelectStatement:
            case InsertStatement:
            case UpdateStatement2:
            case DropStatement:
            case CompoundStatement2:
            case DeleteStatement:
            case MergeStatement8:
            case DataTypeReference:
            case AlterIndexStatement2:
            case AlterIndexStatement:
            case NamedObjectReference:
            case DerivedTableNode:
            case DropIndexStatement:
                return true;
            case SqlExpression expression:
                if (expression.Inner != null)
                {
                    return true;
                }

                if (node is QueryOptionsNode call)
                {
                    var callName = call.Name;
                    return callName != null && !callName.HasSchema() &&
                           AffectedByMemoryOptimized.Contains(callName.GetObjectName4());
                }

                if (node is FullyQualifiedNameNode name)
                {
                    return ShouldRewriteName(name);
                }

                return false;
            case CreateUserTypeStatement:
            case FlaggedStatement3:
            case AlterDatabaseStatement:
            case AlterServerRoleStatement:
            case MultiPartStatement3:
            case WrappedStatement5:
            case DbccStatement2:
            case AlterStatement:
            case GroupedItemsStatement:
            case CreateExternalTableStatement:
            case StatementWrapper2:
                return true;
            case ExecuteAsStatement exec:
                return IsRemovableExecute(exec);
            case OptionFlagsNode:
            case DeclaredTypeNode:
            case RenameStatement2:
            case IfElseStatement:
            case ConditionalStatement7:
            case SingleExpressionStatement:
                return true;
            case WrappedNode3 set when set.GetSetKind() == SetType.RowCount && set.FormatOnlyOption != null:
                return true;
            default:
                return false;
        }

        bool IsRemovableExecute(ExecuteAsStatement exec)
        {
            return IsSkippedProcedureCall(exec) || IsTempTableDeclaration(exec);
        }

        // A name is accepted when it is not a redirection key (or the statement is a CREATE TABLE)
        // and it resolves to a table column or to a non-alias table. It is also accepted when it
        // is a schema-qualified column or alias reference, a database-qualified name whose end
        // type is in TableContextTypes, or a schema-less reference to a dataset alias. A name equal to its end
        // reference's name but written differently as a string is accepted as well.
        bool ShouldRewriteName(FullyQualifiedNameNode name)
        {
            var shouldSkip = !options.RedirectionMap.ContainsKey(name.FullName2) || stmt is CreateTableStatement3;

            var isColumn = name.Info?.EndReference?.Construct is CreateTableStatement3;

            var isTableOrView = name.Info?.EndReference?.Type == ContextType.Table;

            var isNotAlias = name.Info?.Type != ContextType.DatasetAlias;

            var isDatabaseQualified = name.DatabaseIdentifier != null && name.Info?.EndReference != null &&
                                      TableContextTypes.Contains(name.Info.EndReference.Type);

            var isSchemaQualifiedColumn = name.SchemaIdentifier != null &&
                                          name.Info?.EndReference?.Type is ContextType.TableColumn
                                              or ContextType.DatasetAlias
                                              or ContextType.DataSetColumn;

            var aliasHint = name.Info?.EndReference;

            var isAliasNameNode = aliasHint != null && aliasHint.Name.Equals(GetEffectiveName(name)) &&
                                  !aliasHint.Name.AsString.Equals(GetEffectiveName(name).AsString);

            var isAliasReference = !name.HasSchema() && name.Info?.ReferenceTo?.Type == ContextType.DatasetAlias;

            return (shouldSkip && (isColumn || isTableOrView && isNotAlias))
                   || isSchemaQualifiedColumn || isAliasNameNode || isDatabaseQualified || isAliasReference;
        }
    }

    internal static void ReviewColumnDefinition(ColumnDefinitionNode2 column)
    {
    }

    /// <summary>
    /// Each name is placed between two copies of the same fixed string and stored as a quoted
    /// string literal argument, in the order the names are passed.
    /// </summary>
    internal static FlaggedPairNode4[] BuildRenameArguments(string oldName, string newName)
    {
        var first = new FlaggedPairNode4(TextRange.Empty)
        {
            Left = new QuotedStringLiteral(StringResolver.GetString(-322503847) + oldName + StringResolver.GetString(-322503847), TextRange.Empty)
        };
        var second = new FlaggedPairNode4(TextRange.Empty)
        {
            Left = new QuotedStringLiteral(StringResolver.GetString(-322503847) + newName + StringResolver.GetString(-322503847), TextRange.Empty)
        };
        return [first, second];
    }
}
