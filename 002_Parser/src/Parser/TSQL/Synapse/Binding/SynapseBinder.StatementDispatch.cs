/*
 * Builds name contexts for select lists and table sources, binds each statement by its concrete
 * type, and creates the frozen master context. Select collection starts at CollectSelectContexts,
 * unwraps nested query expressions down to a specification, and yields one ContextInfo per
 * select-list entry. Table collection walks each source and branches to joins, derived subqueries
 * or named tables; derived subqueries reuse the select path, and named tables are looked up in the
 * current Scope or the object catalog. BindStatementBody saves Scope, CurrentSchema and Master,
 * sets the statement's scope, dispatches to a binder method, counts any failure, and then restores
 * that state.
 */
using System;
using System.Collections.Generic;
using Parser.Base;
using Parser.Base.Binding;
using Parser.Base.Interfaces;
using Parser.Base.Interfaces.Ast;
using Parser.TSQL.Base;
using Parser.TSQL.Base.Ast;
using Util.Extensions;

namespace Parser.TSQL.Synapse.Binding;

public partial class SynapseBinder : BaseBinder
{
    /// <summary>
    /// Only node.Body is collected, and ToArray returns a new array, so callers never share the
    /// list built here.
    /// </summary>
    private ContextInfo[] CollectSelectContexts(QueryExpressionNode node)
    {
        var results = new List<ContextInfo>();
        results.AddRange(CollectQueryContexts(node.Body));
        return results.ToArray();
    }

    /// <summary>
    /// Recurses through Inner4 while Query is null, so each nesting level is peeled off until a
    /// level holding a QuerySpecification is reached. The chain must end in such a level: reaching
    /// a null Inner4 would throw when its Query is read.
    /// </summary>
    private ContextInfo[] CollectQueryContexts(QueryExpression2 query)
    {
        if (query.Query == null)
        {
            return CollectQueryContexts(query.Inner4);
        }

        return CollectFromSpecification(query.Query);
    }

    // Captures each select-list entry of the specification as a ContextInfo.
    private ContextInfo[] CollectFromSpecification(QuerySpecification spec)
    {
        // BindingState is a value type; it is passed by ref below, so any change BindNameReference
        // makes to its fields, including Results and Index, carries over to later columns of the
        // same select list.
        BindingState state = default;
        state.Query = spec;
        state.Binder = this;
        state.Results = new List<ContextInfo>();

        state.Results.Clear();

        // Index starts at 1 and this method never changes it; any advance per column happens
        // inside BindNameReference through the ref.
        state.UnnamedIndex = 1;

        // Entries are visited in select-list order, so Results keeps that order for assignment
        // targets and for whatever BindNameReference appends.
        foreach (AssignmentNode2 column in state.Query.SelectClause.Nodes)
        {
            // Entries with an assignment target keep that target as their own ContextInfo.
            if (column.Target is { } assignmentTarget)
            {
                // For an entry such as a variable assigned from a column, the entry gets a Valid
                // ColumnVariable context named by the target's FullName2, with null info until it
                // is linked below.
                var con = new ContextInfo(
                    assignmentTarget.FullName2,
                    ResolvedKind.Valid,
                    ContextType.ColumnVariable,
                    null);

                // The link is made only when the value is itself a name node that is already
                // resolved; computed expressions, or names not yet bound, leave the context
                // without a reference. The value must therefore be bound before this method runs.
                if (column.Value is INameNode exprNode && exprNode.IsResolved)
                {
                    con.MakeReferenceTo(exprNode.Info);
                }

                state.Results.Add(con);
            }
            else if (column.DataType is { } alias)
            {
                // When the entry carries DataType, its LiteralValue() is passed as the name
                // BindNameReference should use for the entry.
                BindNameReference(column, alias.LiteralValue(), ref state);
            }
            else
            {
                // With neither target nor DataType, a null name is passed and BindNameReference
                // decides how to name the entry.
                BindNameReference(column, null, ref state);
            }
        }

        return state.Results.ToArray();
    }

    // Flattens a table source list into a single context list by appending the
    // results of each top-level source.
    private ContextInfo[] CollectTableContexts(TableSourceList sources, string aliasPrefix)
    {
        // A null list yields an empty array, not an exception, so callers can pass an absent FROM
        // clause directly.
        if (sources is null) return [];
        var results = new List<ContextInfo>();
        foreach (TableSourceNode source in sources.TableSources)
        {
            // Each source's contexts are appended in source order; duplicates across sources are
            // kept, not merged.
            var sourceResults = CollectTableSourceContexts(source, aliasPrefix);
            results.AddRange(sourceResults);
        }

        return results.ToArray();
    }

    private IReadOnlyCollection<ContextInfo> CollectTableSourceContexts(TableSourceNode source, string aliasPrefix)
    {
        // Joins recurse, subquery-derived tables reuse the select collection, and plain table
        // names go to catalog or scope lookup; any other source type yields an empty collection.
        switch (source.GetSourceType())
        {
            case TableSourceType.JoinedTable:
                {
                    return CollectJoinedTableContexts(source.JoinedTable, aliasPrefix);
                }
            case TableSourceType.DerivedTable:
                {
                    return CollectDerivedTableContexts(source.SampleClause, aliasPrefix);
                }
            default:
                {
                    return TableSourceType.TableNameAlias == source.GetSourceType()
                        ? CollectTableNameContexts(source.TableReference, aliasPrefix)
                        : [];
                }
        }
    }

    /// <summary>
    /// Only subquery derived tables contribute, through their select-list contexts; aliasPrefix is
    /// not consulted, so such a source contributes regardless of the prefix.
    /// </summary>
    private IReadOnlyCollection<ContextInfo> CollectDerivedTableContexts(DerivedTableNode derivedTable, string aliasPrefix)
        => derivedTable.GetDerivedTableType() == DerivedTableType.Subquery
            ? CollectSelectContexts(derivedTable.Part1)
            : [];

    private IReadOnlyCollection<ContextInfo> CollectTableNameContexts(NamedObjectReference namedTable, string aliasPrefix)
    {
        // For example, with prefix "o" and a source written as Orders AS c, the alias c does not
        // match, so an empty collection is returned.
        if (aliasPrefix.HasContent() && namedTable.Alias is { } alias &&
            !alias.Name.EqualsSimple(aliasPrefix))
        {
            // Have alias prefix but this source isn't it — contribute nothing.
            return [];
        }

        // True only for a multi-part name whose schema differs from DefaultSchema; a one-part
        // name, or one qualified with the default schema, counts as not explicit.
        var isSchemaExplicit = namedTable.Name.HasSchema() &&
            namedTable.Name.GetSchemaName4() != DefaultSchema;

        // No prefix, schema-qualified or differently named — look in the scope first
        if ((!aliasPrefix.HasContent() || isSchemaExplicit ||
            !namedTable.Name.GetObjectName4().EqualsSimple(aliasPrefix)) &&
            Scope.Find(namedTable.Name.FullName2) is { } info)
        {
            return info.Items;
        }

        // A name unknown to the catalog yields an empty collection rather than null.
        return FindObjectByName(namedTable.Name)?.Items ?? [];
    }

    /// <summary>
    ///     Resolves ContextInfo for a JoinedTable, which adds a level of
    ///     recursive resolution,
    ///     because joined table left and right source can be joined tables as well.
    /// </summary>
    private IReadOnlyCollection<ContextInfo> CollectJoinedTableContexts(
        ContextMergeNode joinedTable,
        string aliasPrefix)
    {
        // Only these five join kinds are descended into; any other kind returns an empty
        // collection without looking at either side.
        if (joinedTable.Modifier.GetJoinType() is TableJoinType.LeftOuterJoin
            or TableJoinType.InnerJoin or TableJoinType.FullOuterJoin or TableJoinType.CrossJoin
            or TableJoinType.RightOuterJoin)
        {
            // The left side is tried first, and the right side only when the left yields nothing,
            // so contexts from the two sides are never combined; the first non-empty side wins.
            // Because sides can be joins themselves, this recursion reaches the leftmost matching
            // source first.
            var results = CollectTableSourceContexts(joinedTable.Left, aliasPrefix);

            if (results.Count > 0) return results;

            results = CollectTableSourceContexts(joinedTable.Right, aliasPrefix);

            if (results.Count > 0) return results;
        }

        return [];
    }

    /// <summary>
    /// Shared, immutable master context for the Synapse dialect. Built once on first access.
    /// </summary>
    public static SynapseContextManager SharedMasterContext => contextManagerLazy.Value;

    /// <summary>
    /// Identifiers in the master context compare case-insensitively with invariant-culture rules.
    /// The database name and objects are set before Freeze, which is called last so the returned
    /// manager is fully populated before it is handed out.
    /// </summary>
    private static SynapseContextManager CreateMasterContext()
    {
        var ctx = new SynapseContextManager(
            new SynapseSemanticSqlEngine(),
            Meta.IdentifierComparisonMode.AlwaysInsensitive);

        ctx.SetDatabaseName("master");

        ctx.AddObjects(BuildMasterContext());

        ctx.Freeze();

        return ctx;
    }

    public override void BindStatementBody(AstNode statementNode)
    {
        // Nodes that are not IStatement are ignored, and Scope, CurrentSchema and Master are left
        // unchanged.
        if (statementNode is not IStatement statement) return;

        // Scope and CurrentSchema are captured before any change so the finally block can restore
        // them, even when a binder method throws partway through.
        var snapshot = Scope;
        var currentSchema = CurrentSchema;

        try
        {
            // Declarations carry the scope the parser assigned to them;
            // other statements enter a fresh scope of their own.
            if (statement is IObjectDeclaration declaration && statement.Scope is not null)
            {
                // The declaration becomes Master and its schema becomes CurrentSchema for the rest
                // of this call; the finally block clears Master only if it still refers to this
                // statement.
                Master = declaration;
                Scope = statement.Scope!;
                CurrentSchema = GetObjectSchema(Master);
            }
            else if (statement is not IdentifiedStatement)
            {
                Scope = Scope!.Enter(statementNode);
                statement.AssignScope(Scope);
            }

            // CreateSequenceStatement2 and EmptyStatement still receive the scope setup above but
            // are never dispatched to a binder method.
            if (statement is not CreateSequenceStatement2 and not EmptyStatement)
            {
                // The first matching case wins, so a derived statement type must be listed before
                // its base type; a type with no case here is left unbound with no error.
                switch (statement)
                {
                    case CreateProcedureStatement createProcedureStatement:
                        BindScopedBody(createProcedureStatement); break;
                    case StatementBlock3 statementBlock3:
                        BindStatementBodies2(statementBlock3); break;
                    case SelectStatement selectStatement:
                        BindSelectStatement(selectStatement); break;
                    case InsertStatement insertStatement:
                        BindInsertStatement(insertStatement); break;
                    case UpdateStatement2 updateStatement:
                        BindUpdateStatement(updateStatement); break;
                    case DeleteStatement deleteStatement:
                        BindMergeStatement(deleteStatement); break;
                    case CompoundStatement5 compoundStatement5:
                        BindBlockStatement(compoundStatement5); break;
                    case MergeStatement8 mergeStatement8:
                        BindQuerySpecification(mergeStatement8); break;
                    case CreateViewStatement3 createViewStatement3:
                        BindViewColumns(createViewStatement3); break;
                    case CreateViewStatement createViewStatement:
                        BindTableAsSelectColumns(createViewStatement); break;
                    case CreateFunctionStatement createFunctionStatement:
                        BindFunctionBody(createFunctionStatement); break;
                    case IfElseStatement ifElseStatement:
                        BindConditionalStatement(ifElseStatement); break;
                    case StatementList statementList:
                        BindNodes(statementList.Statements); break;
                    case CreateTableStatement6 createTableStatement:
                        BindCreateTable(createTableStatement); break;
                    case TwoBranchStatement twoBranchStatement:
                        BindNamePair(twoBranchStatement); break;
                    case CreateUserTypeStatement createUserTypeStatement:
                        BindCreateUser(createUserTypeStatement); break;
                    case TableDefinitionStatement2 tableDefinitionStatement:
                        BindUpdateStatistics(tableDefinitionStatement); break;
                    case CreateIndexStatement2 createIndexStatement:
                        BindIndexDeclaration(createIndexStatement); break;
                    case AlterTableStatement3 alterTableStatement:
                        BindAlterTable(alterTableStatement); break;
                    case AlterIndexStatement alterIndexStatement:
                        BindTableReference(alterIndexStatement); break;
                    case FlaggedStatement5 flaggedStatement5:
                        BindSourceReferences(flaggedStatement5); break;
                    case SingleExpressionStatement singleExpressionStatement:
                        BindAssignedValue(singleExpressionStatement); break;
                    case DeclareVariableStatement declareVariableStatement:
                        BindDeclareStatement(declareVariableStatement); break;
                    case BoolOptionStatement boolOptionStatement:
                        BindBeginTransaction(boolOptionStatement); break;
                    case CommitTransaction commitTransaction:
                        BindCommitTransaction(commitTransaction); break;
                    case PrintStatement printStatement:
                        BindRollbackTransaction(printStatement); break;
                    case SingleChildStatement5 singleChildStatement5:
                        BindSaveTransaction(singleChildStatement5); break;
                    case NegatableStatement negatableStatement:
                        BindOpenCursor(negatableStatement); break;
                    case FetchStatement fetchStatement:
                        BindFetchCursor(fetchStatement); break;
                    case FlaggedStatement2 flaggedStatement2:
                        BindDeallocateCursor(flaggedStatement2); break;
                    case ComparisonStatement comparisonStatement:
                        BindCloseCursor(comparisonStatement); break;
                    case ConditionalStatement7 conditionalStatement:
                        BindWhileLoop(conditionalStatement); break;
                    case ExpressionStatement3 expressionStatement3:
                        BindGotoLabel(expressionStatement3); break;
                    case ChildStatement2 childStatement2:
                        BindResultExpression(childStatement2); break;
                    case WrappedStatement7 wrappedStatement7:
                        BindExpressionList(wrappedStatement7); break;
                    case ConditionalBlockStatement2 conditionalBlockStatement:
                        BindDeclareStatement(conditionalBlockStatement); break;
                    case OptionalStatement optionalStatement:
                        BindAssignment(optionalStatement); break;
                    case NamedFlagStatement namedFlagStatement:
                        BindSetValue(namedFlagStatement); break;
                    case WrappedStatement3 wrappedStatement3:
                        NoOpBind(wrappedStatement3); break;
                    case WrappedValueStatement wrappedValueStatement:
                        NoOpBind(wrappedValueStatement); break;
                    case ClauseStatement clauseStatement:
                        NoOpBind(clauseStatement); break;
                    case ContentStatement contentStatement:
                        NoOpBind(contentStatement); break;
                    case WrappedStatement6 wrappedStatement6:
                        NoOpBind(wrappedStatement6); break;
                    case WrapperStatement2 wrapperStatement2:
                        NoOpBind(wrapperStatement2); break;
                    case WrapperStatement6 wrapperStatement6:
                        NoOpBind(wrapperStatement6); break;
                    case WrappedStatement4 wrappedStatement4:
                        NoOpBind(wrappedStatement4); break;
                    case ChildStatement childStatement:
                        NoOpBind(childStatement); break;
                    case OptionStatement3 optionStatement3:
                        NoOpBind(optionStatement3); break;
                    case OptionStatement2 optionStatement2:
                        ResolveDatabaseOptions(optionStatement2); break;
                    case ItemListStatement2 itemListStatement2:
                        NoOpBind(itemListStatement2); break;
                    case StatementHolderNode statementHolderNode:
                        NoOpBind(statementHolderNode); break;
                    case ReturnStatementNode returnStatementNode:
                        NoOpBind(returnStatementNode); break;
                    case SingleChildStatement3 singleChildStatement3:
                        NoOpBind(singleChildStatement3); break;
                    case ExpressionStatement expressionStatement:
                        NoOpBind(expressionStatement); break;
                    case CompoundStatement7 compoundStatement7:
                        NoOpBind(compoundStatement7); break;
                    case WrapperStatement4 wrapperStatement4:
                        NoOpBind(wrapperStatement4); break;
                    case SingleChildStatement singleChildStatement:
                        NoOpBind(singleChildStatement); break;
                    case DropEventNotificationStatement dropEventNotificationStatement:
                        NoOpBind(dropEventNotificationStatement); break;
                    case WrappedStatement10 wrappedStatement10:
                        NoOpBind(wrappedStatement10); break;
                    case ContractStatement contractStatement:
                        NoOpBind(contractStatement); break;
                    case TsqlWrapperStatement tsqlWrapperStatement:
                        NoOpBind(tsqlWrapperStatement); break;
                    case WrapperStatement9 wrapperStatement9:
                        NoOpBind(wrapperStatement9); break;
                    case BlockStatement4 blockStatement4:
                        ResolveRuntimeNames(blockStatement4); break;
                    case DropIndexStatement dropIndexStatement:
                        BindElementList(dropIndexStatement); break;
                    case SingleNameStatement singleNameStatement:
                        NoOpBind(singleNameStatement); break;
                    case EmptyStatement3 emptyStatement3:
                        NoOpBind(emptyStatement3); break;
                    case WrappedStatement2 wrappedStatement2:
                        NoOpBind(wrappedStatement2); break;
                    case OtherSingleChildStatement otherSingleChildStatement:
                        ResolvePartitionFunction(otherSingleChildStatement); break;
                    case SingleOperandStatement2 singleOperandStatement2:
                        NoOpBind(singleOperandStatement2); break;
                    case ItemListStatement3 itemListStatement3:
                        ResolveProcedureNames(itemListStatement3); break;
                    case SingleChildStatement2 singleChildStatement2:
                        NoOpBind(singleChildStatement2); break;
                    case TargetStatement targetStatement:
                        NoOpBind(targetStatement); break;
                    case WrapperStatement7 wrapperStatement7:
                        NoOpBind(wrapperStatement7); break;
                    case SkipStatementNode skipStatementNode:
                        NoOpBind(skipStatementNode); break;
                    case BodyStatement bodyStatement:
                        NoOpBind(bodyStatement); break;
                    case ListStatementNode listStatementNode:
                        NoOpBind(listStatementNode); break;
                    case SingleExpressionStatement2 singleExpressionStatement2:
                        NoOpBind(singleExpressionStatement2); break;
                    case SingleOperandStatement singleOperandStatement:
                        NoOpBind(singleOperandStatement); break;
                    case FlagStatement2 flagStatement2:
                        NoOpBind(flagStatement2); break;
                    case StatementBlock statementBlock:
                        NoOpBind(statementBlock); break;
                    case TableListStatement tableListStatement:
                        NoOpBind(tableListStatement); break;
                    case ExpressionStatementNode expressionStatementNode:
                        NoOpBind(expressionStatementNode); break;
                    case WrappedStatement9 wrappedStatement9:
                        NoOpBind(wrappedStatement9); break;
                    case SingleNameStatement2 singleNameStatement2:
                        NoOpBind(singleNameStatement2); break;
                    case WrapperStatement8 wrapperStatement8:
                        NoOpBind(wrapperStatement8); break;
                    case ClauseNode3 clauseNode3:
                        NoOpBind(clauseNode3); break;
                    case ItemListStatement itemListStatement:
                        NoOpBind(itemListStatement); break;
                    case FlaggedStatement flaggedStatement:
                        NoOpBind(flaggedStatement); break;
                    case OptionStatement4 optionStatement4:
                        BindTriggerTarget(optionStatement4); break;
                    case DropStatement dropStatement:
                        BindReferencedNames(dropStatement); break;
                    case DropTriggerStatement dropTriggerStatement:
                        ResolveTriggerNames(dropTriggerStatement); break;
                    case OptionalStatement2 optionalStatement2:
                        NoOpBind(optionalStatement2); break;
                    case FlaggedStatement3 flaggedStatement3:
                        NoOpBind(flaggedStatement3); break;
                    case OptionStatement optionStatement:
                        BindSynonymTargets(optionStatement); break;
                    case StatementWrapper2 statementWrapper2:
                        NoOpBind(statementWrapper2); break;
                    case WrappedStatement5 wrappedStatement5:
                        NoOpBind(wrappedStatement5); break;
                    case WrappedStatement wrappedStatement:
                        NoOpBind(wrappedStatement); break;
                    case CompoundStatement2 compoundStatement2:
                        BindObjectReference(compoundStatement2); break;
                    case CreateTriggerStatement createTriggerStatement:
                        BindEmbeddedBody(createTriggerStatement); break;
                    case CreateStatementNode createStatementNode:
                        BindCreateLogin(createStatementNode); break;
                    case TriggerStatement4 triggerStatement4:
                        BindRevokeTargets(triggerStatement4); break;
                    case TriggerStatement triggerStatement:
                        BindGrantTargets(triggerStatement); break;
                    case WrapperStatementNode wrapperStatementNode:
                        BindSetStatement(wrapperStatementNode); break;
                    case StatementAndBlockNode statementAndBlockNode:
                        BindAtomicBlock(statementAndBlockNode); break;
                    case BlockStatement blockStatement:
                        BindBranchStatements(blockStatement); break;
                    case ExecuteAsStatement executeAsStatement:
                        BindExecuteStatement(executeAsStatement); break;
                    case RaiseErrorStatement raiseErrorStatement:
                        BindAlterOptions(raiseErrorStatement); break;
                    // These statement types are recognized and deliberately bind nothing beyond
                    // the scope setup.
                    case PassThroughStatement:
                    case SingleChildStatement4:
                        break;
                    case DelimitedStatement delimitedStatement:
                        BindNameList(delimitedStatement); break;
                    case CheckpointStatement checkpointStatement:
                        BindTarget(checkpointStatement); break;
                    case ContainerStatement containerStatement:
                        BindStatisticsCommand(containerStatement); break;
                    case AssignmentNode7 assignmentNode7:
                        BindObjectNameTarget(assignmentNode7); break;
                    case DbccStatement2 dbccStatement:
                        BindDbccStatement(dbccStatement); break;
                    // These five types likewise get scope handling only, with no binder call.
                    case PlainStatement2:
                    case PlainStatement:
                    case FlaggedStatement4:
                    case WaitForStatement:
                    case AlterStatement:
                        break;
                    case CreateExternalTableStatement createExternalTableStatement:
                        BindIgnoredStatement(createExternalTableStatement); break;
                    case RenameStatementNode renameStatementNode:
                        ApplyRename(renameStatementNode); break;
                }
            }
        }
        catch (Exception ex)
        {
            _ = ex.Message;

            ++SuppressedBindFailures;
        }
        finally
        {
            // Restoring both values undoes the child scope and any schema set for a declaration,
            // so the next statement bound starts from the caller's state.
            Scope = snapshot;
            CurrentSchema = currentSchema;

            // The reference check clears Master only when this statement set it, so a Master set
            // by an enclosing declaration survives the binding of statements nested inside it.
            if (ReferenceEquals(Master, statement))
            {
                Master = null;
            }
        }
    }

    /// <summary>
    /// Registers rename operands according to the rename kind: both database nodes for a database
    /// rename, the target object plus the source table for a table rename, and the object named by
    /// Comment plus both column nodes for a column rename.
    /// </summary>
    private void ApplyRename(RenameStatementNode node)
    {
        switch (node.GetRenameKind())
        {
            case RenameType.Database:
                node.SchemaNode.RegisterContext(ResolvedKind.DatabaseName, ContextType.Database);
                node.DatabaseNode.RegisterContext(ResolvedKind.DatabaseName, ContextType.Database);
                break;
            case RenameType.Table:
                ResolveObjectReference2(node.TargetName, node);
                node.SourceName.ResolveObject(ResolvedKind.Reference, ContextType.Table);
                break;
            case RenameType.TableColumn:
                ResolveObjectReference2(node.Comment, node);
                node.TargetNode.RegisterContext(ResolvedKind.Reference, ContextType.TableColumn);
                node.SourceNode.RegisterContext(ResolvedKind.Reference, ContextType.TableColumn);
                break;
            default:
                // An unknown rename kind throws; BindStatementBody catches this, counts it as a
                // suppressed failure and still restores its state.
                throw new ArgumentOutOfRangeException();
        }
    }

    /// <summary>
    /// External table definitions get scope handling in BindStatementBody but no name binding; the
    /// body is empty.
    /// </summary>
    private void BindIgnoredStatement(CreateExternalTableStatement statement) { }

    /// <summary>
    /// Operands, clauses, conditions, assignments, declarations, arguments, hints and modifiers are
    /// bound in this fixed order, so names bound by an earlier group are already resolved when a
    /// later group is bound.
    /// </summary>
    private void BindBlockStatement(CompoundStatement5 node)
    {
        BindIdentifier(node.FirstOperand);
        BindIdentifier(node.SecondOperand);
        node.Clauses.ForEach(BindExpressionItem);
        // Within each condition, the option's values are bound before its target.
        node.Conditions.ForEach(condition =>
        {
            BindTableItem(condition.Option);
            BindNameItem(condition.Target);
        });
        node.Assignments.ForEach(BindNamedExpression);
        node.Declarations.ForEach(BindTableItem);
        node.Arguments.ForEach(BindColumnItem);
        node.Hints.ForEach(BindGroupItem);
        node.Modifiers.ForEach(BindEmptyClause);
    }

    /// <summary>
    /// Modifiers are visited by BindBlockStatement, but this method binds nothing for them.
    /// </summary>
    private void BindEmptyClause(TripleChildNode3 node) { }

    /// <summary>
    /// Each entry is bound the same way as a clause, through BindExpressionItem.
    /// </summary>
    private void BindGroupItem(EntriesNode node)
    {
        node.Entries.ForEach(BindExpressionItem);
    }

    private void BindColumnItem(SingleChildNode5 node)
    {
        BindIdentifier(node.Operand);
    }

    /// <summary>
    /// Both parts go through the general BindNode path, first part before second.
    /// </summary>
    private void BindNamedExpression(FileOrFilegroupSpec spec)
    {
        BindNode(spec.FirstPart);
        BindNode(spec.SecondPart);
    }

    private void BindNameItem(BackupLogOptionNode option)
    {
        BindIdentifier(option.Value);
    }

    /// <summary>
    /// Every option is bound through BindNode except Destination and each extra's Value, which go
    /// through BindIdentifier.
    /// </summary>
    private void BindTableItem(BackupOptionsNode options)
    {
        BindNode(options.Disk);
        BindNode(options.Tape);
        BindNode(options.Url);
        BindNode(options.Mirror);
        BindNode(options.Checksum);
        BindNode(options.Password);
        BindNode(options.Expiry);
        BindNode(options.Label);
        BindNode(options.Description);
        BindIdentifier(options.Destination);
        BindNode(options.Retention);
        options.Extras.ForEach(extra => BindIdentifier(extra.Value));
    }

    /// <summary>
    /// The device name is bound as an identifier and its path through the general node path.
    /// </summary>
    private void BindExpressionItem(BackupDeviceNode device)
    {
        BindIdentifier(device.Name);
        BindNode(device.Path);
    }
}
