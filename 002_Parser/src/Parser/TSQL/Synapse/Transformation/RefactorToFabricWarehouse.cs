/*
 * Rewrites parsed T-SQL statements by collecting pairs of replacement text and source range over
 * each statement's syntax tree, then applying them to the lexer text in one pass. Transform parses
 * and binds a script, holds back ALTER TABLE statements so their key constraints can be appended
 * to CREATE TABLE output, and runs TransformStatement on a new transformer for each remaining
 * statement. TransformStatement applies a statement-specific rewrite, then walks rewritable
 * descendants in a fixed order, and later passes skip nodes that IsEditedNode reports as already
 * edited. A shared TransformationContext carries temp-table ranges and generated variable names,
 * and options.RedirectionMap carries table-to-view redirections recorded while CREATE TABLE
 * statements are processed.
 */
using Meta;
using Parser.Base;
using Parser.Base.Binding;
using Parser.Base.Interfaces;
using Parser.Base.Interfaces.Ast;
using Parser.Base.Models;
using Parser.TSQL.Base;
using Parser.TSQL.Base.Ast;
using Parser.TSQL.Base.Models;
using System.Collections.Concurrent;
using System.Collections.Frozen;
using System.Text;
using Util.Extensions;

namespace Parser.TSQL.Synapse.Transformation
{
    /// <summary>
    /// Each instance holds the lexer whose text the edit ranges index into, which is why
    /// Lex.GetText can read column and statement text. Transform creates one per statement and
    /// BuildRedirectionView one per generated view, each with the lexer of the tree it edits.
    /// </summary>
    public class RefactorToFabricWarehouse : BaseTSqlTransformations
    {
        internal RefactorToFabricWarehouse(BaseLexer lexer) : base(lexer) { }

        // The context types of a table-like reference, whose database part a rewritable name may carry.
        private static readonly HashSet<ContextType> TableContextTypes = [ContextType.Table, ContextType.TemporaryTable, ContextType.View];

        /// <summary>
        /// Module names, compared ignoring case. IsUnsupportedStatement turns EXECUTE statements of
        /// these modules into comments, and IsRewriteCandidate admits the same executions so the
        /// walk in RewriteStatement reaches them.
        /// </summary>
        private static readonly FrozenSet<string> BannedModules = new[]
        {
            StringResolver.GetString(-322572176),
            StringResolver.GetString(-322571365),
            StringResolver.GetString(-322571389),
            StringResolver.GetString(-322571355),
            StringResolver.GetString(-322548983)
        }.ToFrozenSet(StringComparer.OrdinalIgnoreCase);

        /// <summary>
        /// Function names, compared ignoring case, whose calls without a schema become rewrite
        /// candidates. The first entry is also the name RewriteStatement hands to
        /// RewriteUnsupportedFunction, and the third and fourth entries are the names that
        /// BuildSchemaAndObjectNameEdits replaces with quoted literals of the procedure's schema or
        /// name.
        /// </summary>
        private static readonly FrozenSet<string> UnsupportedFunctions = new[]
        {
            StringResolver.GetString(-322443445),
            StringResolver.GetString(-322444198),
            StringResolver.GetString(-322548927),
            StringResolver.GetString(-322444214)
        }.ToFrozenSet(StringComparer.OrdinalIgnoreCase);

        /// <summary>
        /// Names matched ignoring case by IsDateTimeFunction. In a CREATE TABLE select list,
        /// EmitDateTimeTypeRewrites wraps each match in a cast to DateTime2 with precision 6.
        /// </summary>
        private static readonly FrozenSet<string> DateTimeFunctions = new[]
        {
            StringResolver.GetString(-322561564),
            StringResolver.GetString(-322442530),
            StringResolver.GetString(-322561787),
            StringResolver.GetString(-322446867),
            StringResolver.GetString(-322446889),
            StringResolver.GetString(-322561698)
        }.ToFrozenSet(StringComparer.OrdinalIgnoreCase);

        /// <summary>
        /// Convenience entry point that parses and binds the whole script, transforms every
        /// statement and joins the resulting DDL with Environment.NewLine. A redirection view built
        /// for a table therefore directly follows that table's text. Throws TranspilationException
        /// on syntax errors.
        /// </summary>
        public static string Transform(string definition, TransformationOptions? options = null, TransformationContext? context = null)
        {
            ParseAndBind(definition, out BaseLexer lex, out BaseCompilationUnit st, options);
            return string.Join(Environment.NewLine, Transform(st.Statements.Cast<Statement>(), lex, options, context).Select(a => a.Ddl));
        }

        /// <summary>
        /// Transforms statements in source order and flattens the results. One input statement can
        /// yield two entries (a table and its redirection view), and an ALTER TABLE yields none of
        /// its own.
        /// </summary>
        public static IReadOnlyList<TranslatedStatement> Transform(IEnumerable<Statement> statements, BaseLexer lex, TransformationOptions? options = null, TransformationContext? context = null)
        {
            List<TranslatedStatement> bldr = new();
            options ??= new(); //make sure initialized
            var sts = statements.ToArray();
            // Collected before the loop so that each CREATE TABLE result can have the batch's
            // key-constraint ALTER TABLE statements on its table appended, whether they appear
            // before or after it.
            var alterTables = sts.OfType<AlterTableStatement3>().ToArray();
            foreach (Statement st in sts)
            {
                if (st is AlterTableStatement3) continue; // appended to the DDL of the tables they belong to
                // A new transformer per statement. When context is null, each TransformStatement
                // call also creates its own TransformationContext, so temp-table ranges and added
                // variables do not carry over between statements.
                RefactorToFabricWarehouse tr = new(lex);
                var trSt = tr.TransformStatement(st, alterTables, options, context);
                bldr.AddRange(trSt);
            }
            return bldr;
        }

        /// <summary>
        /// Parses the script into a compilation unit and its lexer. A syntax error stops the
        /// transformation with a TranspilationException that describes only the first error, so no
        /// partial output is produced.
        /// </summary>
        private static void ParseAndBind(string definition, out BaseLexer lexer, out BaseCompilationUnit unit, TransformationOptions? options)
        {
            options ??= new();
            unit = Api.ParseScript(definition, out lexer);
            if (unit.HasSyntaxErrors)
            {
                throw new TranspilationException(Parser.Base.Helper.DescribeFirstError(unit.SyntaxErrors, definition));
            }
            // Binding runs only when a binder is configured. IsRewritableName,
            // ModifyStoredProcedure and TransformRename read its results through the Info of name
            // nodes.
            options.Binder?.Bind(unit);
        }

        /// <summary>
        /// Builds the edit list for one statement and returns the translated result. The
        /// statement-type switch runs first, then RewriteStatement adds edits for nested nodes.
        /// Both feed the same list, so a node already covered by an earlier edit is skipped by the
        /// passes that check IsEditedNode. ApplyTextEdits then rewrites the statement text from
        /// these ranges, and BuildTranslatedStatements packages it.
        /// </summary>
        private IReadOnlyList<TranslatedStatement> TransformStatement(Statement statement, AlterTableStatement3[] alterTables, TransformationOptions options, TransformationContext? context)
        {
            List<(string, TextRange)> edits = new();
            // A fresh context keeps this statement's temp-table and variable bookkeeping local
            // when the caller does not share one.
            context ??= new TransformationContext();
            switch (statement)
            {
                // A top-level CREATE TABLE gets an empty node array, so CanRewriteSequence sees no
                // other nodes for it. CREATE TABLE statements found in the tree are handled in
                // RewriteStatement with the statement's full node list.
                case CreateTableStatement6 createTable:
                    edits.AddRange(TransformCreateTable(createTable, Array.Empty<AstNode>(), context));
                    break;
                case CreateExternalTableStatement externalTable:
                    edits.AddRange(BuildStatementEdits(externalTable));
                    break;
                case CreateProcedureStatement procedure:
                    edits.AddRange(TransformProcedure(procedure));
                    break;
                case CreateViewStatement3 view:
                    edits.AddRange(TransformViewColumns(view));
                    break;
                case CreateViewStatement createView:
                    edits.AddRange(TransformCreateView(createView));
                    break;
                // Block statements get their optional-clause edit here and again in the nested
                // pass, which adds it through AddDistinctEdits.
                case StatementAndBlockNode block:
                    edits.AddRange(GetOptionalClauseEdit(block));
                    break;
                case InsertStatement insert:
                    edits.AddRange(TransformInsert(Array.Empty<AstNode>(), insert, context, options));
                    break;
            }
            // Runs after the switch so that the nested passes can see the top-level edits already
            // in the list.
            RewriteStatement();
            // All edits are applied at once against the original statement text, and the result is
            // normalized before packaging.
            string text = ApplyTextEdits(statement, edits.ToArray());
            return BuildTranslatedStatements(statement, NormalizeSqlText(text), alterTables, options);

            void RewriteStatement()
            {
                // Only node kinds admitted by IsRewriteCandidate are visited, and every pass below
                // filters this one array by type.
                AstNode[] nodes = statement.GetAllChildrenRecursivelyOfType<AstNode>().Where(IsRewritable).ToArray();
                CreateTableStatement6[] createTables = nodes.OfType<CreateTableStatement6>().ToArray();
                SelectStatement[] selects = nodes.OfType<SelectStatement>().ToArray();
                List<Statement> newStatements = new();
                // Each CREATE TABLE in the tree contributes its column, index and constraint
                // edits, and also records non-rewritable temp tables in context before the
                // data-type pass further down reads them.
                foreach (CreateTableStatement6 createTable in createTables)
                {
                    AddDistinctEdits(edits, TransformCreateTable(createTable, nodes, context));
                }
                // IsRewriteCandidate admits only one kind of WrapperStatementNode: a RowCount SET
                // with FormatOnlyOption present. Each one is commented out here, and its row-count
                // value is carried into TOP limits on the SELECT, UPDATE and DELETE statements
                // that follow it.
                WrapperStatementNode[] setStatements = nodes.OfType<WrapperStatementNode>().ToArray();
                foreach (WrapperStatementNode setStatement in setStatements)
                {
                    AddDistinctEdits(edits, new SingleItemList<(string, TextRange)>(CreateCommentEdit(setStatement.TextRange)));
                }
                // Runs before the select pass and uses the set statements gathered above, because
                // each limit comes from the row-count statement that precedes the update or
                // delete.
                AddDistinctEdits(edits, TransformUpdatesAndDeletes(nodes, setStatements, context));
                // Selects that an earlier edit already covers are skipped, so no rewritten region
                // is edited twice.
                foreach (SelectStatement select in selects)
                {
                    if (!IsEditedNode(edits, select))
                    {
                        edits.AddRange(TransformSelect(select, setStatements, context));
                    }
                }
                // Inserts that have not been edited get identity and default emulation. The full
                // node array lets CollectInsertEdits find a CREATE TABLE for the target within the
                // same statement.
                foreach (InsertStatement insert in nodes.OfType<InsertStatement>())
                {
                    if (!IsEditedNode(edits, insert))
                    {
                        edits.AddRange(TransformInsert(nodes, insert, context, options));
                    }
                }
                IEnumerable<DataTypeReference> dataTypes = nodes.OfType<DataTypeReference>();
                // Names taken from the first argument of each temp-table declaration execution.
                // MapDataType leaves NChar, NVarChar and NText types unmapped when their declaring
                // variable or parameter name is in this set.
                HashSet<FullyQualifiedName> tempTableNames = nodes.Where(IsTempTableDeclaration).OfType<ExecuteAsStatement>()
                    .SelectMany(a => a.Arguments).Select(a => a.Left).OfType<INameNode>().Select(a => a.FullName2).Distinct().ToHashSet();
                foreach (DataTypeReference dataType in dataTypes)
                {
                    // Types inside a temp table that TransformCreateTable recorded as
                    // non-distributed keep their written form unless they are user-defined. The
                    // recording happens earlier in this same pass, or in a prior statement that
                    // shares the context.
                    bool inNonDistributedTemp = dataType.GetDataType() != DataType.UserDefined && IsNonDistributedTempRange(context.NonDistributedTempTables, dataType.TextRange);
                    if (!IsEditedNode(edits, dataType) && !inNonDistributedTemp)
                    {
                        edits.AddRange(TransformDataType(dataType, tempTableNames, options));
                    }
                }
                // In a procedure, unqualified calls whose single argument is a fixed wrapped
                // expression are replaced by literals built from the procedure's own schema and
                // name.
                QueryOptionsNode[] calls = nodes.OfType<QueryOptionsNode>().ToArray();
                if (statement is CreateProcedureStatement createProcedure)
                {
                    AddDistinctEdits(edits, BuildSchemaAndObjectNameEdits(calls, createProcedure.ProcedureName));
                }
                // Only unqualified calls to the first UnsupportedFunctions entry are replaced
                // here, and a schema-qualified call is left unchanged.
                foreach (QueryOptionsNode call in calls.Where(a => !a.Name.HasSchema() && a.Name.GetObjectName4().Equals(StringResolver.GetString(-322443445), StringComparison.OrdinalIgnoreCase)).Distinct())
                {
                    if (!IsEditedNode(edits, call))
                    {
                        edits.AddRange(RewriteUnsupportedFunction(call));
                    }
                }
                foreach (QueryOptionsNode column in DistinctColumns(calls))
                {
                    if (!IsEditedNode(edits, column))
                    {
                        edits.AddRange(BuildDefaultNameEdit(column));
                    }
                }
                // For references that name a database, only the database part is commented out, so
                // the reference keeps its remaining name parts.
                foreach (NamedObjectReference reference in nodes.OfType<NamedObjectReference>().Where(a => a != null && a.Database != null))
                {
                    if (!IsEditedNode(edits, reference.Database))
                    {
                        edits.Add(CreateCommentEdit(reference.Database.TextRange));
                    }
                }
                // Renames become an execution of a fixed procedure with the old and new names as
                // quoted arguments; see TransformRename.
                foreach (RenameStatementNode rename in nodes.OfType<RenameStatementNode>())
                {
                    if (!IsEditedNode(edits, rename))
                    {
                        edits.AddRange(TransformRename(rename));
                    }
                }
                foreach (StatementAndBlockNode block in nodes.OfType<StatementAndBlockNode>())
                {
                    AddDistinctEdits(edits, GetOptionalClauseEdit(block));
                }
                // Table-name edits are computed from the edits gathered so far, so this step must
                // come after the passes above.
                AddDistinctEdits(edits, BuildTableNameEdits(statement, edits));
                // Statements of unsupported kinds, and executions of banned modules, are commented
                // out over their full range.
                AddDistinctEdits(edits, nodes.Where(IsUnsupportedStatement).Select(GetNodeText));
                // Expressions that carry an Inner node get an edit placed before the inner node's
                // tokens. Computed columns in TransformCreateTable use the same
                // CreateTokenPrefixEdit helper.
                AddDistinctEdits(edits, nodes.OfType<SqlExpression>().Where(a => a != null && a.Inner != null).SelectMany(GetSourceTexts));
                // Names that point at tables with a redirection view are replaced by the view's
                // name, schema-mapped when GetSchemaMappedName is set. CREATE TABLE statements are
                // excluded so a table's own name is never redirected. BuildRedirectionView fills
                // the map only after a table's statement is transformed, so only tables processed
                // earlier in the batch are redirected.
                if (statement is not CreateTableStatement6 && options.RedirectionMap is { IsEmpty: false })
                {
                    foreach (FullyQualifiedNameNode name in statement.GetAllChildrenRecursivelyOfType<FullyQualifiedNameNode>().Where(HasRedirection).Distinct())
                    {
                        if (IsEditedNode(edits, name)) continue;
                        FullyQualifiedName target = options.GetSchemaMappedName != null
                            ? options.GetSchemaMappedName(options.RedirectionMap[GetEffectiveName(name)])
                            : options.RedirectionMap[GetEffectiveName(name)];
                        edits.AddRange(new SingleItemList<(string, TextRange)>(CreateReplaceEdit(name.TextRange, target.AsString)));
                    }
                }
                QualifyUnresolvedNames(nodes, edits);
                // Declarations for the variables collected in context.AdditionalVars are inserted
                // only when InsertNewStatements is set. With a shared context, the set includes
                // variables added by earlier statements.
                if (options.InsertNewStatements)
                {
                    edits.AddRange(ModifyVarDeclaration(context.AdditionalVars, statement, newStatements));
                }
            }

            bool IsRewritable(AstNode node) => IsRewriteCandidate(node, statement, options);

            (string, TextRange) GetNodeText(AstNode node) => CreateCommentEdit(node.TextRange);

            IEnumerable<(string, TextRange)> GetSourceTexts(SqlExpression expression) => CreateTokenPrefixEdit(expression.Inner);

            bool HasRedirection(FullyQualifiedNameNode name) => options.RedirectionMap.ContainsKey(GetEffectiveName(name));
        }

        /// <summary>
        /// Turns every name in addedVariables into an int variable declaration and inserts the
        /// declarations through BuildStatementEdit before the statement. The identity counter from
        /// ModifyStoredProcedure and the row-limit variable from ResolveRowCount both arrive here.
        /// With an empty set and no other new statements, nothing is inserted.
        /// </summary>
        private (string, TextRange)[] ModifyVarDeclaration(HashSet<string> addedVariables, Statement st, List<Statement> newStatements)
        {
            if (!addedVariables.IsNullOrEmpty())
            {
                newStatements.AddRange(addedVariables.Select(a => CreateVariableDeclaration(a, DataTypeReference.Create(DataType.Int), null)));
            }
            if (newStatements.Count > 0)
            {
                return BuildStatementEdit(st, newStatements.ToArray(), true, false);
            }
            return Array.Empty<(string, TextRange)>();
        }

        /// <summary>
        /// Produces edits for one CREATE TABLE. Permanent tables, and temp tables that
        /// CanRewriteSequence accepts, get identity, key and WITH-clause handling. Other temp
        /// tables keep their identity and key constraints and are recorded in context as
        /// non-distributed, which later stops data-type mapping inside their range. Indexes and
        /// CHECK options are commented out for every table, and date-time functions in the table's
        /// select list are cast.
        /// </summary>
        private IEnumerable<(string, TextRange)> TransformCreateTable(CreateTableStatement6 table, AstNode[] nodes, TransformationContext context)
        {
            List<(string, TextRange)> output = new();
            // A table whose object name starts with '#' is a temp table.
            bool isTempTable = table.TableName.GetObjectName4().StartsWith('#');
            // Each column-definition item exposes its ColumnDefinitionNode2 through DefaultValue.
            // hasIdentity is true when any column has Extra set, and CanRewriteSequence takes it
            // into account.
            ColumnDefinitionNode2[] columns = table.TableItems.Where(a => a.GetItemType() == TableItemType.ColumnDefinition).Select(a => a.DefaultValue).ToArray();
            bool hasIdentity = columns.Any(a => a.Extra != null);
            bool canRewrite = false;
            if (isTempTable)
            {
                canRewrite = CanRewriteSequence(nodes, table.TableName.ObjectIdentifier, hasIdentity, context);
            }
            foreach (ColumnDefinitionNode2 column in columns)
            {
                EmitInlineOptionRange(column);
                ObserveColumnDefinition(column);
                EmitCheckConstraints(column);
                output.AddRange(CreateTokenPrefixEdit(column.ComputedExpression));
                // Identity and column constraints are rewritten only for permanent tables and
                // rewritable temp tables.
                if (!isTempTable || canRewrite)
                {
                    EmitIdentityNullability(column);
                    EmitColumnConstraints(column);
                }
            }
            // Table-level indexes are commented out for every kind of table.
            foreach (TableItem index in table.TableItems.Where(a => a.GetItemType() == TableItemType.Index))
            {
                output.Add(CreateCommentEdit(index.TextRange));
            }
            // A temp table that cannot be rewritten is recorded with its full text range, and the
            // data-type pass in RewriteStatement skips types inside that range.
            bool rewriteTempTable = isTempTable && canRewrite;
            if (isTempTable && !rewriteTempTable)
            {
                context.NonDistributedTempTables.Add((table.TableName.FullName2, table.TextRange));
            }
            if (rewriteTempTable)
            {
                // A rewritable temp table gets a fixed WITH clause text, which either replaces an
                // existing clause or is appended at the end.
                output.AddRange(BuildWithClauseEdit(table));
            }
            EmitIndexItems(rewriteTempTable);
            EmitTableTerminator();
            // Reached only when the table is built from a query; a plain column list leaves this
            // null.
            NodeListNode? selectList = table.CollationOption?.SelectClause?.Body?.Query?.SelectClause;
            if (selectList != null)
            {
                EmitDateTimeTypeRewrites(selectList);
            }
            return output;

            // Permanent tables have their WITH clause commented out. Temp tables keep it here,
            // because BuildWithClauseEdit handles the clause when they are rewritable.
            void EmitTableTerminator()
            {
                ListNode2? with = table.WithClause;
                if (with == null) return;
                if (table.TableName.GetObjectName4().StartsWith('#')) return;
                output.Add(CreateCommentEdit(with.TextRange));
            }

            // Handles a column's identity. An identity with no bounds and no flag is left alone.
            // When IsNonDefaultIdentity rejects it, the identity is replaced by a fixed text, and
            // TransformDataType replaces the column's type in the same case. Otherwise the
            // identity is removed, and the fixed nullability text takes its place only when the
            // column declares neither NULL nor NOT NULL.
            void EmitIdentityNullability(ColumnDefinitionNode2 column)
            {
                FramePair? identity = column.Extra;
                if (identity == null) return;
                if (identity.LowerBound == null && identity.UpperBound == null && !identity.GetFlag()) return;
                if (!IsNonDefaultIdentity(identity, out _, out _))
                {
                    output.Add(CreateReplaceEdit(identity.TextRange, StringResolver.GetString(-322443997)));
                    return;
                }
                bool hasNullability = column.GetNullability() is NullabilityType.NotNull or NullabilityType.Null;
                string replacement = !hasNullability ? StringResolver.GetString(-322479383) : string.Empty;
                output.Add(CreateReplaceEdit(identity.TextRange, replacement));
            }

            void EmitIndexItems(bool rewrite)
            {
                // Table-level constraints are commented out, except on temp tables that are not
                // rewritten, which keep them.
                if (table.TableName.GetObjectName4().StartsWith('#') && !rewrite) return;
                IEnumerable<TableItem> constraints = table.TableItems.Where(a => a != null && a.GetItemType() == TableItemType.Constraint);
                output.AddRange(constraints.Select(GetItemText));
            }

            (string, TextRange) GetItemText(TableItem item) => CreateCommentEdit(item.TextRange);

            void EmitCheckConstraints(ColumnDefinitionNode2 column)
            {
                // Only the first CHECK option of a column is commented out.
                ColumnConstraintNode? check = column.Options.FirstOrDefault(a => a.GetConstraintType() == ColumnConstraintType.Check);
                if (check == null) return;
                output.Add(CreateCommentEdit(check.TextRange));
            }

            // Finds a fixed keyword in the column's text, ignoring case, and comments out a
            // ten-character span starting at it. A match counts only when it lies before the first
            // column option; with no options, any match counts. Example: a column starting at
            // offset 200 with the match at index 15 gets the range 215 to 225.
            void EmitInlineOptionRange(ColumnDefinitionNode2 column)
            {
                int index = Lex.GetText(column.TextRange).IndexOf(StringResolver.GetString(-322680419), StringComparison.OrdinalIgnoreCase);
                if (index == -1) return;
                ColumnConstraintNode? first = column.Options.FirstOrDefault();
                if (first != null && index >= first.TextRange.Offset - column.TextRange.Offset) return;
                int offset = column.TextRange.Offset;
                output.Add(CreateCommentEdit(new TextRange(offset + index, offset + index + 10)));
            }

            void EmitColumnConstraints(ColumnDefinitionNode2 column)
            {
                foreach (ColumnConstraintNode constraint in column.Options)
                {
                    switch (constraint.GetConstraintType())
                    {
                        case ColumnConstraintType.PrimaryKey:
                            {
                                // A primary key is removed. The fixed nullability text replaces it
                                // only when the column has no identity and no declared
                                // nullability, because EmitIdentityNullability already handles
                                // identity columns.
                                bool addNullability = column.Extra == null && column.GetNullability() is not (NullabilityType.NotNull or NullabilityType.Null);
                                string replacement = addNullability ? StringResolver.GetString(-322479383) : string.Empty;
                                output.Add(CreateReplaceEdit(constraint.TextRange, replacement));
                                break;
                            }
                        // Default, foreign-key and unique constraints are commented out. Defaults
                        // are still read from the parsed tree by ModifyStoredProcedure, which
                        // emulates them on inserts.
                        case ColumnConstraintType.Default:
                        case ColumnConstraintType.ForeignKey:
                        case ColumnConstraintType.UniqueKey:
                            output.Add(CreateCommentEdit(constraint.TextRange));
                            break;
                    }
                }
            }

            void EmitDateTimeTypeRewrites(NodeListNode list)
            {
                // Each matching function node is replaced by a cast of itself to DateTime2 with
                // precision 6 and a null second child.
                foreach (TypedNodeBase node in list.GetAllChildrenRecursivelyWhere(IsDateTimeFunction).OfType<TypedNodeBase>())
                {
                    TypedPairNode cast = new(TextRange.Empty) { Key = node, Value = DataTypeReference.Create(DataType.DateTime2, NumericLiteral.FromValue(6), (NumericLiteral?)null) };
                    StringOutput text = new();
                    text.WriteExpression(cast);
                    output.Add(CreateReplaceEdit(node.TextRange, text.ToString()));
                }
            }
        }

        /// <summary>
        /// Accepts calls matched by object name and wrapped expressions matched by inner name, both
        /// checked against DateTimeFunctions.
        /// </summary>
        private static bool IsDateTimeFunction(AstNode node)
        {
            if (node is QueryOptionsNode call && DateTimeFunctions.Contains(call.Name.GetObjectName4()))
            {
                return true;
            }
            return node is WrappedExpressionNode wrapped && DateTimeFunctions.Contains(wrapped.Inner9.Name);
        }

        /// <summary>
        /// When a WITH clause has items, the whole clause is replaced by fixed text. Otherwise the
        /// edit replaces the statement's final character. If that character is one of two
        /// recognized texts it is written back, after the inserted text for one and before it for
        /// the other, so the closing character keeps its place.
        /// </summary>
        private (string, TextRange)[] BuildWithClauseEdit(CreateTableStatement6 table)
        {
            if (table.WithClause?.Items is { Count: > 0 })
            {
                return [CreateReplaceEdit(table.WithClause.TextRange, StringResolver.GetString(-322571320))];
            }
            TextRange end = new(table.EndOffset - 1, table.EndOffset);
            string last = Lex.GetText(end);
            string suffix = last.EqualsSimple(StringResolver.GetString(-322463873)) ? StringResolver.GetString(-322463873) : string.Empty;
            string prefix = last.EqualsSimple(StringResolver.GetString(-322502800)) ? StringResolver.GetString(-322502800) : string.Empty;
            return [(prefix + StringResolver.GetString(-322571294) + suffix, end)];
        }

        /// <summary>
        /// Emulates identity and column defaults for an INSERT whose target definition is known.
        /// The definition comes from a CREATE TABLE in the same statement when tableItems is
        /// non-empty. Otherwise it comes from options.GetObjectSource, whose text is parsed for a
        /// CREATE TABLE plus the default constraints declared by ALTER TABLE. Identity is skipped
        /// for non-distributed temp tables and for names with a fixed prefix.
        /// </summary>
        private void ModifyStoredProcedure(OwnedList<TableItem>? tableItems, Statement st, TransformationContext context, TransformationOptions options, List<(string, TextRange)> edits)
        {
            if (st is not InsertStatement insert) return;
            BoundedRange? identity = null;
            (SimpleName, SqlExpression, int)[] defaults = Array.Empty<(SimpleName, SqlExpression, int)>();
            if (tableItems is { Count: > 0 })
            {
                if (!context.NonDistributedTempTableNames.Contains(insert.TableName.FullName2) && !insert.TableName.GetObjectName4().StartsWith(StringResolver.GetString(-322441981)))
                {
                    identity = GetIdentitySpec(tableItems);
                }
                // Defaults from a table in the same statement come only from its column
                // definitions, so the list of ALTER TABLE defaults is empty.
                defaults = CollectColumnDefaults(tableItems, Array.Empty<(SimpleName, SqlExpression)>());
            }
            else
            {
                // Returns without edits when there is no source callback or when the insert target
                // is not bound as a table.
                if (options.GetObjectSource == null || insert.TableName.Info?.Type != ContextType.Table) return;
                string text = options.GetObjectSource(GetEffectiveName(insert.TableName));
                if (text.IsNullOrEmpty()) return;
                // The object source is parsed separately, and its lexer is discarded because only
                // its nodes are read.
                BaseCompilationUnit comparison = Api.ParseScript(text, out _);
                var columnDefaults = comparison.Statements.OfType<AlterTableStatement3>().SelectMany(a => a.ConstraintItems).Where(
                    b => b.GetTableItemType() == TableItemType.Constraint && b.Definition.GetConstraintType() == AlterTableConstraintType.Default
                   ).Select(c => (c.Definition.ColumnRef, c.Definition.DefaultExpression)).ToArray();
                var createTable = comparison.Statements.OfType<CreateTableStatement6>().FirstOrDefault();
                if (createTable == null) return;
                if (identity == null && !context.NonDistributedTempTableNames.Contains(insert.TableName.FullName2) && !insert.TableName.GetObjectName4().StartsWith(StringResolver.GetString(-322441981)))
                {
                    identity = GetIdentitySpec(createTable.TableItems);
                }
                defaults = CollectColumnDefaults(createTable.TableItems, columnDefaults);
            }

            // Identity emulation is needed only when a target column exists, the bounds are not
            // both 1, and the insert does not list the identity column itself. The lower bound is
            // used as the seed and the upper bound as the increment, as in BuildIdentitySeed and
            // AddIdentityValues.
            bool addIdentity = identity?.Target != null
                && !(identity.LowerBound == 1 && identity.UpperBound == 1)
                && !insert.Columns.Any(MatchesIdentityColumn);
            // Defaults for columns that the insert already names are dropped. With three defaults
            // and one of their columns listed, two remain.
            var missingDefaults = defaults.Where(IsMissingColumn).ToArray();
            if (!addIdentity && missingDefaults.Length == 0) return;
            // The edit order follows the generated code: the column name is added to the list, the
            // counter variable is registered for declaration, a script assigning its start value
            // is inserted before the INSERT, and then each row gets its own value.
            if (addIdentity)
            {
                AddIdentityColumn(insert, identity!.Target, identity.Position, edits);
                context.AdditionalVars.Add(StringResolver.GetString(-322571459));
                Statement[] seed = BuildIdentitySeed(insert.TableName, FullyQualifiedNameNode.CreateFromObject(identity.Target.Name), identity.LowerBound, identity.UpperBound);
                string script = new StringOutput().Script((IEnumerable<AstNode>)seed).TrimEnd();
                edits.Add((script + StringResolver.GetString(-322508315) + Environment.NewLine, new TextRange(insert.StartOffset, insert.StartOffset)));
                AddIdentityValues(insert, identity, edits);
            }
            if (missingDefaults.Length > 0)
            {
                AddDefaultValues(missingDefaults, insert, context, edits);
            }

            bool MatchesIdentityColumn(FullyQualifiedNameNode column) => column.GetObjectName4().Equals(identity?.Target.Name, StringComparison.OrdinalIgnoreCase);

            bool IsMissingColumn((SimpleName, SqlExpression, int) item)
            {
                SimpleName column = item.Item1;
                return column != null && !insert.Columns.Any(a => a.GetObjectName4().Equals(column.Name, StringComparison.OrdinalIgnoreCase));
            }
        }

        /// <summary>
        /// Adds the identity column to the INSERT column list at its table position. When the
        /// position falls inside the list, the name is inserted before the column currently there,
        /// followed by a fixed separator. Otherwise it goes after the last column with fixed
        /// surrounding text. Example: with columns a, b, c, position 1 inserts before b and
        /// position 5 inserts after c. Without a column list there is no edit.
        /// </summary>
        private void AddIdentityColumn(InsertStatement insert, SimpleName column, int position, List<(string, TextRange)> edits)
        {
            if (insert.Columns.Count <= 0) return;
            FullyQualifiedNameNode anchor = insert.Columns.ElementAt(Math.Min(position, insert.Columns.Count - 1));
            StringOutput text = new();
            text.WriteExpression(new FullyQualifiedNameNode((SimpleName)new BracketedIdentifier2(column.Name, TextRange.Empty)));
            if (position <= insert.Columns.Count - 1)
            {
                edits.Add((text.ToString() + StringResolver.GetString(-322571478), new TextRange(anchor.StartOffset, anchor.StartOffset)));
                return;
            }
            edits.Add((StringResolver.GetString(-322508515) + text.ToString() + StringResolver.GetString(-322508315) + StringResolver.GetString(-322571439) + StringResolver.GetString(-322508315),
                new TextRange(anchor.EndOffset, anchor.EndOffset)));
        }

        /// <summary>
        /// Writes each row's identity value as the counter variable plus or minus a multiple of the
        /// increment. A negative increment selects subtraction with the absolute value, so -2 gives
        /// counter - 2, counter - 4 and so on. A missing increment produces no edit.
        /// </summary>
        private void AddIdentityValues(InsertStatement insert, BoundedRange identity, List<(string, TextRange)> edits)
        {
            long? upper = identity.UpperBound;
            if (!upper.HasValue) return;
            long step = upper.Value;
            OperatorType operation = step < 0L ? OperatorType.Subtraction : OperatorType.Addition;
            // For INSERT ... SELECT, the multiple is the subquery from CreateEmptySelect times the
            // absolute increment, written once at the identity position.
            QuerySpecification? query = insert.Top?.SelectClause?.Body?.Query;
            if (query != null)
            {
                BinaryExpression2 increment = new(TextRange.Empty) { Left = FullyQualifiedNameNode.CreateFromObject(StringResolver.GetString(-322571459)) };
                BinaryExpression2 product = new(TextRange.Empty) { Left = DelegatingExpression.Wrap(CreateEmptySelect()), Right = NumericLiteral.FromValue(Math.Abs(step)) };
                product.SetOperatorType(OperatorType.Multiplication);
                increment.Right = product;
                increment.SetOperatorType(operation);
                StringOutput text = new();
                text.WriteExpression(increment);
                AssignmentNode2 anchor = query.SelectClause.Nodes.ElementAt(Math.Min(identity.Position, query.SelectClause.Nodes.Count - 1));
                SimpleName? target = anchor.Target;
                // The value is given a fixed alias text that names the identity column, unless the
                // select item already at that position targets that column.
                if (target == null || !target.FullName2.Equals(identity.Target.FullName2))
                {
                    if (identity.Position <= query.SelectClause.Nodes.Count - 1)
                    {
                        edits.Add((text.ToString() + StringResolver.GetString(-322571399) + identity.Target.Name + StringResolver.GetString(-322571411) + StringResolver.GetString(-322571439) + StringResolver.GetString(-322502845),
                            new TextRange(anchor.StartOffset, anchor.StartOffset)));
                        return;
                    }
                    edits.Add((StringResolver.GetString(-322508515) + text.ToString() + StringResolver.GetString(-322571399) + identity.Target.Name + StringResolver.GetString(-322571411) + StringResolver.GetString(-322571439) + StringResolver.GetString(-322508315),
                        new TextRange(anchor.EndOffset, anchor.EndOffset)));
                }
            }
            else if (insert.Values?.Count > 0)
            {
                // For VALUES rows, the multiple is the 1-based row number. With increment 5 and
                // three rows, the values are counter + 5, counter + 10 and counter + 15.
                long row = 1L;
                foreach (OwnedEntriesNode values in insert.Values)
                {
                    BinaryExpression2 value = new(TextRange.Empty) { Left = FullyQualifiedNameNode.CreateFromObject(StringResolver.GetString(-322571459)) };
                    value.Right = NumericLiteral.FromValue(row++ * Math.Abs(step));
                    value.SetOperatorType(operation);
                    StringOutput text = new();
                    text.WriteExpression(value);
                    SqlExpression anchor = values.Entries.ElementAt(Math.Min(identity.Position, values.Entries.Count - 1));
                    if (identity.Position <= values.Entries.Count - 1)
                    {
                        edits.Add((text.ToString() + StringResolver.GetString(-322571478), new TextRange(anchor.StartOffset, anchor.StartOffset)));
                    }
                    else
                    {
                        edits.Add((StringResolver.GetString(-322508515) + text.ToString() + StringResolver.GetString(-322508315) + StringResolver.GetString(-322571439) + StringResolver.GetString(-322508315),
                            new TextRange(anchor.EndOffset, anchor.EndOffset)));
                    }
                }
            }
        }

        /// <summary>
        /// Adds each missing default column to the column list and its default expression to the
        /// source rows, at the column's table position, using the same before-or-after placement as
        /// AddIdentityColumn. Texts that land on the same range are concatenated in order, so each
        /// insertion point gets one edit. Example: two defaults both past the end of a two-column
        /// list produce a single insertion after the second column.
        /// </summary>
        private void AddDefaultValues((SimpleName, SqlExpression, int)[] defaults, InsertStatement insert, TransformationContext context, List<(string, TextRange)> edits)
        {
            List<(string, TextRange)> pending = new();
            foreach (var (column, defaultValue, position) in defaults)
            {
                // Entries without a column or an expression are skipped.
                if (column == null || defaultValue == null) continue;
                SqlExpression value = defaultValue;
                value.ParentNode = null;
                if (insert.Columns.Count > 0)
                {
                    FullyQualifiedNameNode anchor = insert.Columns.ElementAt(Math.Min(position, insert.Columns.Count - 1));
                    StringOutput name = new();
                    name.WriteExpression(new FullyQualifiedNameNode((SimpleName)new BracketedIdentifier2(column.Name, TextRange.Empty)));
                    if (position <= insert.Columns.Count - 1)
                    {
                        pending.Add((name.ToString() + StringResolver.GetString(-322571478), new TextRange(anchor.StartOffset, anchor.StartOffset)));
                    }
                    else
                    {
                        pending.Add((StringResolver.GetString(-322508515) + name.ToString() + StringResolver.GetString(-322508315) + StringResolver.GetString(-322571439) + StringResolver.GetString(-322508315),
                            new TextRange(anchor.EndOffset, anchor.EndOffset)));
                    }
                }
                // For INSERT ... SELECT, the default appears once in the select list with the
                // column name as alias, and a select item already targeting that column is left as
                // it is.
                QuerySpecification? query = insert.Top?.SelectClause?.Body?.Query;
                if (query != null)
                {
                    StringOutput text = new();
                    text.WriteExpression(value);
                    AssignmentNode2 anchor = query.SelectClause.Nodes.ElementAt(Math.Min(position, query.SelectClause.Nodes.Count - 1));
                    SimpleName? target = anchor.Target;
                    if (target == null || !target.Equals((object)column))
                    {
                        if (position <= query.SelectClause.Nodes.Count - 1)
                        {
                            pending.Add((text.ToString() + StringResolver.GetString(-322571399) + column.Name + StringResolver.GetString(-322571411) + StringResolver.GetString(-322571439) + StringResolver.GetString(-322502845),
                                new TextRange(anchor.StartOffset, anchor.StartOffset)));
                        }
                        else
                        {
                            pending.Add((StringResolver.GetString(-322508515) + text.ToString() + StringResolver.GetString(-322571399) + column.Name + StringResolver.GetString(-322571411) + StringResolver.GetString(-322571439) + StringResolver.GetString(-322508315),
                                new TextRange(anchor.EndOffset, anchor.EndOffset)));
                        }
                    }
                }
                else if (insert.Values is { Count: > 0 })
                {
                    // For VALUES, the same default text is inserted into every row.
                    foreach (OwnedEntriesNode values in insert.Values)
                    {
                        value.ParentNode = null;
                        StringOutput text = new();
                        text.WriteExpression(value);
                        SqlExpression anchor = values.Entries.ElementAt(Math.Min(position, values.Entries.Count - 1));
                        if (position <= values.Entries.Count - 1)
                        {
                            pending.Add((text.ToString() + StringResolver.GetString(-322571478), new TextRange(anchor.StartOffset, anchor.StartOffset)));
                        }
                        else
                        {
                            pending.Add((StringResolver.GetString(-322508515) + text.ToString() + StringResolver.GetString(-322508315) + StringResolver.GetString(-322571439) + StringResolver.GetString(-322508315),
                                new TextRange(anchor.EndOffset, anchor.EndOffset)));
                        }
                    }
                }
            }
            edits.AddRange(pending.GroupBy(a => a.Item2).Select(a => (string.Concat(a.Select(b => b.Item1)), a.Key)).ToArray());
        }

        /// <summary>
        /// Builds one SELECT that assigns the counter variable from the target table. The assigned
        /// value is an outer call taking an inner call over the identity column and the literal
        /// seed minus increment. Example: seed 100 and increment 10 give the literal 90, while seed
        /// 1 and increment -1 give 2.
        /// </summary>
        private static Statement[] BuildIdentitySeed(FullyQualifiedNameNode table, FullyQualifiedNameNode column, long? seed, long? increment)
        {
            QueryOptionsNode outer = new(TextRange.Empty) { Name = new FullyQualifiedNameNode(new SimpleName(StringResolver.GetString(-322561641), TextRange.Empty)) };
            // The name of the inner call depends on the sign of the increment.
            string innerName = increment < 0L ? StringResolver.GetString(-322440597) : StringResolver.GetString(-322566353);
            QueryOptionsNode inner = new(TextRange.Empty) { Name = new FullyQualifiedNameNode(new SimpleName(innerName, TextRange.Empty)) };
            inner.Options.Add(new WrappedNode6(TextRange.Empty) { Operand = column });
            outer.Options.AddRange(new ReadOnlyArrayWrapper<WrappedNode6>(new[]
            {
                new WrappedNode6(TextRange.Empty) { Operand = inner },
                new WrappedNode6(TextRange.Empty) { Operand = SimpleName.Create($"{seed - increment}") }
            }));
            TableSourceNode source = new(TextRange.Empty) { TableReference = new NamedObjectReference(TextRange.Empty) { Name = table } };
            source.SetSourceType(TableSourceType.TableNameAlias);
            TableSourceList from = new(TextRange.Empty);
            from.TableSources.Add(source);
            SelectStatement select = CreateSelectAssignment(outer, StringResolver.GetString(-322571459), from);
            return [select];
        }

        /// <summary>
        /// Collects insert edits into a new list. When nodes is empty, only the GetObjectSource
        /// path can supply the table definition.
        /// </summary>
        private IEnumerable<(string, TextRange)> TransformInsert(AstNode[] nodes, InsertStatement insert, TransformationContext context, TransformationOptions options)
        {
            List<(string, TextRange)> edits = new();
            CollectInsertEdits(nodes, insert, context, options, edits);
            return edits;
        }

        private void CollectInsertEdits(AstNode[] nodes, InsertStatement insert, TransformationContext context, TransformationOptions options, List<(string, TextRange)> edits)
        {
            if (insert == null) return;
            // The first CREATE TABLE in the node set whose effective name equals the insert target
            // supplies the columns.
            OwnedList<TableItem>? tableItems = nodes.OfType<CreateTableStatement6>().FirstOrDefault(MatchesTargetTable)?.TableItems;
            ModifyStoredProcedure(tableItems, insert, context, options, edits);

            bool MatchesTargetTable(CreateTableStatement6 table) => GetEffectiveName(table.TableName).Equals(GetEffectiveName(insert.TableName));
        }

        /// <summary>
        /// For each unqualified call with exactly one argument, where that argument is a wrapped
        /// expression named by a fixed text, replaces the call with a quoted literal. One function
        /// name gets the procedure's schema and the other gets the procedure's object name. A
        /// procedure without a schema uses a fixed default schema text.
        /// </summary>
        private IEnumerable<(string, TextRange)> BuildSchemaAndObjectNameEdits(QueryOptionsNode[] calls, FullyQualifiedNameNode procedureName)
        {
            List<(string, TextRange)> edits = new();
            string schema = procedureName.GetSchemaName4().IsNullOrEmpty() ? StringResolver.GetString(-322566374) : procedureName.GetSchemaName4();
            foreach (QueryOptionsNode call in calls)
            {
                if (call.Name.HasSchema()) continue;
                OwnedList<WrappedNode6> arguments = call.Options;
                if (arguments == null || arguments.Count != 1) continue;
                WrappedNode6 argument = arguments[0];
                if (argument?.Operand is not WrappedExpressionNode wrapped || !wrapped.Inner9.Name.EqualsSimple(StringResolver.GetString(-322548890))) continue;
                string name = call.Name.GetObjectName4();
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
        /// A statement other than a table yields one entry, named after its declared object when it
        /// has one. A CREATE TABLE yields its DDL, followed after a fixed separator line by every
        /// ALTER TABLE of that table in the batch that has a primary key, foreign key or unique
        /// constraint item, and then by its redirection view when one is built.
        /// </summary>
        private IReadOnlyList<TranslatedStatement> BuildTranslatedStatements(Statement statement, string ddl, AlterTableStatement3[] alterTables, TransformationOptions options)
        {
            IObjectDeclaration? declaration = statement as IObjectDeclaration;
            FullyQualifiedName? name = declaration?.DeclaredName.FullName2;
            MetadataObjectType? objectType = declaration?.ObjectType;
            if (statement is not CreateTableStatement6 createTable)
            {
                return new SingleItemList<TranslatedStatement>(TranslatedStatement.Build(name, objectType, ddl));
            }
            List<TranslatedStatement> result = new();
            List<AlterTableStatement3> constraints = new();
            StringBuilder builder = new();
            builder.AppendLine(ddl);
            constraints.AddRange(alterTables.Where(a => a.ConstraintItems.Any(b => b.GetTableItemType() == TableItemType.Constraint
                && b.Definition.GetConstraintType() is AlterTableConstraintType.PrimaryKey or AlterTableConstraintType.ForeignKey or AlterTableConstraintType.Unique)
                && GetEffectiveName(a.TableName).Equals(GetEffectiveName(createTable.TableName))));
            if (constraints.Count > 0)
            {
                builder.AppendLine(StringResolver.GetString(-322481757));
                AppendStatements(constraints, builder);
            }
            result.Add(TranslatedStatement.Build(name, objectType, builder.ToString()));
            TranslatedStatement? redirection = BuildRedirectionView(createTable, options);
            if (redirection != null)
            {
                result.Add(redirection);
            }
            return result;
        }

        /// <summary>
        /// Scripts each statement, strips trailing spaces, line breaks and semicolons, and appends
        /// a fixed terminator. Separator lines go between statements but not after the last one, so
        /// two statements give script, separator, script.
        /// </summary>
        internal void AppendStatements(List<AlterTableStatement3> statements, StringBuilder builder)
        {
            for (int i = 0; i < statements.Count; i++)
            {
                string script = new Parser.TSQL.SqlServer.StringOutput().Script((AstNode)statements[i]).TrimEnd(' ', '\n', '\r', ';');
                builder.AppendLine(script + StringResolver.GetString(-322571422));
                if (i < statements.Count - 1)
                {
                    builder.AppendLine(StringResolver.GetString(-322481757));
                }
            }
        }

        /// <summary>
        /// Builds a compatibility view for a table when any of its columns has a Collation
        /// expression. The view selects a fixed first item plus each such expression aliased to its
        /// column name, from the table. The table-to-view mapping is stored in
        /// options.RedirectionMap so that later statements reference the view, and a table without
        /// such columns has any earlier mapping removed.
        /// </summary>
        private TranslatedStatement? BuildRedirectionView(CreateTableStatement6 table, TransformationOptions options)
        {
            IEnumerable<ColumnDefinitionNode2> columns = table.TableItems
                .Where(a => a != null && a.GetItemType() == TableItemType.ColumnDefinition && a.DefaultValue?.Collation != null)
                .Select(a => a.DefaultValue);
            if (!columns.Any())
            {
                options.RedirectionMap.TryRemove(table.TableName.FullName2, out _);
                return null;
            }
            // The view name is the table's object name with fixed text before and after it, placed
            // in the table's schema.
            FullyQualifiedName viewName = new(table.TableName.GetSchemaName4(), StringResolver.GetString(-322571633) + table.TableName.ObjectIdentifier.Name + StringResolver.GetString(-322571641));
            // Schema mapping applies to the stored target only when a schema or table mapping rule
            // is configured. The returned statement keeps the unmapped name.
            FullyQualifiedName mappedName = options.GetSchemaMappedName != null && (!string.IsNullOrEmpty(options.MappingRules?.SchemaMapping) || !string.IsNullOrEmpty(options.MappingRules?.TableMapping))
                ? options.GetSchemaMappedName(viewName)
                : viewName;
            options.RedirectionMap.TryAdd(table.TableName.FullName2, mappedName);

            TableSourceList from = new(TextRange.Empty);
            TableSourceNode source = new(TextRange.Empty) { TableReference = new NamedObjectReference(TextRange.Empty) { Name = table.TableName } };
            source.SetSourceType(TableSourceType.TableNameAlias);
            from.TableSources.Add(source);

            NodeListNode selectList = new(TextRange.Empty);
            AssignmentNode2 allColumns = new(TextRange.Empty);
            allColumns.SetColumnKind(ColumnExpressionType.Standard);
            allColumns.Value = new FullyQualifiedNameNode(new SimpleName(StringResolver.GetString(-322505900), TextRange.Empty));
            selectList.Nodes.Add(allColumns);
            foreach (ColumnDefinitionNode2 column in columns)
            {
                AssignmentNode2 item = new(TextRange.Empty);
                item.SetColumnKind(ColumnExpressionType.Standard);
                item.Value = column.Collation;
                item.Target = column.Name;
                selectList.Nodes.Add(item);
            }

            QuerySpecification query = new(TextRange.Empty) { GroupByClause = from, SelectClause = selectList };
            SelectStatement select = new(TextRange.Empty)
            {
                SelectClause = new QueryExpressionNode(TextRange.Empty) { Body = new QueryExpression2(TextRange.Empty) { Query = query } }
            };
            CreateViewStatement3 view = new(TextRange.Empty) { Name = new FullyQualifiedNameNode(new SimpleName(mappedName.AsString, TextRange.Empty)), Select = select };

            // The view is scripted and then reparsed, giving a tree with real text ranges and its
            // own lexer for the transformer below.
            BaseCompilationUnit unit = Api.ParseScript(new StringOutput().Script((AstNode)view), out BaseLexer lexer);
            if (((IReadOnlyCollection<AstNode>)unit.Statements).IsNullOrEmpty())
            {
                return null;
            }
            CreateViewStatement3 parsed = unit.Statements.Cast<Statement>().First() as CreateViewStatement3;
            // The reparsed tree is unbound, so the FROM name is marked as a resolved table, which
            // lets IsRewritableName treat it as one.
            parsed.Select.SelectClause.Body.Query.GroupByClause.TableSources.First().TableReference.Name
                .AssignInfo(new ContextInfo(table.TableName.FullName2, ResolvedKind.Resolved, ContextType.Table, (AstNode?)null));
            RefactorToFabricWarehouse transformer = new(lexer);
            // The view is transformed with an empty redirection map. The shared map now sends the
            // table to this view, so reusing it would rewrite the view's own FROM to point at the
            // view itself.
            TransformationOptions viewOptions = options with
            {
                Binder = ResolveSpecificBinder(options.Binder, table.Scope),
                RedirectionMap = new ConcurrentDictionary<FullyQualifiedName, FullyQualifiedName>()
            };
            // An empty transformation result still yields a view entry, with empty DDL.
            TranslatedStatement? translated = transformer.TransformStatement(parsed, Array.Empty<AlterTableStatement3>(), viewOptions, null).FirstOrDefault();
            return TranslatedStatement.Build(viewName, MetadataObjectType.View, translated?.Ddl ?? string.Empty);
        }

        /// <summary>
        /// Maps one data type. A column whose identity IsNonDefaultIdentity rejects gets a fixed
        /// replacement type. User-defined types are left alone. Any other type goes through
        /// MapDataType and is written back, with no edit when the mapping yields null.
        /// </summary>
        private IEnumerable<(string, TextRange)> TransformDataType(DataTypeReference dataType, HashSet<FullyQualifiedName> tempTableNames, TransformationOptions options)
        {
            if (dataType.ParentNode is ColumnDefinitionNode2 column)
            {
                FramePair? identity = column.Extra;
                if (identity != null && !IsNonDefaultIdentity(identity, out _, out _))
                {
                    return new SingleItemList<(string, TextRange)>(CreateReplaceEdit(dataType.TextRange, StringResolver.GetString(-322534869)));
                }
            }
            if (dataType.GetDataType() == DataType.UserDefined)
            {
                return Array.Empty<(string, TextRange)>();
            }
            DataTypeReference? mapped = MapDataType(dataType, dataType.ParentNode, tempTableNames, options.GetTypeMapper());
            if (mapped == null)
            {
                return Array.Empty<(string, TextRange)>();
            }
            StringOutput text = new();
            text.WriteConstraintClause(mapped);
            return new SingleItemList<(string, TextRange)>(CreateReplaceEdit(dataType.TextRange, text.ToString()));
        }

        /// <summary>
        /// Chooses the target type: the configured DataTypeMapper wins, and DataTypeNormalizer is
        /// used otherwise. The owner name is read from a variable or parameter declaration parent.
        /// </summary>
        private DataTypeReference? MapDataType(DataTypeReference dataType, AstNode parent, HashSet<FullyQualifiedName> tempTableNames, DataTypeMapper? mapper)
        {
            SimpleName? owner = parent switch
            {
                OptionFlagsNode flags => flags.Target,
                DeclaredTypeNode declared => declared.Identifier,
                _ => null
            };
            // Because && binds tighter than ||, mapping is skipped when the type is null, or when
            // it is NChar, NVarChar or NText and the owner name is among the temp-table names
            // gathered in RewriteStatement.
            bool skip = dataType == null
                || owner != null
                   && dataType.GetDataType() is DataType.NChar or DataType.NVarchar or DataType.NText
                   && tempTableNames.Contains(owner.FullName2);
            if (skip)
            {
                return null;
            }
            DataTypeReference? mapped = mapper?.MapType(dataType, null);
            if (mapped != null)
            {
                // The mapper's result is rebuilt from its type and its two children, so a new node
                // is written back.
                return DataTypeReference.Create(mapped.GetDataType(), mapped.FirstChild, mapped.SecondChild);
            }
            return DataTypeNormalizer.NormalizeDataType(dataType);
        }

        /// <summary>
        /// Trims the OPTION clause of every select. When a row-count SET precedes the select, it
        /// also limits rows: an existing TOP value is rewritten, and otherwise a limit is added.
        /// GetPrecedingDefault receives the select's start offset, and a null result means no limit
        /// applies.
        /// </summary>
        private IEnumerable<(string, TextRange)> TransformSelect(SelectStatement select, WrapperStatementNode[] setStatements, TransformationContext context)
        {
            List<(string, TextRange)> edits = new();
            if (select.QueryOption != null)
            {
                edits.AddRange(TransformOptionClause(select.QueryOption));
            }
            if (setStatements == null || setStatements.Length <= 0)
            {
                return edits;
            }
            SqlExpression? rowCount = GetPrecedingDefault(setStatements, select.StartOffset);
            if (rowCount == null)
            {
                return edits;
            }
            // The existing TOP value, when there is one, decides between rewriting that value and
            // adding a new limit clause.
            SqlExpression? top = select.SelectClause?.Body?.Query?.FromClause?.Condition;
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
        /// Applies the preceding row-count limit to every UPDATE and DELETE in the node set.
        /// Nothing is done when the statement has no row-count SET statements.
        /// </summary>
        private IEnumerable<(string, TextRange)> TransformUpdatesAndDeletes(AstNode[] nodes, WrapperStatementNode[] setStatements, TransformationContext context)
        {
            if (setStatements == null || setStatements.Length <= 0)
            {
                return Array.Empty<(string, TextRange)>();
            }
            List<(string, TextRange)> edits = new();
            foreach (UpdateStatement2 update in nodes.OfType<UpdateStatement2>().ToArray())
            {
                edits.AddRange(TransformUpdate(update, setStatements, context.AdditionalVars));
            }
            foreach (DeleteStatement delete in nodes.OfType<DeleteStatement>().ToArray())
            {
                edits.AddRange(TransformDelete(delete, setStatements, context.AdditionalVars));
            }
            return edits;
        }

        /// <summary>
        /// Limits an UPDATE by the preceding row count. update.With serves as the existing limit
        /// clause, and its Condition is the current value.
        /// </summary>
        private IEnumerable<(string, TextRange)> TransformUpdate(UpdateStatement2 update, WrapperStatementNode[] setStatements, HashSet<string> additionalVars)
        {
            List<(string, TextRange)> edits = new();
            if (setStatements == null || setStatements.Length <= 0)
            {
                return Array.Empty<(string, TextRange)>();
            }
            SqlExpression? rowCount = GetPrecedingDefault(setStatements, update.StartOffset);
            if (rowCount == null)
            {
                return Array.Empty<(string, TextRange)>();
            }
            edits.AddRange(RewriteTopClause(update, update.With, rowCount, additionalVars));
            return edits;
        }

        /// <summary>
        /// Limits a DELETE by the preceding row count. delete.WithClause serves as the existing
        /// limit clause, and its Condition is the current value.
        /// </summary>
        private IEnumerable<(string, TextRange)> TransformDelete(DeleteStatement delete, WrapperStatementNode[] setStatements, HashSet<string> additionalVars)
        {
            List<(string, TextRange)> edits = new();
            if (setStatements == null || setStatements.Length <= 0)
            {
                return Array.Empty<(string, TextRange)>();
            }
            SqlExpression? rowCount = GetPrecedingDefault(setStatements, delete.StartOffset);
            if (rowCount == null)
            {
                return Array.Empty<(string, TextRange)>();
            }
            edits.AddRange(RewriteTopClause(delete, delete.WithClause, rowCount, additionalVars));
            return edits;
        }

        /// <summary>
        /// Replaces an existing TOP value with the resolved limit. When the limit is dynamic, the
        /// variable assignment is inserted on its own line before the statement. With no limit, the
        /// existing TOP is already the smaller value and stays.
        /// </summary>
        private IEnumerable<(string, TextRange)> RewriteTopExpression(Statement statement, SqlExpression top, SqlExpression rowCount, HashSet<string> additionalVars)
        {
            List<(string, TextRange)> edits = new();
            SqlExpression? rowCountValue = UnwrapParentheses(rowCount);
            SqlExpression? topValue = UnwrapParentheses(top);
            (Statement? assignment, SqlExpression? limit) = ResolveRowCount(rowCountValue, topValue, additionalVars);
            if (assignment != null)
            {
                string script = new StringOutput().Script((AstNode)assignment);
                edits.Add((script + Environment.NewLine, new TextRange(statement.StartOffset, statement.StartOffset)));
            }
            if (limit == null)
            {
                return edits;
            }
            StringOutput text = new();
            text.WriteExpression(limit);
            edits.Add(CreateReplaceEdit(top.TextRange, text.ToString()));
            return edits;
        }

        /// <summary>
        /// Writes the limit in parentheses after a fixed prefix. It replaces the existing clause
        /// when there is one, and otherwise is inserted six characters after the statement's start.
        /// </summary>
        private IEnumerable<(string, TextRange)> RewriteTopClause(Statement statement, ToggleOptionNode? clause, SqlExpression rowCount, HashSet<string> additionalVars)
        {
            List<(string, TextRange)> edits = new();
            SqlExpression? rowCountValue = UnwrapParentheses(rowCount);
            SqlExpression? topValue = UnwrapParentheses(clause?.Condition);
            (Statement? assignment, SqlExpression? limit) = ResolveRowCount(rowCountValue, topValue, additionalVars);
            if (assignment != null)
            {
                string script = new StringOutput().Script((AstNode)assignment);
                edits.Add((script + Environment.NewLine, new TextRange(statement.StartOffset, statement.StartOffset)));
            }
            if (limit != null)
            {
                int position = statement.StartOffset + 6;
                TextRange range = clause?.TextRange ?? new TextRange(position, position);
                StringOutput text = new();
                text.WriteExpression(WrapInParentheses(limit));
                edits.Add((StringResolver.GetString(-322571593) + text.ToString(), range));
            }
            return edits;
        }

        /// <summary>
        /// Decides the effective row limit from the row-count value and an optional existing limit.
        /// When both are integer literals, 100 against a TOP of 50 keeps the 50 with no edit, and
        /// 10 against 50 gives 10. A literal with no TOP gives that literal. When either value is
        /// not an integer literal, a fixed variable is registered for declaration, assigned the
        /// expression from BuildRowCountCase, and used as the limit.
        /// </summary>
        private (Statement?, SqlExpression?) ResolveRowCount(SqlExpression? rowCount, SqlExpression? top, HashSet<string> additionalVars)
        {
            bool dynamic = false;
            int topValue = 0;
            int rowCountValue = 0;
            bool rowCountIsNumber = rowCount is NumericLiteral rowCountLiteral && int.TryParse(rowCountLiteral.GetName(), out rowCountValue);
            bool topIsNumber = top is NumericLiteral topLiteral && int.TryParse(topLiteral.GetName(), out topValue);
            if (!rowCountIsNumber || top != null && !topIsNumber)
            {
                dynamic = true;
            }
            if (!dynamic && (rowCountValue == 0 || top != null && topValue <= rowCountValue))
            {
                return (null, null);
            }
            if (dynamic)
            {
                additionalVars.Add(StringResolver.GetString(-322571606));
                Statement assignment = CreateAssignment<WrapperStatementNode>(BuildRowCountCase(rowCount, top), StringResolver.GetString(-322571606));
                return (assignment, SimpleName.Create(StringResolver.GetString(-322571606)));
            }
            return (null, rowCount);
        }

        /// <summary>
        /// The conditions are row count = 0 and, when a limit exists, row count &gt; limit. The
        /// results are int.MaxValue (2147483647) and the limit, in the same order, with the row
        /// count as the lead item. A zero row count therefore maps to int.MaxValue.
        /// </summary>
        private static ClauseListNode4 BuildRowCountCase(SqlExpression rowCount, SqlExpression? top)
        {
            ClauseListNode4 node = new(TextRange.Empty) { LeadItem = rowCount };
            node.Items.Add(BinaryExpression2.Create(rowCount, OperatorType.Equality, NumericLiteral.FromValue(0)));
            if (top != null)
            {
                node.Items.Add(BinaryExpression2.Create(rowCount, OperatorType.GreaterThan, top));
            }
            node.OtherItems.Add(NumericLiteral.FromValue(int.MaxValue));
            if (top != null)
            {
                node.OtherItems.Add(top);
            }
            return node;
        }

        /// <summary>
        /// Keeps only LABEL options. A clause with no labels is commented out, a mix is rewritten
        /// with the labels alone, and a clause holding only labels is unchanged. Example: three
        /// options of which one is a label become a clause holding just that label.
        /// </summary>
        private IEnumerable<(string, TextRange)> TransformOptionClause(OptionClause clause)
        {
            List<(string, TextRange)> edits = new();
            QueryOptionNode[] labels = clause.Options.Where(a => a.GetOptionType() == QueryOptionType.Label).ToArray();
            if (labels.Length == 0)
            {
                edits.Add(CreateCommentEdit(clause.TextRange));
            }
            else if (labels.Length < clause.Options.Count)
            {
                OptionClause kept = new(clause.TextRange);
                kept.Options.AddRange(labels);
                string text = new Parser.TSQL.Base.StringOutput().FormatOptionClause(kept);
                edits.Add(CreateReplaceEdit(clause.TextRange, text));
            }
            return edits;
        }

        /// <summary>
        /// Parameter defaults are commented out and re-created as a SET at the start of the body,
        /// assigning each parameter a call over the parameter and its default. The SET goes five
        /// characters into a leading block, or else before the first statement, with a fixed
        /// separator in each case. Procedure options are commented out, as is a trailing statement
        /// with no expression, whether it ends the body or a single enclosing block.
        /// </summary>
        private IEnumerable<(string, TextRange)> TransformProcedure(CreateProcedureStatement procedure)
        {
            List<(string, TextRange)> edits = new();
            OptionFlagsNode[] defaults = procedure.ProcedureParameters.Where(a => a.Value != null).ToArray();
            OwnedList<Statement> statements = procedure.Statements;
            foreach (OptionFlagsNode parameter in defaults)
            {
                // The range runs from the end of parameter.Source to the end of the default value,
                // so only the trailing default text is commented out.
                TextRange defaultRange = new(parameter.Source.EndOffset, parameter.Value.EndOffset);
                edits.Add(CreateCommentEdit(defaultRange));
                QueryOptionsNode call = new(TextRange.Empty) { Name = new FullyQualifiedNameNode(new SimpleName(StringResolver.GetString(-322561641), TextRange.Empty)) };
                call.Options.Add(new WrappedNode6(TextRange.Empty) { Operand = parameter.Target });
                call.Options.Add(new WrappedNode6(TextRange.Empty) { Operand = parameter.Value });
                WrapperStatementNode assignment = new(TextRange.Empty);
                assignment.SetSetKind(SetType.LocalVarOperation);
                assignment.SetAssignmentKind(AssignmentOperatorType.Assignment);
                assignment.LanguageLiteral = parameter.Target;
                assignment.AnsiNullsOption = call;
                string text = Parser.TSQL.Base.StringOutput.FormatStatement(assignment).TrimEnd();
                int start = statements[0].StartOffset;
                if (statements.FirstOrDefault() is StatementBlock3 block)
                {
                    int position = block.StartOffset + 5;
                    edits.Add((StringResolver.GetString(-322571557) + text, new TextRange(position, position)));
                }
                else if (statements.Any)
                {
                    edits.Add((text + StringResolver.GetString(-322571557), new TextRange(start, start)));
                }
            }
            OptionListNode2? procedureOptions = procedure.Options;
            if (procedureOptions != null && procedureOptions.Items.Count != 0)
            {
                edits.Add(CreateCommentEdit(procedureOptions.TextRange));
            }
            if (statements.Last() is SingleExpressionStatement last && last.Expression == null)
            {
                edits.Add(CreateCommentEdit(last.TextRange));
            }
            if (statements != null && statements.Count == 1 && statements[0] is StatementBlock3 body
                && body.Statements.Last() is SingleExpressionStatement inner && inner.Expression == null)
            {
                edits.Add(CreateCommentEdit(inner.TextRange));
            }
            return edits;
        }

        /// <summary>
        /// A view's explicit column list is commented out when it has entries.
        /// </summary>
        private IEnumerable<(string, TextRange)> TransformViewColumns(CreateViewStatement3 view)
        {
            List<(string, TextRange)> edits = new();
            ExpressionList? columns = view.ColumnSpec;
            if (columns != null && columns.Entries.Count != 0)
            {
                edits.Add(CreateCommentEdit(columns.TextRange));
            }
            return edits;
        }

        /// <summary>
        /// Comments out the keyword range that RemoveKeywordBefore finds before a fixed marker,
        /// when present, and always comments out the view's Query range.
        /// </summary>
        private IEnumerable<(string, TextRange)> TransformCreateView(CreateViewStatement view)
        {
            List<(string, TextRange)> edits = new();
            if (RemoveKeywordBefore(view, StringResolver.GetString(-322526236), StringResolver.GetString(-322528254), out TextRange range))
            {
                edits.Add(CreateCommentEdit(range));
            }
            edits.Add(CreateCommentEdit(view.Query.TextRange));
            return edits;
        }

        /// <summary>
        /// Rewrites a rename as an execution of a fixed procedure with two quoted arguments: the
        /// old name, preferring the binder's resolved name over the written one, and then the new
        /// name. Database, table and column renames are handled, and any other kind gets no edit.
        /// </summary>
        private IEnumerable<(string, TextRange)> TransformRename(RenameStatementNode rename)
        {
            List<(string, TextRange)> edits = new();
            ExecuteAsStatement execute = new(rename.TextRange) { Options = FullyQualifiedNameNode.CreateFromObject(StringResolver.GetString(-322571569)) };
            switch (rename.GetRenameKind())
            {
                case RenameType.Database:
                    string database = rename.SchemaNode.Info?.EndReference?.Name.AsString ?? rename.SchemaNode.Name;
                    execute.Arguments.AddRange(BuildBracketedNames(database, rename.DatabaseNode.AsString));
                    break;
                case RenameType.Table:
                    string table = rename.TargetName.Info?.EndReference?.Name.AsString ?? rename.TargetName.ToDottedName();
                    execute.Arguments.AddRange(BuildBracketedNames(table, rename.SourceName.AsString));
                    break;
                case RenameType.TableColumn:
                    string column = rename.TargetNode.Info?.EndReference?.Name.AsString ?? rename.TargetNode.Name;
                    execute.Arguments.AddRange(BuildBracketedNames(column, rename.SourceNode.AsString));
                    break;
                default:
                    return Array.Empty<(string, TextRange)>();
            }
            string text = new StringOutput().Script((AstNode)execute).TrimEnd();
            edits.Add(CreateReplaceEdit(rename.TextRange, text));
            return edits;
        }

        /// <summary>
        /// Replaces the call with a nested call expression taken modulo 100000, so the magnitude of
        /// the result stays below 100000.
        /// </summary>
        private IEnumerable<(string, TextRange)> RewriteUnsupportedFunction(QueryOptionsNode call)
        {
            List<(string, TextRange)> edits = new();
            if (call == null)
            {
                return Array.Empty<(string, TextRange)>();
            }
            BinaryExpression2 replacement = new(TextRange.Empty)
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
            replacement.SetOperatorType(OperatorType.Modulo);
            // Inside a binary or unary expression the replacement is wrapped in a
            // DelegatingExpression, so the modulo stays grouped as a single operand.
            if (call.ParentNode is BinaryExpression2 or UnaryExpression3)
            {
                DelegatingExpression wrapped = new(TextRange.Empty) { Inner6 = replacement };
                StringOutput text = new();
                text.WriteExpression(wrapped);
                edits.Add(CreateReplaceEdit(call.TextRange, text.ToString()));
            }
            else
            {
                StringOutput text = new();
                text.WriteExpression(replacement);
                edits.Add(CreateReplaceEdit(call.TextRange, text.ToString()));
            }
            return edits;
        }

        /// <summary>
        /// Statement kinds that are commented out as a whole, plus executions of banned modules.
        /// CREATE INDEX, DROP INDEX and ALTER INDEX statements belong here too.
        /// </summary>
        private bool IsUnsupportedStatement(AstNode node) => node switch
        {
            CreateUserTypeStatement or FlaggedStatement3 or AlterDatabaseStatement or AlterServerRoleStatement or MultiPartStatement3
                or WrappedStatement5 or DbccStatement2 or AlterStatement or GroupedItemsStatement or CreateExternalTableStatement
                or StatementWrapper2 or CreateIndexStatement2 or DropIndexStatement or AlterIndexStatement => true,
            ExecuteAsStatement execute when IsBannedModuleExecution(execute) => true,
            _ => false
        };

        private bool IsBannedModuleExecution(ExecuteAsStatement execute)
        {
            return execute.Options != null && BannedModules.Contains(execute.Options.GetObjectName4());
        }

        /// <summary>
        /// Filters the nodes that RewriteStatement works on. Arms are tested in order, so the arms
        /// for unqualified unsupported calls and rewritable names take precedence over the general
        /// SqlExpression arm that rejects other expressions. Row-count SET statements are admitted
        /// only when FormatOnlyOption is present, and executions only for banned modules or
        /// temp-table declarations.
        /// </summary>
        private bool IsRewriteCandidate(AstNode node, Statement statement, TransformationOptions options)
        {
            return node switch
            {
                StatementAndBlockNode or CreateTableStatement6 or SelectStatement or InsertStatement or UpdateStatement2 or DropStatement
                    or CompoundStatement2 or DeleteStatement or MergeStatement8 or DataTypeReference or CreateIndexStatement2
                    or AlterIndexStatement or NamedObjectReference or DerivedTableNode or DropIndexStatement => true,
                SqlExpression { Inner: not null } => true,
                QueryOptionsNode { Name: { } name } when !name.HasSchema() && UnsupportedFunctions.Contains(name.GetObjectName4()) => true,
                FullyQualifiedNameNode name when IsRewritableName(name) => true,
                SqlExpression => false,
                CreateUserTypeStatement or FlaggedStatement3 or AlterDatabaseStatement or AlterServerRoleStatement or MultiPartStatement3
                    or WrappedStatement5 or DbccStatement2 or AlterStatement or GroupedItemsStatement or CreateExternalTableStatement
                    or StatementWrapper2 => true,
                ExecuteAsStatement execute when IsRewritableExecute(execute) => true,
                OptionFlagsNode or DeclaredTypeNode or RenameStatementNode or IfElseStatement or ConditionalStatement7 or SingleExpressionStatement => true,
                WrapperStatementNode set when set.GetSetKind() == SetType.RowCount && set.FormatOnlyOption != null => true,
                _ => false
            };

            bool IsRewritableExecute(ExecuteAsStatement execute) => IsBannedModuleExecution(execute) || IsTempTableDeclaration(execute);

            // A name qualifies when it refers to a table (created in a statement, or bound and not
            // an alias) and is not redirected, except inside CREATE TABLE. It also qualifies when
            // it carries a database on a table-like reference, a schema on a column or alias, or
            // is an unqualified reference to an alias, or when its resolved name equals its
            // effective name but is written differently. The non-short-circuit | and & operators
            // evaluate every check.
            bool IsRewritableName(FullyQualifiedNameNode name)
            {
                bool notRedirected = !options.RedirectionMap.ContainsKey(name.FullName2) || statement is CreateTableStatement6;
                bool isCreatedTable = name.Info?.EndReference?.Construct is CreateTableStatement6;
                bool isTable = name.Info?.EndReference?.Type == ContextType.Table;
                bool notAlias = name.Info?.Type != ContextType.DatasetAlias;
                bool hasDatabase = name != null && name.DatabaseIdentifier != null && name.Info?.EndReference != null
                    && TableContextTypes.Contains(name.Info.EndReference.Type);
                bool hasSchemaOnColumn = name != null && name.SchemaIdentifier != null
                    && name.Info?.EndReference?.Type is ContextType.TableColumn or ContextType.DatasetAlias or ContextType.DataSetColumn;
                ContextInfo? end = name.Info?.EndReference;
                bool renamed = end != null && end.Name.Equals(GetEffectiveName(name)) && !end.Name.AsString.Equals(GetEffectiveName(name).AsString);
                bool aliasReference = name != null && !name.HasSchema() && name.Info?.ReferenceTo?.Type == ContextType.DatasetAlias;
                return (notRedirected && (isCreatedTable || isTable & notAlias)) | hasSchemaOnColumn | renamed | hasDatabase | aliasReference;
            }
        }

        internal static void ObserveColumnDefinition(ColumnDefinitionNode2 column)
        {
        }

        /// <summary>
        /// Wraps both names in the same fixed quote text as string literals, giving the two
        /// arguments that TransformRename passes.
        /// </summary>
        internal static FlaggedPairNode4[] BuildBracketedNames(string source, string target)
        {
            FlaggedPairNode4 first = new(TextRange.Empty) { Left = new QuotedStringLiteral(StringResolver.GetString(-322503847) + source + StringResolver.GetString(-322503847), TextRange.Empty) };
            FlaggedPairNode4 second = new(TextRange.Empty) { Left = new QuotedStringLiteral(StringResolver.GetString(-322503847) + target + StringResolver.GetString(-322503847), TextRange.Empty) };
            return [first, second];
        }
    }
}
