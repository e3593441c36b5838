/*
 * Binds one parsed SQL Server statement at a time. BindStatementBody makes a scope current for the
 * statement, and for a scoped object declaration also sets the schema and the Master declaration.
 * It then hands the node to one binder method chosen by its runtime type, and afterwards puts
 * Scope, CurrentSchema and Master back. The private Visit methods below walk table-definition and
 * DBCC nodes, passing each child to BindNode, ResolveSimpleName or ResolveColumn in a fixed order.
 * DBCC statements are routed by GetDbccType to the single property that carries that command's
 * arguments, and every other property of the node is left unvisited.
 */
using Parser.Base;
using Parser.Base.Binding;
using Parser.Base.Interfaces;
using Parser.Base.Interfaces.Ast;
using Parser.TSQL.Base;
using Util.Extensions;

namespace Parser.TSQL.SqlServer.Binding;
/// <summary>
/// Contains binding logic specific to SQL Server statements and syntax.
/// </summary>
public partial class SqlServerBinder : BaseBinder
{
     #region Core binding logic
    /// <inheritdoc />
    /// <summary>
    /// This method is used to perform the initial binding processes on a statement body.
    /// It handles binding module-level types, types that require special consideration, and the rest of the statement.
    /// </summary>
    public override void BindStatementBody(AstNode statementNode)
    {
        // If this node is a statement, it may affect the scope of subordinate nodes.
        if (statementNode is not IStatement standardStatement)
            return;
        // Captured before the try so the finally block can put these values back whatever the
        // branch below or the binder method it calls changes them to.
        var priorScope = Scope;
        var priorSchema = CurrentSchema;
        var priorMaster = Master;
        // The scope setup also sits inside the try, so the finally block runs even when entering
        // or assigning a scope throws, not only when a binder method does.
        try
        {
            // If our statement has a scope, we will attach it.
            if (standardStatement is IObjectDeclaration objDec && standardStatement.Scope is not null)
            {
                // Master is set to the declaration itself so the binder methods can see which
                // object owns the body; the finally block puts the prior value back only while it
                // still refers to this statement.
                Master = objDec;
                Scope = standardStatement.Scope;
                // Reads Master, so it must follow the assignment above; the schema then comes from
                // the declared object rather than from whatever statement was being bound before.
                CurrentSchema = GetObjectSchema(Master);
            }
            else if (standardStatement is not IdentifiedStatement and not CreateTableStatement7)
            {
                // Always reset to the scope to the current statement scope before transferring to the base type.
                Scope = Scope.Enter(statementNode);
                // Stores the entered scope on the node. IdentifiedStatement and
                // CreateTableStatement7 skip this branch and keep the enclosing Scope, unless the
                // first branch already gave them their own scope as object declarations.
                standardStatement.AssignScope(Scope);
            }

            // A switch on type patterns takes the first case the runtime type matches, so for a
            // node that fits more than one case the earlier case decides. A statement that matches
            // no case gets only the scope setup above and leaves the switch without binding.
            switch (standardStatement)
            {
                case CreateTypeNode createType:
                    BindTableTypeBody(createType);
                    break;
                // These two types match and bind nothing; they still had a scope entered and
                // assigned above if they are not excluded there.
                case CreateSequenceStatement2 or EmptyStatement:
                    break;
                // When the procedure is an IObjectDeclaration with its own scope, BindObjectBody
                // runs with Master, Scope and CurrentSchema already switched to it.
                case CreateProcedureStatement createProcedure:
                    BindObjectBody(createProcedure);
                    break;
                case CompoundStatement8 scopedStatement:
                    BindScopedBody(scopedStatement);
                    break;
                case TriggerStatement2 scopedTriggerStatement:
                    BindScopedStatementBody(scopedTriggerStatement);
                    break;
                case StatementBlock3 batchBlock:
                    BindBatchBody(batchBlock);
                    break;
                // Handles DML operations that target specific objects (i.e. SELECT * FROM <Table reference>;).
                case SelectStatement select:
                    BindWithClause(select);
                    break;
                case InsertStatement insert:
                    BindInsertStatement(insert);
                    break;
                case UpdateStatement2 update:
                    BindUpdate(update);
                    break;
                case DeleteStatement delete:
                    BindMerge(delete);
                    break;
                case CompoundStatement5 tableDefinition:
                    VisitTableDefinition(tableDefinition);
                    break;
                case MergeStatement8 merge:
                    BindCreateView(merge);
                    break;
                case CreateViewStatement3 createView:
                    BindInsertValuesSource(createView);
                    break;
                case CreateFunctionStatement createFunction:
                    BindFunctionBody(createFunction);
                    break;
                case CreateFunctionStatement2 inlineFunction:
                    BindInlineFunctionBody(inlineFunction);
                    break;
                case IfElseStatement ifElse:
                    BindDeclareCursor(ifElse);
                    break;
                case StatementList statementList:
                    // The child statements are bound while this statement's Scope is current, and
                    // the finally block puts the prior scope back only after all of them are done.
                    BindAllNodes(statementList.Statements);
                    break;
                // CreateTableStatement7 is excluded from the scope entry above, so unless it is a
                // scoped object declaration BindTableDeclaration runs in the enclosing scope.
                case CreateTableStatement7 createTable:
                    BindTableDeclaration(createTable);
                    break;
                case TwoBranchStatement twoBranch:
                    BindRangeBoundary(twoBranch);
                    break;
                case AlterRoleStatement alterRole:
                    BindColumnConstraint(alterRole);
                    break;
                case PrivilegeStatement3 privilege:
                    BindOwnerClause(privilege);
                    break;
                case GrantStatement3 grant:
                    BindTargetClause(grant);
                    break;
                case CreateUserTypeStatement createUserType:
                    BindCreateUser(createUserType);
                    break;
                case TableDefinitionStatement2 statistics:
                    BindCreateStatistics(statistics);
                    break;
                case CreateIndexStatement4 createIndex:
                    BindCreateIndex(createIndex);
                    break;
                case AlterTableStatement3 alterTable:
                    BindAlterTable(alterTable);
                    break;
                case AlterIndexStatement alterIndex:
                    BindNamedDeclaration(alterIndex);
                    break;
                case ConstraintListStatement constraintList:
                    BindGrant(constraintList);
                    break;
                case SchemaTransferStatement schemaTransfer:
                    BindExecuteAs(schemaTransfer);
                    break;
                case FlaggedStatement5 insertValues:
                    BindInsertValues(insertValues);
                    break;
                case SingleExpressionStatement collateStatement:
                    BindCollateClause(collateStatement);
                    break;
                case DeclareVariableStatement declareStatement:
                    BindDeclareStatement(declareStatement);
                    break;
                case BoolOptionStatement saveTransaction:
                    BindSaveTransaction(saveTransaction);
                    break;
                case SingleExpressionStatement3 distributedTransaction:
                    BindDistributedTransaction(distributedTransaction);
                    break;
                case CommitTransaction rollbackTransaction:
                    BindRollbackTransaction(rollbackTransaction);
                    break;
                case PrintStatement commitTransaction:
                    BindCommitTransaction(commitTransaction);
                    break;
                case SingleChildStatement5 beginTransaction:
                    BindBeginTransaction(beginTransaction);
                    break;
                case NegatableStatement openCursor:
                    BindOpenCursor(openCursor);
                    break;
                case FetchStatement fetchCursor:
                    BindFetchCursor(fetchCursor);
                    break;
                case FlaggedStatement2 deallocateCursor:
                    BindDeallocateCursor(deallocateCursor);
                    break;
                case ComparisonStatement closeCursor:
                    BindCloseCursor(closeCursor);
                    break;
                case ConditionalStatement7 whileStatement:
                    BindWhile(whileStatement);
                    break;
                case ExpressionStatement3 gotoStatement:
                    BindGoto(gotoStatement);
                    break;
                case ChildStatement2 childStatement2:
                    BindChildStatement2(childStatement2);
                    break;
                case WrappedStatement7 wrappedStatement7:
                    BindWrappedStatement7(wrappedStatement7);
                    break;
                case ConditionalBlockStatement2 conditionalBlock:
                    BindConditionalBlockStatement2(conditionalBlock);
                    break;
                case OptionalStatement optionalStatement:
                    BindOptionalStatement(optionalStatement);
                    break;
                case NamedFlagStatement namedFlagStatement:
                    BindNamedFlagStatement(namedFlagStatement);
                    break;
                case WrappedStatement3 wrappedStatement3:
                    SkipWrappedStatement3(wrappedStatement3);
                    break;
                case WrappedValueStatement wrappedValueStatement:
                    SkipWrappedValueStatement(wrappedValueStatement);
                    break;
                case ClauseStatement clauseStatement:
                    SkipClauseStatement(clauseStatement);
                    break;
                case ContentStatement contentStatement:
                    SkipContentStatement(contentStatement);
                    break;
                case WrappedStatement6 wrappedStatement6:
                    SkipWrappedStatement6(wrappedStatement6);
                    break;
                case WrapperStatement2 wrapperStatement2:
                    SkipWrapperStatement2(wrapperStatement2);
                    break;
                case WrapperStatement6 wrapperStatement6:
                    SkipWrapperStatement6(wrapperStatement6);
                    break;
                case WrappedStatement4 wrappedStatement4:
                    SkipWrappedStatement4(wrappedStatement4);
                    break;
                case ChildStatement childStatement:
                    SkipChildStatement(childStatement);
                    break;
                case OptionStatement3 optionStatement3:
                    SkipOptionStatement3(optionStatement3);
                    break;
                case OptionStatement2 optionStatement2:
                    BindOptionStatement2(optionStatement2);
                    break;
                case ItemListStatement2 itemListStatement2:
                    SkipItemListStatement2(itemListStatement2);
                    break;
                case StatementHolderNode statementHolder:
                    SkipStatementHolderNode(statementHolder);
                    break;
                case ReturnStatementNode returnStatement:
                    SkipReturnStatementNode(returnStatement);
                    break;
                case SingleChildStatement3 singleChildStatement3:
                    SkipSingleChildStatement3(singleChildStatement3);
                    break;
                case ExpressionStatement expressionStatement:
                    SkipExpressionStatement(expressionStatement);
                    break;
                case CompoundStatement7 compoundStatement7:
                    SkipCompoundStatement7(compoundStatement7);
                    break;
                case WrapperStatement4 wrapperStatement4:
                    SkipWrapperStatement4(wrapperStatement4);
                    break;
                case SingleChildStatement singleChildStatement:
                    SkipSingleChildStatement(singleChildStatement);
                    break;
                case DropEventNotificationStatement dropEventNotification:
                    SkipDropEventNotificationStatement(dropEventNotification);
                    break;
                case WrappedStatement10 wrappedStatement10:
                    SkipWrappedStatement10(wrappedStatement10);
                    break;
                case ContractStatement contractStatement:
                    SkipContractStatement(contractStatement);
                    break;
                case TsqlWrapperStatement tsqlWrapperStatement:
                    SkipTsqlWrapperStatement(tsqlWrapperStatement);
                    break;
                case WrapperStatement9 wrapperStatement9:
                    SkipWrapperStatement9(wrapperStatement9);
                    break;
                case BlockStatement4 blockStatement4:
                    BindBlockStatement4(blockStatement4);
                    break;
                case DropIndexStatement dropIndex:
                    BindBatchStatement(dropIndex);
                    break;
                case SingleNameStatement singleNameStatement:
                    SkipSingleNameStatement(singleNameStatement);
                    break;
                case EmptyStatement3 emptyStatement3:
                    SkipEmptyStatement3(emptyStatement3);
                    break;
                case WrappedStatement2 wrappedStatement2:
                    SkipWrappedStatement2(wrappedStatement2);
                    break;
                case OtherSingleChildStatement partitionFunction:
                    BindPartitionFunction(partitionFunction);
                    break;
                case SingleOperandStatement2 singleOperandStatement2:
                    VisitEmptyStatement(singleOperandStatement2);
                    break;
                case ItemListStatement3 itemListStatement3:
                    BindStatementItems(itemListStatement3);
                    break;
                case SingleChildStatement2 schemaStatement:
                    VisitSchemaNode(schemaStatement);
                    break;
                case TargetStatement assemblyStatement:
                    VisitAssemblyNode(assemblyStatement);
                    break;
                case WrapperStatement7 certificateStatement:
                    VisitCertificateNode(certificateStatement);
                    break;
                case SkipStatementNode credentialStatement:
                    VisitCredentialNode(credentialStatement);
                    break;
                case BodyStatement endpointStatement:
                    VisitEndpointNode(endpointStatement);
                    break;
                case ListStatementNode eventNotificationStatement:
                    VisitEventNotificationNode(eventNotificationStatement);
                    break;
                case SingleExpressionStatement2 externalDataSourceStatement:
                    VisitExternalDataSourceNode(externalDataSourceStatement);
                    break;
                case SingleOperandStatement externalFileFormatStatement:
                    VisitExternalFileFormatNode(externalFileFormatStatement);
                    break;
                case FlagStatement2 loginStatement:
                    VisitLoginNode(loginStatement);
                    break;
                case StatementBlock messageTypeStatement:
                    VisitMessageTypeNode(messageTypeStatement);
                    break;
                case TableListStatement queueStatement:
                    VisitQueueNode(queueStatement);
                    break;
                case ExpressionStatementNode routeStatement:
                    VisitRouteNode(routeStatement);
                    break;
                case WrappedStatement9 serviceStatement:
                    VisitServiceNode(serviceStatement);
                    break;
                case SingleNameStatement2 signatureStatement:
                    VisitSignatureNode(signatureStatement);
                    break;
                case WrapperStatement8 synonymStatement:
                    VisitSynonymNode(synonymStatement);
                    break;
                case ClauseNode3 triggerNode:
                    VisitTriggerNode(triggerNode);
                    break;
                case ItemListStatement userStatement:
                    VisitUserNode(userStatement);
                    break;
                case FlaggedStatement xmlSchemaStatement:
                    VisitXmlSchemaNode(xmlSchemaStatement);
                    break;
                case OptionStatement4 alterNode:
                    BindAlterNode(alterNode);
                    break;
                case DropStatement dropStatement:
                    BindTableReferences(dropStatement);
                    break;
                case DropTriggerStatement dropTrigger:
                    BindTableNode(dropTrigger);
                    break;
                case OptionalStatement2 typeStatement:
                    VisitTypeNode(typeStatement);
                    break;
                case FlaggedStatement3 viewStatement:
                    VisitViewNode(viewStatement);
                    break;
                case OptionStatement indexStatement:
                    BindIndexNode(indexStatement);
                    break;
                case StatementWrapper2 functionStatement:
                    VisitFunctionNode(functionStatement);
                    break;
                case WrappedStatement5 procedureStatement:
                    VisitProcedureNode(procedureStatement);
                    break;
                case WrappedStatement databaseStatement:
                    VisitDatabaseNode(databaseStatement);
                    break;
                case CompoundStatement2 alterObject:
                    BindAlterObject(alterObject);
                    break;
                case CreateTriggerStatement createTrigger:
                    BindTriggerScope(createTrigger);
                    break;
                case CreateStatementNode createLogin:
                    BindCreateLogin(createLogin);
                    break;
                case TriggerStatement4 sequenceReferences:
                    BindSequenceReferences(sequenceReferences);
                    break;
                case TriggerStatement variableReferences:
                    BindVariableReferences(variableReferences);
                    break;
                case SetStatement setStatement:
                    BindSetStatement(setStatement);
                    break;
                case StatementAndBlockNode atomicBlock:
                    BindAtomicBlock(atomicBlock);
                    break;
                case BlockStatement conditionalBlocks:
                    BindConditionalBlocks(conditionalBlocks);
                    break;
                case ExecuteAsStatement exec:
                    BindExecute(exec);
                    break;
                case RaiseErrorStatement raiseErrorStatement:
                    BindOutputClause(raiseErrorStatement);
                    break;
                // Both types match and bind nothing, so they get only the scope handling above.
                case PassThroughStatement or SingleChildStatement4:
                    break;
                case DelimitedStatement cursorOptions:
                    BindCursorOptions(cursorOptions);
                    break;
                case CheckpointStatement checkpoint:
                    BindSetValue(checkpoint);
                    break;
                case ContainerStatement updateStats:
                    BindUpdateStatistics(updateStats);
                    break;
                case AssignmentNode7 optionSet:
                    VisitDbccOptionSet(optionSet);
                    break;
                case DbccStatement2 dbccStat:
                    // VisitDbccStatement throws ArgumentOutOfRangeException for a DbccType it does
                    // not list; the catch below counts it, so the statement ends unbound with
                    // scope and schema still restored.
                    VisitDbccStatement(dbccStat);
                    break;
                case CreateExternalTableStatement externalTable:
                    SkipExternalTableBinding(externalTable);
                    break;
                // Statements that require no binding.
                case PlainStatement2 or PlainStatement or FlaggedStatement4 or WaitForStatement or EmptyStatementNode
                    or AlterStatement or PairStatement or ExecuteStatement2 or TableActionStatement or ExecuteStatement
                    or AlterDatabaseStatement:
                    break;
            }
        }
        catch (Exception ex)
        {
            // The exception is counted, not rethrown, so the caller goes on to the next statement
            // and the finally block still runs.
            _ = ex.Message;
            ++SuppressedBindFailures;
        }
        finally
        {
            // Ensure a statement always returns the scope to it's appropriate entry point, even if binding fails.
            Scope = priorScope;
            // Restored together with Scope so a schema taken from GetObjectSchema for one
            // declaration does not carry over into the next statement.
            CurrentSchema = priorSchema;
            // Master is put back to its prior value only when this statement set it, so the
            // enclosing declaration's value stays in place for its siblings.
            if (Master == standardStatement)
                Master = priorMaster;
        }
    }

    /// <summary>
    /// Binds a table-definition node in a fixed order: the two operands are resolved as simple
    /// names first, then each collection is walked in turn, and an empty collection contributes
    /// nothing.
    /// </summary>
    private void VisitTableDefinition(CompoundStatement5 statement)
    {
        ResolveSimpleName(statement.FirstOperand);
        ResolveSimpleName(statement.SecondOperand);
        statement.Clauses.ForEach(VisitNamedExpression);
        // Each condition has two parts: Option goes through the same handler used for
        // Declarations, and Target is resolved as a simple name through VisitOptionValue.
        statement.Conditions.ForEach(logNode =>
        {
            VisitColumnDefinition(logNode.Option);
            VisitOptionValue(logNode.Target);
        });
        statement.Assignments.ForEach(VisitFileGroupOptions);
        statement.Declarations.ForEach(VisitColumnDefinition);
        statement.Arguments.ForEach(VisitConstraintDefinition);
        statement.Hints.ForEach(VisitColumnGroup);
        statement.Modifiers.ForEach(VisitIgnoredBca);
    }

    /// <summary>
    /// Modifiers entries reach this handler and are left unbound, since its body is empty.
    /// </summary>
    private void VisitIgnoredBca(TripleChildNode3 node)
    {
    }

    /// <summary>
    /// Each entry is handled exactly like an element of Clauses: its Name is resolved and its Path
    /// bound.
    /// </summary>
    private void VisitColumnGroup(EntriesNode node)
    {
        node.Entries.ForEach(VisitNamedExpression);
    }

    private void VisitConstraintDefinition(SingleChildNode5 node)
    {
        ResolveSimpleName(node.Operand);
    }

    /// <summary>
    /// FirstPart is bound before SecondPart; both go through BindNode.
    /// </summary>
    private void VisitFileGroupOptions(FileOrFilegroupSpec spec)
    {
        BindNode(spec.FirstPart);
        BindNode(spec.SecondPart);
    }

    private void VisitOptionValue(BackupLogOptionNode node)
    {
        ResolveSimpleName(node.Value);
    }

    /// <summary>
    /// Binds each single option in declaration order, resolves Destination as a simple name rather
    /// than binding it, then passes every entry of Extras to BindPivotClause.
    /// </summary>
    private void VisitColumnDefinition(BackupOptionsNode options)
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
        ResolveSimpleName(options.Destination);
        BindNode(options.Retention);
        options.Extras.ForEach(BindPivotClause);
    }

    /// <summary>
    /// Name is resolved as a simple name and Path goes through BindNode, in that order.
    /// </summary>
    private void VisitNamedExpression(BackupDeviceNode node)
    {
        ResolveSimpleName(node.Name);
        BindNode(node.Path);
    }

    /// <summary>
    /// Only the property matching the command kind is visited. Example: for DbccType.CheckTable the
    /// Flag property goes to VisitDbccCheckTable, which resolves its Table through ResolveColumn
    /// and sends each column to BindUnpivotClause; the statement's other argument properties are
    /// not touched.
    /// </summary>
    private void VisitDbccStatement(DbccStatement2 statement)
    {
        switch (statement.GetDbccType())
        {
            case DbccType.CheckAlloc:
                VisitDbccCheckAlloc(statement.Argument);
                break;
            case DbccType.CheckCatalog:
                VisitDbccCheckCatalog(statement.Option);
                break;
            case DbccType.CheckConstraints:
                VisitDbccCheckConstraints(statement.Command);
                break;
            case DbccType.CheckDb:
                VisitDbccCheckDb(statement.Target);
                break;
            case DbccType.CheckFileGroup:
                VisitDbccCheckFileGroup(statement.Parameter);
                break;
            case DbccType.CheckIdent:
                VisitDbccCheckIdent(statement.Setting);
                break;
            case DbccType.CheckTable:
                VisitDbccCheckTable(statement.Flag);
                break;
            case DbccType.CleanTable:
                VisitDbccCleanTable(statement.Table);
                break;
            case DbccType.CloneDatabase:
                VisitDbccCloneDatabase(statement.SecondaryIndex);
                break;
            case DbccType.DbReindex:
                VisitDbccDbReindex(statement.Column);
                break;
            case DbccType.DllNameFree:
                VisitDbccDllNameFree((DbccDllNameFreeOption)statement.Status);
                break;
            case DbccType.DropCleanBuffers:
                VisitDbccDropCleanBuffers(statement.Result);
                break;
            case DbccType.FreeProcCache:
                VisitDbccFreeProcCache(statement.Trace);
                break;
            case DbccType.FreeSessionCache:
                VisitDbccFreeSessionCache(statement.Row);
                break;
            case DbccType.FreeSystemCache:
                VisitDbccFreeSystemCache(statement.Schema);
                break;
            case DbccType.Help:
                VisitDbccHelp(statement.Database);
                break;
            case DbccType.IndexBuffer:
                VisitDbccIndexBuffer(statement.Repair);
                break;
            case DbccType.IndexDefrag:
                VisitDbccIndexDefrag(statement.Check);
                break;
            case DbccType.OpenTran:
                VisitDbccOpenTran(statement.Report);
                break;
            case DbccType.OutputBuffer:
                VisitDbccOutputBuffer(statement.Summary);
                break;
            case DbccType.ProcCache:
                VisitDbccProcCache(statement.Limit);
                break;
            case DbccType.ShowContig:
                VisitDbccShowContig(statement.Sort);
                break;
            case DbccType.ShowStatistics:
                VisitDbccShowStatistics(statement.Filter);
                break;
            case DbccType.ShrinkDatabase:
                VisitDbccShrinkDatabase(statement.Group);
                break;
            case DbccType.ShrinkFile:
                VisitDbccShrinkFile(statement.SecurityTarget);
                break;
            case DbccType.SqlPerf:
                VisitDbccSqlPerf((WrapperNode7)statement.SecurityFilter);
                break;
            case DbccType.TraceOff:
                VisitDbccTraceOff(statement.SecurityRole);
                break;
            case DbccType.TraceOn:
                VisitDbccTraceOn(statement.SecurityPredicate);
                break;
            case DbccType.TraceStatus:
                VisitDbccTraceStatus(statement.SecurityAction);
                break;
            case DbccType.UpdateUsage:
                VisitDbccUpdateUsage(statement.SecurityPolicy);
                break;
            case DbccType.UserOptions:
                VisitDbccUserOptions(statement.SecurityOptions);
                break;
            default:
                throw new ArgumentOutOfRangeException();
        }
    }

    private void VisitDbccCheckTable(ColumnListClause statement)
    {
        // Table goes through ResolveColumn, unlike most DBCC targets in this class, which use
        // BindNode or ResolveSimpleName.
        ResolveColumn(statement.Table);
        foreach (ContentNode column in statement.Columns)
            BindUnpivotClause(column);
    }


    /// <summary>
    /// First, Second and Third are bound in that order, each through BindNode.
    /// </summary>
    private void VisitDbccCleanTable(TriplePartNode statement)
    {
        BindNode(statement.First);
        BindNode(statement.Second);
        BindNode(statement.Third);
    }

    /// <summary>
    /// Start and End are resolved as simple names before each range is passed to VisitOrderByNode.
    /// </summary>
    private void VisitDbccCloneDatabase(RangeClause statement)
    {
        ResolveSimpleName(statement.Start);
        ResolveSimpleName(statement.End);
        foreach (PlaceholderNode4 range in statement.Ranges)
            VisitOrderByNode(range);
    }
    

    /// <summary>
    /// Inner is resolved as a simple name instead of being bound as a node.
    /// </summary>
    private void VisitDbccDllNameFree(DbccDllNameFreeOption statement)
    {
        ResolveSimpleName(statement.Inner);
    }

    /// <summary>
    /// Takes the node and returns, so this DBCC form binds nothing.
    /// </summary>
    private void VisitDbccDropCleanBuffers(PlaceholderNode8 statement)
    {
    }

    private void VisitDbccFreeProcCache(WrapperNode2 statement)
    {
        BindNode(statement.Inner);
    }

    /// <summary>
    /// Takes the node and returns, so this DBCC form binds nothing.
    /// </summary>
    private void VisitDbccFreeSessionCache(EmptyNode5 statement)
    {
    }

    /// <summary>
    /// Head is resolved as a simple name, then each item is passed to VisitGroupByNode in list
    /// order.
    /// </summary>
    private void VisitDbccFreeSystemCache(CommonTableBlock statement)
    {
        ResolveSimpleName(statement.Head);
        foreach (Marker item in statement.Items)
            VisitGroupByNode(item);
    }

    private void VisitDbccHelp(ListWrapperNode statement)
    {
        BindNode(statement.Clause);
    }

    private void VisitDbccIndexBuffer(PairNode9 statement)
    {
        BindNode(statement.First);
        BindNode(statement.Second);
    }

    /// <summary>
    /// The four parts are bound strictly in order, each through BindNode.
    /// </summary>
    private void VisitDbccIndexDefrag(FourPartNode2 statement)
    {
        BindNode(statement.FirstPart);
        BindNode(statement.SecondPart);
        BindNode(statement.ThirdPart);
        BindNode(statement.FourthPart);
    }

    private void VisitDbccOpenTran(ChildWrapperNode2 statement)
    {
        BindNode(statement.Target);
    }

    private void VisitDbccOutputBuffer(ConditionPairNode statement)
    {
        BindNode(statement.Left);
        BindNode(statement.Right);
    }

    /// <summary>
    /// Takes the node and returns, so this DBCC form binds nothing.
    /// </summary>
    private void VisitDbccProcCache(EmptyNode7 statement)
    {
    }

    /// <summary>
    /// Head and Tail are bound before each item is passed to VisitHavingNode.
    /// </summary>
    private void VisitDbccShowContig(ArgumentListNode statement)
    {
        BindNode(statement.Head);
        BindNode(statement.Tail);
        foreach (EmptyNode3 item in statement.Items)
            VisitHavingNode(item);
    }

    /// <summary>
    /// First and Second are bound before each item is passed to VisitWindowNode.
    /// </summary>
    private void VisitDbccShowStatistics(OperandPairNode2 statement)
    {
        BindNode(statement.First);
        BindNode(statement.Second);
        foreach (PlaceholderNode10 item in statement.Items)
            VisitWindowNode(item);
    }

    /// <summary>
    /// Start and End are bound before each item is passed to VisitOverNode.
    /// </summary>
    private void VisitDbccShrinkDatabase(PairedListNode statement)
    {
        BindNode(statement.Start);
        BindNode(statement.End);
        foreach (EmptyNode6 item in statement.Items)
            VisitOverNode(item);
    }
    

    /// <summary>
    /// Left and Right are bound before each child is passed to VisitCteNode.
    /// </summary>
    private void VisitDbccShrinkFile(BinaryExpressionNode statement)
    {
        BindNode(statement.Left);
        BindNode(statement.Right);
        foreach (ConstraintNode3 child in statement.Children)
            VisitCteNode(child);
    }

    /// <summary>
    /// WrappedNode is resolved as a simple name rather than bound.
    /// </summary>
    private void VisitDbccSqlPerf(WrapperNode7 statement)
    {
        ResolveSimpleName(statement.WrappedNode);
    }

    /// <summary>
    /// Each trace expression is bound in list order; an empty list binds nothing.
    /// </summary>
    private void VisitDbccTraceOff(ExpressionListNode8 statement)
    {
        foreach (SqlExpression item in statement.Items)
            BindNode(item);
    }

    /// <summary>
    /// Same walk as VisitDbccTraceOff, over an ArgumentListNode3.
    /// </summary>
    private void VisitDbccTraceOn(ArgumentListNode3 statement)
    {
        foreach (SqlExpression item in statement.Items)
            BindNode(item);
    }

    /// <summary>
    /// Same walk as VisitDbccTraceOff, over a ChildListNode3.
    /// </summary>
    private void VisitDbccTraceStatus(ChildListNode3 statement)
    {
        foreach (SqlExpression item in statement.Items)
            BindNode(item);
    }

    /// <summary>
    /// Operand, Condition and ElseValue are bound before the items, each item going to
    /// VisitValuesNode.
    /// </summary>
    private void VisitDbccUpdateUsage(ConditionalListNode statement)
    {
        BindNode(statement.Operand);
        BindNode(statement.Condition);
        BindNode(statement.ElseValue);
        foreach (PlainNode item in statement.Items)
            VisitValuesNode(item);
    }

    private void VisitDbccUserOptions(EmptyNode4 statement)
    {
        // No action.
    }

    /// <summary>
    /// Lower is bound before Upper; these are the only parts of the node this handler visits.
    /// </summary>
    private void VisitDbccCheckIdent(RangeNode3 statement)
    {
        BindNode(statement.Lower);
        BindNode(statement.Upper);
    }

    /// <summary>
    /// Head is bound first, then each entry goes to VisitDbccFileGroupEntry.
    /// </summary>
    private void VisitDbccCheckFileGroup(ListedNode statement)
    {
        BindNode(statement.Head);
        foreach (OptionNode opt in statement.Items)
            VisitDbccFileGroupEntry(opt);
    }

    /// <summary>
    /// Only Option is bound; any other part of an OptionNode is left unvisited.
    /// </summary>
    private void VisitDbccFileGroupEntry(OptionNode entry)
    {
        BindNode(entry.Option);
    }


    /// <summary>
    /// The three children are bound in order, each through BindNode.
    /// </summary>
    private void VisitDbccDbReindex(ThreeChildNode statement)
    {
        BindNode(statement.FirstChild);
        BindNode(statement.SecondChild);
        BindNode(statement.ThirdChild);
    }


    /// <summary>
    /// Single is bound first, then each parenthesised entry goes to VisitDbccCheckDbEntry.
    /// </summary>
    private void VisitDbccCheckDb(ChildAndListNode statement)
    {
        BindNode(statement.Single);
        foreach (ParenthesizedNode4 expr in statement.Items)
            VisitDbccCheckDbEntry(expr);
    }

    /// <summary>
    /// Only the inner node of the parentheses is bound.
    /// </summary>
    private void VisitDbccCheckDbEntry(ParenthesizedNode4 entry)
    {
        BindNode(entry.Inner);
    }

    private void VisitDbccCheckConstraints(CheckConstraintsStatement statement)
    {
        BindNode(statement.Target);
    }

    private void VisitDbccCheckCatalog(ChildAndListNode statement)
    {
        BindNode(statement?.Single);
    }

    private void VisitDbccCheckAlloc(SingleChildNode statement)
    {
        BindNode(statement.Operand);
    }

    /// <summary>
    /// Name is resolved through ResolveColumn before Argument is bound; a null node returns before
    /// either step.
    /// </summary>
    private void VisitDbccOptionSet(AssignmentNode7 optionSet)
    {
        if (optionSet is null)
            return;
        ResolveColumn(optionSet.Name);
        BindNode(optionSet.Argument);
    }
    #endregion
}
