/*
 * Binds names in parsed scripts for one SQL dialect. Statement headers run first: every CTE name
 * is declared in the declaration scope, then object declarations (procedures, tables, views,
 * sequences and others) are dispatched to their own declaring routines. Statement bodies are then
 * walked, and each table source is dispatched by kind to a routine that declares its alias in the
 * current Scope and links it to the object it names through MakeReferenceTo. Built-in procedures
 * and functions are matched against the engine's name sets before user objects are tried. Static
 * helpers then query the bound tree, for the resolved name under a caret or the objects a
 * definition uses.
 */
using Meta;
using Parser.Base;
using Parser.Base.Binding;
using Parser.Base.Interfaces;
using Parser.Base.Interfaces.Ast;
using Parser.TSQL.Base;
using Parser.TSQL.Base.Ast;
using Parser.TSQL.Synapse.Ast;
using static Parser.TSQL.Base.BaseTSqlSemanticEngine;
using CompilationUnit = Parser.TSQL.Synapse.Ast.CompilationUnit;
using ContextInfo = Parser.Base.Binding.ContextInfo;
using System.Diagnostics.CodeAnalysis;
using Util;
using Util.Extensions;

using static Parser.Base.ResolvedKind;
using static Parser.Base.ContextType;
using System.Collections.Immutable;

namespace Parser.TSQL.Synapse.Binding
{
    /// <summary>
    /// Binds semantic symbols in a T-SQL syntax tree by resolving identifiers, assigning scope, and detecting semantic errors.
    /// </summary>
    public partial class SynapseBinder : Parser.Base.Binding.BaseBinder
    {
        /// <summary>
        /// Semantic errors added through AddError and handed out as a copy by GetErrors;
        /// ClearErrors clears other collections and leaves this list as it is.
        /// </summary>
        private readonly List<Parser.Base.Binding.SemanticError> syntaxErrors = new List<Parser.Base.Binding.SemanticError>();

        /// <summary>
        /// Returns true only when the executed name has no schema and its object name is in
        /// BuiltInProcedures; the name is then resolved as a built-in procedure and its arguments
        /// are bound. Schema-qualified names always return false, so the caller can go on and try
        /// user-defined procedures.
        /// </summary>
        private bool BindBuiltInProcedureCall(ExecuteAsStatement exec)
        {
            FullyQualifiedNameNode EE = exec.Options;
            if (!EE.HasSchema() && Parser.TSQL.Base.BaseTSqlSemanticEngine.BuiltInProcedures.Contains(EE.GetObjectName4().ToUpperInvariant()))
            {
                EE.ResolveObject(ResolvedKind.BuiltInProcedure, ContextType.Procedure);
                // The special procedure is handled only when it has exactly one argument and that
                // argument is a flagged pair: the left side is bound as an expression, and the
                // right side is registered as a parameter name instead of being looked up.
                if (EE.FullName2.NameIs("%security_scan") &&
                    (exec.Arguments != null) && (exec.Arguments.Count == 1) &&
                    (exec.Arguments[0] is FlaggedPairNode4 PI))
                {
                    BindNode(PI.Left);
                    PI.Right?.RegisterContext(ResolvedKind.ParameterName, ContextType.Parameter);
                }
                else
                {
                    // no useful context info to be had
                    exec.Arguments?.ForEach(p => { BindNode(p.Left); });
                }
                // True tells the caller the call is fully handled and needs no further resolution.
                return true;
            }

            return false;
        }

        /// <summary>
        /// Unlike BindBuiltInProcedureCall, this compares the whole name text, including any schema
        /// part, against BuiltInProcedures, and it acts only on a name that is already resolved. In
        /// that case it just replaces the resolved kind and binds each argument through
        /// BindWithoutParent.
        /// </summary>
        private bool MarkBuiltInProcedure(ExecuteAsStatement node)
        {
            // The name is upper-cased before the set lookup, so the casing used in the script does
            // not affect the match.
            var name = $"{node.Options.FullName2}".ToUpperInvariant();
            if (!Parser.TSQL.Base.BaseTSqlSemanticEngine.BuiltInProcedures.Contains(name))
                return false;

            // An unresolved name returns false before any argument is bound.
            if (!node.Options.IsResolved)
            {
                return false;
            }
            node.Options.Info.AssignKind(ResolvedKind.BuiltInProcedure);

            node.Arguments.ForEach(BindWithoutParent);

            return true;
        }

        /// <summary>
        /// Case-insensitive comparison against the one special procedure name, done on spans.
        /// </summary>
        private static bool IsSpecialFunctionName(string s) => s.EqInsensitive("%security_scan".AsSpan());

        /// <summary>
        /// Tries resolution strategies in a fixed order and stops at the first that succeeds. A
        /// call that a function-call, qualified-reference, column-reference or construct binder
        /// accepts is therefore never treated as a built-in, even when its name is in
        /// BuiltInFunctions. Only when all of them fail is the built-in set consulted.
        /// </summary>
        private bool ResolveFunctionCall(QueryOptionsNode call)
        {
            // Upper-cased once; only the final BuiltInFunctions lookup uses it.
            var name = call.Name.GetObjectName4().ToUpperInvariant();

            // TryResolveFunctionCall returns false at once for calls without arguments, so those
            // calls fall through to the strategies below.
            if (TryResolveFunctionCall(this, call))
            {
                return true;
            }

            if (BindQualifiedReference(this, call))
            {
                return true;
            }

            if (BindColumnReference(this, call))
            {
                return true;
            }

            if (BindConstructStatement(this, call))
            {
                return true;
            }

            // Unknown names return false and leave the call unresolved for the caller to handle.
            if (!Parser.TSQL.Base.BaseTSqlSemanticEngine.BuiltInFunctions.Contains(name))
            {
                return false;
            }

            // Only the work done by the constructor is used here; the created object is not
            // stored.
            new ContextInfo((INameNode)call.Name, ResolvedKind.BuiltInFunction, ContextType.Function, call);
            // Each argument is mapped to its expression and then bound, so arguments are bound
            // after the function name has been resolved.
            call.Options.Select(CachedDelegates.TableItemPredicates.GetExpressionAlt).ForEach(BindNode);
            return true;
        }

        /// <summary>
        /// Returns true only for an unqualified name found in BuiltInParameterlessFunctions, which
        /// it then resolves as a built-in parameterless function. A schema-qualified name is never
        /// treated as a built-in.
        /// </summary>
        private bool ResolveParameterlessFunction(FullyQualifiedNameNode functionName)
        {
            if (functionName.HasSchema())
            {
                return false;
            }

            // A name written in lower or mixed case is upper-cased before the lookup, so casing
            // does not change the result.
            var name = functionName.GetObjectName4().ToUpperInvariant();

            // Is it a Synapse built-in?
            if (!Parser.TSQL.Base.BaseTSqlSemanticEngine.BuiltInParameterlessFunctions.Contains(name))
            {
                return false; // nothing to do
            }

            functionName.ResolveObject(ResolvedKind.BuiltInParameterlessFunction, ContextType.Function);

            return true;
        }

        /// <summary>
        /// Binds the tested expression, then the optional query on the operator, then every operand
        /// in source order.
        /// </summary>
        private void BindCaseExpression(NegatableConditionNode condition)
        {
            BindNode(condition.Left);
            if (condition.Operator != null)
            {
                BindQueryExpression(condition.Operator, false);
            }

            foreach (SqlExpression operand in condition.Operands)
            {
                BindNode(operand);
            }
        }

        /// <summary>
        /// Binds the three parts in order: condition, then-branch, else-branch.
        /// </summary>
        private void BindBetweenOperands(TernaryExpression expression)
        {
            BindNode(expression.Condition);
            BindNode(expression.ThenBranch);
            BindNode(expression.ElseBranch);
        }

        private void BindBinaryOperands(BinaryPredicateNode predicate)
        {
            BindNode(predicate.LeftOperand);
            BindNode(predicate.RightOperand);
        }

        /// <summary>
        /// A null source list is allowed and binds nothing; each source is dispatched separately.
        /// </summary>
        private void BindTableSources(TableSourceList sources)
        {
            if (sources == null)
            {
                return;
            }

            foreach (TableSourceNode source in sources.TableSources)
            {
                BindTableSource(source);
            }
        }

        /// <summary>
        /// The left side is always bound before the right, so aliases the left side declares are
        /// already in scope when the right side is bound. Only join kinds that carry a condition
        /// bind join.Target, and they bind it after both sides so it can refer to aliases from
        /// either one. Any other join kind throws.
        /// </summary>
        private void BindJoinedTable(ContextMergeNode join)
        {
            switch (join.Modifier.GetJoinType())
            {
                case TableJoinType.CrossApply:
                case TableJoinType.CrossJoin:
                case TableJoinType.OuterApply:
                    BindTableSource(join.Left);
                    BindTableSource(join.Right);
                    return;

                case TableJoinType.FullOuterJoin:
                case TableJoinType.InnerJoin:
                case TableJoinType.LeftOuterJoin:
                case TableJoinType.RightOuterJoin:
                    BindTableSource(join.Left);
                    BindTableSource(join.Right);
                    BindNode(join.Target);
                    return;

                default:
                    throw new ArgumentOutOfRangeException();
            }
        }

        /// <summary>
        /// Dispatches on the source kind to the matching binder, passing the node property that
        /// holds that kind's data. A null source is ignored, and an unrecognised kind throws
        /// ArgumentOutOfRangeException.
        /// </summary>
        private void BindTableSource(TableSourceNode source)
        {
            if (source == null)
            {
                return;
            }

            switch (source.GetSourceType())
            {
                case TableSourceType.TableNameAlias:
                    BindTableNameAlias(source.TableReference);
                    return;

                case TableSourceType.Rowset:
                    BindRowsetTable(source.OptionClause);
                    return;

                case TableSourceType.FullTextSearchFunction:
                    BindFullTextSearchTable(source.JoinHints);
                    return;

                case TableSourceType.UserDefinedFunction:
                    BindUserDefinedFunctionTable(source.PivotClause);
                    return;

                case TableSourceType.OpenJson:
                    BindOpenJsonTable(source.TailClause);
                    return;

                case TableSourceType.OpenXml:
                    BindOpenXmlTable(source.UnpivotClause);
                    return;

                case TableSourceType.DerivedTable:
                    BindDerivedTable(source.SampleClause);
                    return;

                case TableSourceType.JoinedTable:
                    BindJoinedTable(source.JoinedTable);
                    return;

                case TableSourceType.Pivot:
                    BindPivotTable(source.HintClause);
                    return;

                case TableSourceType.Unpivot:
                    BindUnpivotTable(source.ForClause);
                    return;

                case TableSourceType.Variable:
                    BindVariableTable(source.WhereClause);
                    return;

                case TableSourceType.VariableFunctionCall:
                    BindVariableFunctionCallTable(source.WithClause);
                    return;

                // A parenthesised join is bound exactly like a plain join, using its inner joined
                // table.
                case TableSourceType.ParenthesizedJoinedTable:
                    BindJoinedTable(source.OperandTable);
                    return;

                case TableSourceType.GenerateSeries:
                    BindGenerateSeriesTable(source.OrderClause);
                    return;

                case TableSourceType.Predict:
                    BindPredictTable(source.LockClause);
                    return;

                case TableSourceType.StringSplit:
                    BindStringSplitTable(source.AnnotationNode);
                    return;

                default:
                    throw new ArgumentOutOfRangeException();
            }
        }

        /// <summary>
        /// Binds both argument expressions. If an alias is present, it is declared as a table alias
        /// carrying one built-in ordinal item whose name comes from the string resolver, so
        /// references through the alias can find that item.
        /// </summary>
        private void BindStringSplitTable(AssignmentNode3 stst)
        {
            BindNode(stst.Second);
            BindNode(stst.Third);
            SimpleName alias = stst.Fourth;
            if (alias != null)
            {
                Scope.Declare(alias, ContextType.TableAlias, null)
                     .AddItem(new ContextInfo(new FullyQualifiedName(StringResolver.GetString(-322506442), false), ResolvedKind.BuiltIn, ContextType.Ordinal, null));
            }
        }

        /// <summary>
        /// Binds the referenced name, the first child and any column mappings, then declares the
        /// alias with no items attached.
        /// </summary>
        private void BindPredictTable(QuadPartNode pts)
        {
            BindNameReference(pts.Second);
            BindNode(pts.First);
            BindColumnMappings(pts.Fourth);
            SimpleName alias = pts.Third;
            if (alias != null)
            {
                Scope.Declare(alias, ContextType.TableAlias, null);
            }
        }

        /// <summary>
        /// A null mapping list is skipped.
        /// </summary>
        private void BindColumnMappings(ColumnListNode2 mappings)
        {
            if (mappings != null)
            {
                mappings.Columns.ForEach(BindColumnMapping);
            }
        }

        /// <summary>
        /// Binds both identifiers of the mapping; the part between them goes to BindNoOp.
        /// </summary>
        private void BindColumnMapping(JoinNode mapping)
        {
            BindIdentifier(mapping.Left);
            BindNoOp(mapping.Alias);
            BindIdentifier(mapping.Right);
        }

        /// <summary>
        /// Binds the three children in the order First, Third, Second.
        /// </summary>
        private void BindGenerateSeriesTable(TripleChildNode gsts)
        {
            BindNode(gsts.First);
            BindNode(gsts.Third);
            BindNode(gsts.Second);
        }

        private void BindVariableFunctionCallTable(ColumnSetNode a)
        {
        }

        private void BindVariableTable(BinaryOperandNode table)
        {
            SimpleName variable = table.LeftOperand;
            ContextInfo variableInfo = Scope.Find(variable.FullName2);
            if (variableInfo == null)
            {
                return;
            }

            if (table.RightOperand != null)
            {
                ContextInfo variableReference = new ContextInfo(variable, ResolvedKind.Variable, ContextType.TableReference, null);
                variableReference.MakeReferenceTo(variableInfo);
                ContextInfo aliasInfo = Scope.Declare(table.RightOperand, ContextType.TableReference, null);
                aliasInfo.MakeReferenceTo(variableInfo);
                aliasInfo.AddItems(variableInfo.Items);
                return;
            }

            Scope.Declare(variable, ContextType.TableReference, null);
            variable.Info.MakeReferenceTo(variableInfo);
        }

        private void BindOpenXmlTable(MultiPartNode a)
        {
            throw new TranspilationNotImplementedException("?", null);
        }

        /// <summary>
        /// A null node is ignored. Otherwise this binds the source expression and the owner
        /// identifier, then declares each listed output column.
        /// </summary>
        private void BindOpenJsonTable(TableOptionsNode5 open_json)
        {
            if (open_json == null)
            {
                return;
            }

            BindNode(open_json.Name);
            BindIdentifier(open_json.Owner);

            open_json.Options.ForEach(BindOpenJsonColumn);
        }

        /// <summary>
        /// The column is declared straight into the current scope as a Declared column, not as an
        /// item of an alias; its source part goes to BindNoOp.
        /// </summary>
        private void BindOpenJsonColumn(SelectClauseNode column)
        {
            ContextInfo columnInfo = new ContextInfo(column.Target, ResolvedKind.Declared, ContextType.Column, null);
            Scope.Declare(columnInfo);
            BindNoOp(column.Source);
        }

        /// <summary>
        /// Arguments are bound first. The alias is declared only when the call name is found as an
        /// object of type Function. With an alias, the alias becomes a table reference that points
        /// to the function and copies its items; without one, the call name itself is declared as a
        /// function and linked. In every other case BindDataSetColumnAlias handles the table.
        /// </summary>
        private void BindUserDefinedFunctionTable(TripleOperandNode table)
        {
            QueryOptionsNode call = table.Target;
            call.Options.ForEach(BindFunctionArgument);
            ContextInfo functionInfo = FindObject(call.Name.FullName2);
            if (functionInfo != null && functionInfo.Type == ContextType.Function)
            {
                if (table.First != null)
                {
                    ContextInfo aliasInfo = Scope.Declare(table.First, ContextType.TableReference, null);
                    aliasInfo.MakeReferenceTo(functionInfo);
                    aliasInfo.AddItems(functionInfo.Items);
                    return;
                }

                Scope.Declare((IFullName)call.Name, ContextType.Function, call);
                call.Name.Info.MakeReferenceTo(functionInfo);
                return;
            }

            BindDataSetColumnAlias(this, table);
        }

        private void BindFunctionArgument(WrappedNode6 argument)
        {
            BindNode(argument.Operand);
        }

        private void BindRowsetTable(CompoundNode a)
        {
        }

        /// <summary>
        /// Binds the body first: a subquery, the VALUES rows, or nothing for the DML kinds. Any
        /// unknown kind throws. An alias is declared only after that, so the body cannot see the
        /// alias it defines.
        /// </summary>
        private void BindDerivedTable(DerivedTableNode table)
        {
            // Carries the binder and the table into the per-column callbacks used below.
            var declarer = new ScopeDeclarer { Binder = this, DerivedTable = table };

            switch (table.GetDerivedTableType())
            {
                case DerivedTableType.Subquery:
                    BindQueryExpression(table.Part1, false);
                    break;

                case DerivedTableType.Values:
                    BindValuesRows(table.Part2);
                    break;

                case DerivedTableType.Delete:
                case DerivedTableType.Insert:
                case DerivedTableType.Merge:
                case DerivedTableType.Update:
                    break;

                default:
                    throw new ArgumentOutOfRangeException();
            }

            // Without an alias, the derived table's columns cannot be reached by name, so nothing
            // is declared.
            if (table.Part7 == null)
            {
                return;
            }

            Scope.Declare(table.Part7, ContextType.TableAlias, null);

            // For a subquery, the alias receives the contexts collected from the select list, and
            // every name in the explicit column list is declared. For VALUES, only the column list
            // is declared. DML kinds keep an alias with no items.
            switch (table.GetDerivedTableType())
            {
                case DerivedTableType.Subquery:
                    ContextInfo[] columns = CollectSelectContexts(table.Part1);
                    table.Part7.Info.AddItems(columns);
                    table.Items.ForEach(declarer.DeclareIdentifier);
                    return;

                case DerivedTableType.Values:
                    table.Items.ForEach(declarer.DeclareIdentifierAlt);
                    return;
            }
        }

        /// <summary>
        /// Every entry of every row is bound as an expression.
        /// </summary>
        private void BindValuesRows(EntryListNode3 values)
        {
            values.Entries.ForEach(row =>
            {
                BindNodes(row.Entries);
            });
        }

        /// <summary>
        /// Binds the language reference, then declares the result alias, if any, with two built-in
        /// columns, KEY and RANK, so that alias.KEY and alias.RANK resolve. After that it binds the
        /// search key, search value, options and each searched column.
        /// </summary>
        private void BindFullTextSearchTable(FullTextSearchNode ftsfTVS)
        {
            BindNameReference(ftsfTVS.Language);
            if (ftsfTVS.Query != null)
            {
                ContextInfo fts_tvs_result =
                    Scope.Declare(ftsfTVS.Query, ContextType.TableAlias, null);
                ContextInfo KeyScope = new ContextInfo(new FullyQualifiedName("KEY", false), ResolvedKind.BuiltIn, ContextType.Column, null);
                fts_tvs_result.AddItem(KeyScope);
                ContextInfo RankScope = new ContextInfo(new FullyQualifiedName("RANK", false), ResolvedKind.BuiltIn, ContextType.Column, null);
                fts_tvs_result.AddItem(RankScope);
            }

            BindNode(ftsfTVS.SearchKey);
            BindNode(ftsfTVS.SearchValue);
            BindNode(ftsfTVS.Options);
            ftsfTVS.Columns.ForEach(BindNameReference);
        }

        /// <summary>
        /// The table name is first looked up in the current scope and only then among database
        /// objects. A scope name such as a CTE therefore shadows a stored table with the same name.
        /// The name is declared as a table reference linked to what was found, and an alias is
        /// linked to that reference rather than to the object, forming the chain alias, then
        /// reference, then definition.
        /// </summary>
        private void BindTableNameAlias(NamedObjectReference a)
        {
            FullyQualifiedNameNode ide = a.Name;
            SimpleName alias_ = a.Alias;

            ContextInfo TabNameInfo = Scope.Find((INameNode)ide);

            TabNameInfo ??= FindObjectByName(ide);

            ContextInfo AliasScope =
                Scope.Declare((IFullName)ide, ContextType.TableReference, a);

            AliasScope.MakeReferenceTo(TabNameInfo);

            // The time clause is bound only when present, after the table reference is declared.
            if (a.Schema != null)
            {
                BindSystemTimePeriod(a.Schema);
            }

            if (alias_ == null)
            {
                return;
            }

            Scope.Declare(alias_, ContextType.TableAlias, null).MakeReferenceTo(AliasScope);
        }

        /// <summary>
        /// Binds the expressions carried by each period kind. The All kind carries none, and an
        /// unknown kind throws.
        /// </summary>
        private void BindSystemTimePeriod(SystemTimePeriod systemTime)
        {
            if (systemTime == null)
            {
                return;
            }

            switch (systemTime.GetPeriodType())
            {
                case SystemTimeType.AsOf:
                    BindNode(systemTime.StartColumn);
                    break;

                case SystemTimeType.All:
                    break; // no further detail

                case SystemTimeType.Between:
                    BindNode(systemTime.EndColumn);
                    BindNode(systemTime.RetentionPeriod);
                    break;

                case SystemTimeType.ContainedIn:
                    BindNode(systemTime.HistoryTable);
                    BindNode(systemTime.PeriodName);
                    break;

                case SystemTimeType.FromTo:
                    BindNode(systemTime.PeriodStart);
                    BindNode(systemTime.PeriodEnd);
                    break;

                default:
                    throw new ArgumentOutOfRangeException();
            }
        }

        /// <summary>
        /// Binds the source, then the pivot expression and name. The pivot alias goes into the
        /// scope of the nearest enclosing select, or failing that a view statement, not into the
        /// current Scope. When neither ancestor exists, no alias is declared and the generated
        /// columns are not added.
        /// </summary>
        private void BindPivotTable(ThreePartNode2 a)
        {
            BindTableSource(a.Source);
            WithClauseNode p = a.Target;
            BindNode(p.Primary);
            BindNameReference(p.Name);

            Scope s = a.FindParentOfType<SelectStatement>()?.Scope
                      ?? a.FindParentOfType<CreateViewStatement3>()?.Scope;
            var pivotTableAlias =
                s?.Declare(a.Condition, ContextType.PivotTable, a);

            if (pivotTableAlias == null)
            {
                return;
            }

            // Each generated column is attached to the pivot alias as a built-in column, so
            // alias.column references resolve.
            p.Items.ForEach(gc =>
                {
                    ContextInfo n = new ContextInfo(gc, ResolvedKind.BuiltIn, ContextType.Column, null);
                    pivotTableAlias.AddItem(n);

                });
        }

        /// <summary>
        /// Binds the source table, then the name held in the clause footer.
        /// </summary>
        private void BindUnpivotTable(UnpivotClause2 a)
        {
            BindTableSource(a.First);
            BlockNode p = a.Second;
            BindNameReference(p.Footer);
        }

        /// <summary>
        /// A null block is skipped.
        /// </summary>
        private void BindStatementBodies2(StatementBlock3 block)
        {
            if (block == null)
            {
                return;
            }

            BindStatementBodies(block.Statements);
        }

        /// <summary>
        /// Switches Scope to the procedure's own scope, which holds the parameters declared by
        /// DeclareProcedure, before binding the body. Scope still points there when this returns.
        /// </summary>
        private void BindScopedBody(CreateProcedureStatement stmt)
        {
            Scope = stmt.Scope;
            BindStatementBodies(stmt.Statements);
        }

        /// <summary>
        /// Declares the procedure name and enters its scope, declares every parameter in that scope
        /// and attaches it to the procedure's info. PopScope sits in finally, so a failing
        /// parameter declaration cannot leave the scope stack one level too deep.
        /// </summary>
        private void DeclareProcedure(CreateProcedureStatement proc)
        {
            ContextInfo info =
                DeclareObjectAndEnterScope((IFullName)proc.ProcedureName, proc, ContextType.Procedure);

            try
            {
                foreach (OptionFlagsNode prm in proc.ProcedureParameters)
                {
                    ContextInfo pinfo = DeclareParameter(prm);
                    info.AddParameter(pinfo);
                }
            }
            finally
            {
                PopScope();
            }
        }

        /// <inheritdoc />
        public override void BindObjectDeclarationHeader(IObjectDeclaration statement)
        {
            // The schema is saved and restored in finally, so neither a handler's change to
            // CurrentSchema nor an exception carries over to the next statement. Declaration types
            // not matched below are ignored.
            var schema = CurrentSchema;

            try
            {
                switch (statement)
                {
                    case CreateSequenceStatement2 sequence:
                        DeclareDatabaseObject(sequence);
                        return;

                    case CreateTableStatement6 table:
                        BindTableDefinition(table);
                        return;

                    case CreateExternalTableStatement external:
                        BindExternalTable(external);
                        return;

                    case CreateViewStatement3 view:
                        BindViewDefinition(view);
                        return;

                    case CreateViewStatement tableAsSelect:
                        BindTableAsSelect(tableAsSelect);
                        return;

                    case CreateProcedureStatement proc:
                        DeclareProcedure(proc);
                        return;

                    case CreateFunctionStatement function:
                        BindRoutineDeclaration(function);
                        return;

                    case CreateTriggerStatement trigger:
                        BindObjectWithScope(trigger);
                        return;

                    case CreateSynonymStatement synonym:
                        BindSequenceDeclaration(synonym);
                        return;
                }
            }
            finally
            {
                CurrentSchema = schema;
            }
        }

        /// <summary>
        /// Declares the sequence name as a Sequence object through DeclareObjectAndEnterScope.
        /// </summary>
        private void DeclareDatabaseObject(CreateSequenceStatement2 stmt)
        {
            DeclareObjectAndEnterScope((IFullName)stmt.SequenceName, stmt, ContextType.Sequence);
            PopScope();
        }

        /// <summary>
        /// For each top-level CTE statement, declares its name and then the name of every CTE
        /// nested anywhere beneath it.
        /// </summary>
        private void DeclareCteNames(AstNode[] statementNodes)
        {
            foreach (SingleChildStatement4 stmt in statementNodes.OfType<SingleChildStatement4>())
            {
                DeclareCteName(stmt);
                foreach (var item in stmt.GetAllChildrenRecursivelyOfType<SingleChildStatement4>())
                {
                    DeclareCteName(item);
                }
            }
        }

        /// <summary>
        /// The name is declared in the declaration scope returned by GetDeclarationScope, not
        /// necessarily the current Scope.
        /// </summary>
        internal void DeclareCteName(SingleChildStatement4 cte)
        {
            GetDeclarationScope().Declare(cte.Body, ContextType.CommonTableExpression, null);
        }

        /// <inheritdoc />
        protected override void BindStatementHeaders(IEnumerable<AstNode> statementNodes)
        {
            // A Statement array is used as it is; any other sequence is copied once, because it is
            // enumerated twice, here and in the base call.
            AstNode[] statements = statementNodes as Parser.TSQL.Base.Ast.Statement[];
            AstNode[] nodes = statements ?? statementNodes.ToArray();

            // Every CTE, whether top-level or nested at any depth, is declared before the base
            // class binds any header, so those names already exist when headers are bound.
            foreach (AstNode node in nodes)
            {
                if (node is SingleChildStatement4 cte)
                {
                    DeclareCteName(cte);
                }

                foreach (SingleChildStatement4 child in node.GetAllChildrenRecursivelyOfType<SingleChildStatement4>())
                {
                    DeclareCteName(child);
                }
            }

            base.BindStatementHeaders(nodes);
        }

        /// <summary>
        /// Identifier comparison follows the rules of the current context manager.
        /// </summary>
        internal bool IsSameIdentifier(string s, SimpleName simple_name) => Context.IsSameIdentifier(s, simple_name);

        /// <summary>
        /// ToArray returns a copy, so callers cannot change the stored list.
        /// </summary>
        internal Parser.Base.Binding.SemanticError[] GetErrors() => syntaxErrors.ToArray();

        private void AddError(Parser.Base.Binding.SemanticError err) => syntaxErrors.Add(err);

        /// <inheritdoc />
        public override void EnterChildContext()
        {
            // The new manager takes the current one as its parent. The cast throws if Context is
            // some other manager type.
            Context = new SynapseContextManager((SynapseContextManager)Context);
        }

        /// <summary>
        /// Clear unknowns and ambiguities from previous runs
        /// </summary>
        public void ClearErrors()
        {
            // Null-conditional calls, because these collections may never have been created.
            _unknowns?.Clear();
            _ambiguities?.Clear();
        }

        /// <summary>
        /// Returns info about the object at caret position (if any)
        /// </summary>
        /// <param name="compilationUnit"></param>
        /// <param name="offset"></param>
        /// <returns></returns>
        public static ContextInfo GetInfoAtOffset(CompilationUnit compilationUnit, int offset)
        {
            // A null unit or a null statement list gives an empty sequence, so the method returns
            // null. Cast throws if any element is not a Statement.
            var statements = compilationUnit?.Statements?.Cast<Statement>()
                             ?? Array.Empty<Statement>();

            foreach (Statement statement in statements)
            {
                // A fresh visitor is used for each statement, so results never mix across
                // statements.
                var visitor = new NamesAtOffsetVisitor { Offset = offset, Results = new List<AstNode>(2) };
                statement.AcceptChildren(ref visitor);

                // Statements with nothing at the offset are skipped. The first statement that has
                // a hit decides the answer, and later statements are never visited.
                if (visitor.Results.Count == 0)
                {
                    continue;
                }

                // More than one node at the offset is ambiguous, so null is returned.
                if (visitor.Results.Count > 1)
                {
                    return null;
                }

                var name = visitor.Results[0] as INameNode;
                // Only a resolved name node yields info; any other node, or an unresolved name,
                // yields null.
                return name is { IsResolved: true } ? name.Info : null;
            }

            return null;
        }

        /// <summary>
        /// Resolve external references in user-defined object definition
        /// </summary>
        /// <param name="stmt">Statement defining a user-defined database object</param>
        /// <returns>Referenced objects and their types</returns>
        public static IEnumerable<TypedQualifiedName> GetExternalReferences(
            Statement stmt)
        {
            // Throws if the statement does not declare an object.
            var name = ((IObjectDeclaration)stmt).DeclaredName.FullName2;

            // Takes every resolved qualified name under the statement, drops built-in functions,
            // and removes duplicate infos so several references to one object give a single entry.
            // It also drops the definition's own name, so a routine that calls itself does not
            // list itself. The query is lazy and runs only when enumerated.
            return
                stmt.GetAllChildrenRecursivelyOfType<FullyQualifiedNameNode>()
                    .Where(a => a?.IsResolved == true)
                    .Select(a => a.Info)
                    .Where(a => a.ResolvedAs !=
                                ResolvedKind.BuiltInFunction)
                    .Where(a => a.ResolvedAs !=
                                ResolvedKind.BuiltInFunction)
                    .Distinct()
                    .Where(a => a.Name != name)
                    .Select(a => new TypedQualifiedName { Name = a.Name, Type = a.Type });
        }

        /// <summary>
        /// Binds the single child as a name reference.
        /// </summary>
        private void BindResultExpression(ChildStatement2 stmt)
        {
            BindNameReference(stmt.Child);
        }

        private void BindExpressionList(WrappedStatement7 stmt)
        {
            BindIdentifier(stmt.Expression);
        }

        /// <summary>
        /// Binds every identifier held in the statement's block list.
        /// </summary>
        private void BindDeclareStatement(ConditionalBlockStatement2 stmt)
        {
            BindIdentifiers(stmt.Blocks);
        }

        private void BindAssignment(OptionalStatement stmt)
        {
            BindIdentifier(stmt.Body);
        }

        private void BindSetValue(NamedFlagStatement stmt)
        {
            BindIdentifier(stmt.NameNode);
        }

        /// <summary>
        /// Statement kinds with nothing to bind get empty overloads.
        /// </summary>
        private static void NoOpBind(WrappedStatement3 node) { }
        private static void NoOpBind(WrappedValueStatement node) { }
        private static void NoOpBind(ClauseStatement node) { }
        private static void NoOpBind(ContentStatement node) { }
        private static void NoOpBind(WrappedStatement6 node) { }
        private static void NoOpBind(WrapperStatement2 node) { }
        private static void NoOpBind(WrapperStatement6 node) { }
        private static void NoOpBind(WrappedStatement4 node) { }
        private static void NoOpBind(ChildStatement node) { }
        private static void NoOpBind(OptionStatement3 node) { }

        /// <summary>
        /// Each option is resolved as a database through the cached delegate.
        /// </summary>
        private void ResolveDatabaseOptions(OptionStatement2 stmt)
        {
            stmt.Options.ForEach(CachedDelegates.TableItemPredicates.ResolveDatabase);
        }

        private static void NoOpBind(ItemListStatement2 node) { }
        private static void NoOpBind(StatementHolderNode node) { }
        private static void NoOpBind(ReturnStatementNode node) { }
        private static void NoOpBind(SingleChildStatement3 node) { }
        private static void NoOpBind(ExpressionStatement node) { }
        private static void NoOpBind(CompoundStatement7 node) { }
        private static void NoOpBind(WrapperStatement4 node) { }
        private static void NoOpBind(SingleChildStatement node) { }
        private static void NoOpBind(DropEventNotificationStatement node) { }
        private static void NoOpBind(WrappedStatement10 node) { }
        private static void NoOpBind(ContractStatement node) { }
        private static void NoOpBind(TsqlWrapperStatement node) { }
        private static void NoOpBind(WrapperStatement9 node) { }

        /// <summary>
        /// Each name is given the RuntimeObject kind with a Function context directly, without any
        /// scope lookup.
        /// </summary>
        private void ResolveRuntimeNames(BlockStatement4 stmt)
        {
            stmt.Statements.ForEach(n => ResolveNameAs(n, ResolvedKind.RuntimeObject, ContextType.Function));
        }

        private static void NoOpBind(SingleNameStatement node) { }
        private static void NoOpBind(EmptyStatement3 node) { }
        private static void NoOpBind(WrappedStatement2 node) { }

        /// <summary>
        /// The child name is resolved as a partition function.
        /// </summary>
        private void ResolvePartitionFunction(OtherSingleChildStatement stmt)
        {
            BaseContextManager.ResolveAs(stmt.Child, ResolvedKind.PartitionFunction, ContextType.Function);
        }

        private static void NoOpBind(SingleOperandStatement2 node) { }

        /// <summary>
        /// Like ResolveRuntimeNames, but each name is given a Procedure context.
        /// </summary>
        private void ResolveProcedureNames(ItemListStatement3 stmt)
        {
            stmt.Items.ForEach(n => ResolveNameAs(n, ResolvedKind.RuntimeObject, ContextType.Procedure));
        }

        private static void NoOpBind(SingleChildStatement2 node) { }
        private static void NoOpBind(TargetStatement node) { }
        private static void NoOpBind(WrapperStatement7 node) { }
        private static void NoOpBind(SkipStatementNode node) { }
        private static void NoOpBind(BodyStatement node) { }
        private static void NoOpBind(ListStatementNode node) { }
        private static void NoOpBind(SingleExpressionStatement2 node) { }
        private static void NoOpBind(SingleOperandStatement node) { }
        private static void NoOpBind(FlagStatement2 node) { }
        private static void NoOpBind(StatementBlock node) { }
        private static void NoOpBind(TableListStatement node) { }
        private static void NoOpBind(ExpressionStatementNode node) { }
        private static void NoOpBind(WrappedStatement9 node) { }
        private static void NoOpBind(SingleNameStatement2 node) { }
        private static void NoOpBind(WrapperStatement8 node) { }
        private static void NoOpBind(ClauseNode3 node) { }
        private static void NoOpBind(ItemListStatement node) { }
        private static void NoOpBind(FlaggedStatement node) { }

        /// <summary>
        /// The trigger target is resolved through ResolveSequenceReference, with the statement
        /// passed along with the name.
        /// </summary>
        private void BindTriggerTarget(OptionStatement4 stmt)
        {
            ResolveSequenceReference(stmt.Target, stmt);
        }

        /// <summary>
        /// Each dropped name is given the RuntimeObject kind with a Trigger context.
        /// </summary>
        private void ResolveTriggerNames(DropTriggerStatement stmt)
        {
            stmt.Names.ForEach(n => ResolveNameAs(n, ResolvedKind.RuntimeObject, ContextType.Trigger));
        }

        private static void NoOpBind(OptionalStatement2 node) { }
        private static void NoOpBind(FlaggedStatement3 node) { }

        /// <summary>
        /// Each option is resolved as a view through the cached delegate.
        /// </summary>
        private void BindSynonymTargets(OptionStatement stmt)
        {
            stmt.Options.ForEach(CachedDelegates.TableItemPredicates.ResolveView);
        }

        private static void NoOpBind(StatementWrapper2 node) { }
        private static void NoOpBind(WrappedStatement5 node) { }
        private static void NoOpBind(WrappedStatement node) { }

        /// <summary>
        /// Calls without arguments return false at once. Otherwise each strategy runs only if the
        /// earlier ones failed. Whenever some strategy handles the call and leaves the name
        /// unresolved, the name is marked as a built-in function, so a handled call always ends
        /// with a resolved name. For example, if BindColumnReference accepts the call without
        /// resolving its name, the name still ends up as BuiltInFunction.
        /// </summary>
        internal static bool TryResolveFunctionCall(SynapseBinder binder, QueryOptionsNode call)
        {
            if (call.Options.Count == 0)
            {
                return false;
            }

            var name = call.Name.GetObjectName4().ToUpperInvariant();

            bool handled = BindFunctionArguments(binder, call, name);
            if (!handled)
            {
                handled = MatchesLiteralName(binder, call, name);
            }

            if (!handled)
            {
                handled = BindColumnReference(binder, call);
            }

            if (!handled)
            {
                handled = BindNamedClause(binder, call, name);
            }

            if (handled && !call.Name.IsResolved)
            {
                new ContextInfo((INameNode)call.Name, ResolvedKind.BuiltInFunction, ContextType.Function, null);
            }

            return handled;
        }
    }
}
