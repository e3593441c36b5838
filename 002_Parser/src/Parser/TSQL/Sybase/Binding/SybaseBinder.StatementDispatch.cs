/*
 * Resolves the names inside one parsed Sybase statement at a time, working out which scope and
 * schema each statement binds under. BindStatementBody saves the binder's Scope and CurrentSchema.
 * It then either reuses the scope a declared object already holds or enters a fresh child scope,
 * and picks a handler by the statement's concrete type. Handlers walk the node's children in a
 * fixed order and pass each to BindNode, BindIdentifier or a narrower helper. DBCC statements are
 * dispatched a second time on their DBCC kind. The shared Master field marks the declaration whose
 * body is being bound, and the saved scope and schema are always put back before BindStatementBody
 * returns.
 */
using System;
using Parser.Base.Binding;
using Parser.Base.Interfaces.Ast;
using Parser.TSQL.Base;
using Util.Extensions;

namespace Parser.TSQL.Sybase.Binding;

public partial class SybaseBinder : BaseBinder
{
    public override void BindStatementBody(Parser.Base.AstNode statementNode)
    {
        // Nodes that are not statements are ignored before any binder state is read or changed, so
        // nothing needs restoring for them.
        if (statementNode is not IStatement scriptElement) return;
        // Scope and schema are captured here so the finally block can restore them, because the
        // branches below and the handlers may replace both.
        var scope = Scope;
        var schema = CurrentSchema;
        try
        {
            // A declared object that already carries a scope has its body bound inside that same
            // scope rather than a new one. It also becomes Master, and its schema becomes
            // CurrentSchema, so names in the body resolve against the declaring object.
            if (statementNode is IObjectDeclaration declaration && scriptElement.Scope != null)
            {
                Master = declaration;
                Scope = scriptElement.Scope;
                CurrentSchema = GetObjectSchema(Master);
            }
            else if (statementNode is not IdentifiedStatement and not CreateTableStatement4)
            {
                // Any other statement gets a new child of the current scope, stored on the
                // statement itself. IdentifiedStatement and CreateTableStatement4 skip this and
                // bind in the enclosing scope, and so does a declaration with no scope when it is
                // one of those two types.
                Scope = Scope.Enter(statementNode);
                scriptElement.AssignScope(Scope);
            }

            // Cases are tried from top to bottom and the first type that matches wins. A statement
            // type with no case gets the scope handling above but has nothing inside it bound.
            switch (scriptElement)
            {
                case AlterColumnStatement node: BindTableTypeBody(node); break;
                // These kinds only take part in scope entry and restore, and no identifiers inside
                // them are bound.
                case CreateSequenceStatement2 or EmptyStatement: break;
                case CreateProcedureStatement node: BindProcedureBody(node); break;
                case CompoundStatement8 node: BindModuleBody(node); break;
                case TriggerStatement2 node: BindCheckBody(node); break;
                case StatementBlock3 node: BindRoutineBody(node); break;
                case SelectStatement node: BindOutputClause(node); break;
                case InsertStatement node: BindInsertStatement(node); break;
                case UpdateStatement2 node: BindUpdateStatement(node); break;
                case DeleteStatement node: BindMergeSource(node); break;
                case CompoundStatement5 node: BindCreateTable(node); break;
                case MergeStatement8 node: BindDmlStatement(node); break;
                case CreateViewStatement3 node: BindViewColumnNames(node); break;
                case CreateFunctionStatement node: BindFunctionStatements(node); break;
                case CreateFunctionStatement2 node: BindProcedureStatements(node); break;
                case IfElseStatement node: BindIfStatement(node); break;
                // A statement list binds its inner statements in source order, all inside the
                // scope entered for the list.
                case StatementList node: BindNodes(node.Statements); break;
                case CreateTableStatement4 node: BindTableDeclaration(node); break;
                case TwoBranchStatement node: BindTwoOperands(node); break;
                case AlterRoleStatement node: BindOptionalSources(node); break;
                case PrivilegeStatement3 node: BindNameList(node); break;
                case GrantStatement3 node: BindOptionalNameList(node); break;
                case CreateUserTypeStatement node: BindCreateUser(node); break;
                case TableDefinitionStatement2 node: BindUpdateStatistics(node); break;
                case IndexDefinition3 node: BindIndexDeclaration(node); break;
                case AlterTableStatement3 node: ApplyAlterTable(node); break;
                case AlterIndexStatement node: BindNodeReference(node); break;
                case ConstraintListStatement node: BindOptionsList(node); break;
                case SchemaTransferStatement node: BindSingleOperand(node); break;
                case FlaggedStatement5 node: BindColumnReferences(node); break;
                case SingleExpressionStatement node: BindSingleClause(node); break;
                case DeclareVariableStatement node: BindDeclareStatement(node); break;
                case BoolOptionStatement node: BindRollbackName(node); break;
                case SingleExpressionStatement3 node: BindTransactionVariable(node); break;
                case CommitTransaction node: BindBeginTransactionName(node); break;
                case PrintStatement node: BindCommitName(node); break;
                case SingleChildStatement5 node: BindSavepointName(node); break;
                case NegatableStatement node: BindOpenCursor(node); break;
                case FetchStatement node: BindFetchStatement(node); break;
                case FlaggedStatement2 node: BindDeallocateCursor(node); break;
                case ComparisonStatement node: BindCloseCursor(node); break;
                case ConditionalStatement7 node: BindLoopStatement(node); break;
                case ExpressionStatement3 node: BindGotoLabel(node); break;
                case ChildStatement2 node: BindSourceExpression(node); break;
                case WrappedStatement7 node: BindTypeReference(node); break;
                case ConditionalBlockStatement2 node: BindAssignmentTarget(node); break;
                case OptionalStatement node: BindColumnReference(node); break;
                case NamedFlagStatement node: BindDefaultValue(node); break;
                case WrappedStatement3 node: SkipAuditStatement(node); break;
                case WrappedValueStatement node: SkipLoginStatement(node); break;
                case ClauseStatement node: SkipUserStatement(node); break;
                case ContentStatement node: SkipCredentialStatement(node); break;
                case WrappedStatement6 node: SkipResourcePoolStatement(node); break;
                case WrapperStatement2 node: SkipExtensionStatement(node); break;
                case WrapperStatement6 node: SkipEventStatement(node); break;
                case WrappedStatement4 node: SkipDatabaseStatement(node); break;
                case ChildStatement node: SkipIndexStatement(node); break;
                case OptionStatement3 node: SkipViewStatement(node); break;
                case OptionStatement2 node: BindDependencyList(node); break;
                case ItemListStatement2 node: SkipConstraintStatement(node); break;
                case StatementHolderNode node: SkipTypeStatement(node); break;
                case ReturnStatementNode node: SkipSynonymStatement(node); break;
                case SingleChildStatement3 node: SkipAssemblyStatement(node); break;
                case ExpressionStatement node: SkipColumnStatement(node); break;
                case CompoundStatement7 node: SkipFunctionStatement(node); break;
                case WrapperStatement4 node: SkipSecurityPolicyStatement(node); break;
                case SingleChildStatement node: SkipExternalTableStatement(node); break;
                case DropEventNotificationStatement node: SkipServerStatement(node); break;
                case WrappedStatement10 node: SkipEndpointStatement(node); break;
                case ContractStatement node: SkipContractStatement(node); break;
                case TsqlWrapperStatement node: SkipQueueStatement(node); break;
                case WrapperStatement9 node: SkipMessageTypeStatement(node); break;
                case BlockStatement4 node: BindVariableList(node); break;
                case DropIndexStatement node: BindUpdateAssignments(node); break;
                case SingleNameStatement node: SkipRouteStatement(node); break;
                case EmptyStatement3 node: SkipSchemaStatement(node); break;
                case WrappedStatement2 node: SkipBrokerStatement(node); break;
                case OtherSingleChildStatement node: BindPartitionFunction(node); break;
                case SingleOperandStatement2 node: SkipPartitionStatement(node); break;
                case ItemListStatement3 node: BindItems(node); break;
                case SingleChildStatement2 node: SkipSingleChildStatement2(node); break;
                case TargetStatement node: SkipTargetStatement(node); break;
                case WrapperStatement7 node: SkipWrapperStatement7(node); break;
                case SkipStatementNode node: SkipSkipStatementNode(node); break;
                case BodyStatement node: SkipBodyStatement(node); break;
                case ListStatementNode node: SkipListStatementNode(node); break;
                case SingleExpressionStatement2 node: SkipSingleExpressionStatement2(node); break;
                case SingleOperandStatement node: SkipSingleOperandStatement(node); break;
                case FlagStatement2 node: SkipFlagStatement2(node); break;
                case StatementBlock node: SkipStatementBlock(node); break;
                case TableListStatement node: SkipTableListStatement(node); break;
                case ExpressionStatementNode node: SkipExpressionStatementNode(node); break;
                case WrappedStatement9 node: SkipWrappedStatement9(node); break;
                case SingleNameStatement2 node: SkipSingleNameStatement2(node); break;
                case WrapperStatement8 node: SkipWrapperStatement8(node); break;
                case ClauseNode3 node: SkipClauseNode3(node); break;
                case ItemListStatement node: SkipItemListStatement(node); break;
                case FlaggedStatement node: SkipFlaggedStatement(node); break;
                case OptionStatement4 node: BindTableReference(node); break;
                case DropStatement node: BindTableNames(node); break;
                case DropTriggerStatement node: BindReferencedItems(node); break;
                case OptionalStatement2 node: SkipOptionalStatement2(node); break;
                case FlaggedStatement3 node: SkipFlaggedStatement3(node); break;
                case OptionStatement node: BindFunctionItems(node); break;
                case StatementWrapper2 node: SkipStatementWrapper2(node); break;
                case WrappedStatement5 node: SkipWrappedStatement5(node); break;
                case WrappedStatement node: SkipWrappedStatement(node); break;
                case CompoundStatement2 node: BindGrantTarget(node); break;
                case CreateTriggerStatement node: BindProcedureScope(node); break;
                case CreateStatementNode node: BindCreateLogin(node); break;
                case TriggerStatement4 node: BindVariableReferences(node); break;
                case TriggerStatement node: BindTriggerNames(node); break;
                case SetStatement node: BindSetStatement(node); break;
                case StatementAndBlockNode node: BindAtomicBlock(node); break;
                case BlockStatement node: BindBatchStatements(node); break;
                case ExecuteAsStatement node: BindExecuteStatement(node); break;
                case RaiseErrorStatement node: BindOutputClause(node); break;
                // As with the earlier empty case, these statements are matched only so they end
                // the switch without any binding.
                case PassThroughStatement or SingleChildStatement4: break;
                case DelimitedStatement node: BindThreeOperands(node); break;
                case CheckpointStatement node: BindSingleValue(node); break;
                case ContainerStatement node: BindStatisticsTarget(node); break;
                case AssignmentNode7 node: BindOptionalExpression(node); break;
                // DBCC commands go through a second dispatch on their DBCC kind, which decides
                // which child property holds the part to bind.
                case DbccStatement2 node: BindDbccStatement(node); break;
                case CreateExternalTableStatement node: BindExternalTableNoop(node); break;
                // This final group is matched on purpose with no handler, so it behaves the same
                // as an unmatched type.
                case PlainStatement2 or PlainStatement or FlaggedStatement4 or WaitForStatement or EmptyStatementNode
                    or AlterStatement or PairStatement or ExecuteStatement2 or TableActionStatement
                    or ProcedureDefinition2 or AlterDatabaseStatement: break;
            }
        }
        catch (Exception exception)
        {
            var message = exception.Message;
            ++SuppressedBindFailures;
        }
        finally
        {
            // This runs even when a handler throws, for example on an unknown DBCC kind, so the
            // next statement never inherits this statement's scope or schema.
            Scope = scope;
            CurrentSchema = schema;
            // Master is not saved and restored like Scope. It is cleared only when this statement
            // set it, so a nested statement that did not become Master leaves the enclosing
            // declaration in place for later handlers.
            if (Master == statementNode) Master = null;
        }
    }

    /// <summary>
    /// The two operands are bound before any list, and then each list is walked in order. An empty
    /// list binds nothing and does not stop the later lists.
    /// </summary>
    private void BindCreateTable(CompoundStatement5 node)
    {
        BindIdentifier(node.FirstOperand);
        BindIdentifier(node.SecondOperand);
        node.Clauses.ForEach(BindNamedItem);
        // Each condition item binds its option block through the same helper used for
        // Declarations, and then its target value as an identifier.
        node.Conditions.ForEach((BackupLogNode item) =>
        {
            BindColumnDefinition(item.Option);
            BindTriggerTarget(item.Target);
        });
        node.Assignments.ForEach(BindRangePair);
        node.Declarations.ForEach(BindColumnDefinition);
        node.Arguments.ForEach(BindPartitionClause);
        node.Hints.ForEach(BindConstraintGroup);
        // Modifiers are visited but go to an empty handler, so nothing inside them is bound.
        node.Modifiers.ForEach(BindNoOp);
    }

    private void BindNoOp(TripleChildNode3 node)
    {
    }

    /// <summary>
    /// A constraint group has no name of its own, and each entry is bound like a top-level clause:
    /// name as identifier, then path.
    /// </summary>
    private void BindConstraintGroup(EntriesNode node)
    {
        node.Entries.ForEach(BindNamedItem);
    }

    private void BindPartitionClause(SingleChildNode5 node)
    {
        BindIdentifier(node.Operand);
    }

    /// <summary>
    /// Both parts of the pair go through the general BindNode, in first-then-second order.
    /// </summary>
    private void BindRangePair(FileOrFilegroupSpec node)
    {
        BindNode(node.FirstPart);
        BindNode(node.SecondPart);
    }

    private void BindTriggerTarget(BackupLogOptionNode node)
    {
        BindIdentifier(node.Value);
    }

    /// <summary>
    /// Every option slot is passed to BindNode except Destination, which is the one slot bound as
    /// an identifier. Extra entries are then handed to BindHeader one by one.
    /// </summary>
    private void BindColumnDefinition(BackupOptionsNode node)
    {
        BindNode(node.Disk);
        BindNode(node.Tape);
        BindNode(node.Url);
        BindNode(node.Mirror);
        BindNode(node.Checksum);
        BindNode(node.Password);
        BindNode(node.Expiry);
        BindNode(node.Label);
        BindNode(node.Description);
        BindIdentifier(node.Destination);
        BindNode(node.Retention);
        node.Extras.ForEach(BindHeader);
    }

    /// <summary>
    /// The item's name is bound as an identifier first and its path as a general node after it.
    /// </summary>
    private void BindNamedItem(BackupDeviceNode node)
    {
        BindIdentifier(node.Name);
        BindNode(node.Path);
    }

    private void BindDbccStatement(DbccStatement2 node)
    {
        // Only the property that belongs to the detected kind is bound. For example, CheckTable
        // reads Flag as a column-list clause and CleanTable reads Table as a three-part node, and
        // every other property is ignored for that statement.
        switch (node.GetDbccType())
        {
            case DbccType.CheckAlloc:
                BindCheckAlloc(node.Argument);
                break;
            case DbccType.CheckCatalog:
                BindCheckCatalog(node.Option);
                break;
            case DbccType.CheckConstraints:
                BindCheckConstraints(node.Command);
                break;
            case DbccType.CheckDb:
                BindCheckDb(node.Target);
                break;
            case DbccType.CheckFileGroup:
                BindCheckFileGroup(node.Parameter);
                break;
            case DbccType.CheckIdent:
                BindCheckIdent(node.Setting);
                break;
            case DbccType.CheckTable:
                BindCheckTable(node.Flag);
                break;
            case DbccType.CleanTable:
                BindCleanTable(node.Table);
                break;
            case DbccType.CloneDatabase:
                BindCloneDatabase(node.SecondaryIndex);
                break;
            case DbccType.DbReindex:
                BindDbReindex(node.Column);
                break;
            case DbccType.DllNameFree:
                BindDllNameFree((DbccDllNameFreeOption)node.Status);
                break;
            case DbccType.DropCleanBuffers:
                BindDropCleanBuffers(node.Result);
                break;
            case DbccType.FreeProcCache:
                BindFreeProcCache(node.Trace);
                break;
            case DbccType.FreeSessionCache:
                BindFreeSessionCache(node.Row);
                break;
            case DbccType.FreeSystemCache:
                BindFreeSystemCache(node.Schema);
                break;
            case DbccType.Help:
                BindHelp(node.Database);
                break;
            case DbccType.IndexBuffer:
                BindIndexBuffer(node.Repair);
                break;
            case DbccType.IndexDefrag:
                BindIndexDefrag(node.Check);
                break;
            case DbccType.OpenTran:
                BindOpenTran(node.Report);
                break;
            case DbccType.OutputBuffer:
                BindOutputBuffer(node.Summary);
                break;
            case DbccType.ProcCache:
                BindProcCache(node.Limit);
                break;
            case DbccType.ShowContig:
                BindShowContig(node.Sort);
                break;
            case DbccType.ShowStatistics:
                BindShowStatistics(node.Filter);
                break;
            case DbccType.ShrinkDatabase:
                BindShrinkDatabase(node.Group);
                break;
            case DbccType.ShrinkFile:
                BindShrinkFile(node.SecurityTarget);
                break;
            case DbccType.SqlPerf:
                BindSqlPerf((WrapperNode7)node.SecurityFilter);
                break;
            case DbccType.TraceOff:
                BindTraceOff(node.SecurityRole);
                break;
            case DbccType.TraceOn:
                BindTraceOn(node.SecurityPredicate);
                break;
            case DbccType.TraceStatus:
                BindTraceStatus(node.SecurityAction);
                break;
            case DbccType.UpdateUsage:
                BindUpdateUsage(node.SecurityPolicy);
                break;
            case DbccType.UserOptions:
                BindUserOptions(node.SecurityOptions);
                break;
            default:
                // A kind with no case throws here. The exception ends this statement's binding,
                // and the finally block in BindStatementBody still restores scope and schema.
                throw new ArgumentOutOfRangeException();
        }
    }

    private void BindCheckTable(ColumnListClause node)
    {
        // The table is bound as a name reference before the column list, and each column then goes
        // through BindContentNode in list order.
        BindNameReference(node.Table);
        foreach (var item in node.Columns)
        {
            BindContentNode(item);
        }
    }

    /// <summary>
    /// The three parts are bound in declaration order with no check between them.
    /// </summary>
    private void BindCleanTable(TriplePartNode node)
    {
        BindNode(node.First);
        BindNode(node.Second);
        BindNode(node.Third);
    }

    private void BindCloneDatabase(RangeClause node)
    {
        // Both range bounds are bound as identifiers before the list of ranges, whose items go to
        // an empty-bodied helper.
        BindIdentifier(node.Start);
        BindIdentifier(node.End);
        foreach (var item in node.Ranges)
        {
            SkipPlaceholderNode4(item);
        }
    }

    private void BindDllNameFree(DbccDllNameFreeOption node)
    {
        BindIdentifier(node.Inner);
    }

    /// <summary>
    /// Nothing is bound for this DBCC kind, and the node is accepted only so the dispatch has a
    /// target.
    /// </summary>
    private void BindDropCleanBuffers(PlaceholderNode8 node)
    {
    }

    private void BindFreeProcCache(WrapperNode2 node)
    {
        BindNode(node.Inner);
    }

    private void BindFreeSessionCache(EmptyNode5 node)
    {
    }

    /// <summary>
    /// The head is bound as an identifier, while the listed items go to a helper that binds nothing
    /// from them.
    /// </summary>
    private void BindFreeSystemCache(CommonTableBlock node)
    {
        BindIdentifier(node.Head);
        foreach (var item in node.Items)
        {
            SkipMarker(item);
        }
    }

    private void BindHelp(ListWrapperNode node)
    {
        BindNode(node.Clause);
    }

    private void BindIndexBuffer(PairNode9 node)
    {
        BindNode(node.First);
        BindNode(node.Second);
    }

    /// <summary>
    /// All four parts are bound in order, from first to fourth.
    /// </summary>
    private void BindIndexDefrag(FourPartNode2 node)
    {
        BindNode(node.FirstPart);
        BindNode(node.SecondPart);
        BindNode(node.ThirdPart);
        BindNode(node.FourthPart);
    }

    private void BindOpenTran(ChildWrapperNode2 node)
    {
        BindNode(node.Target);
    }

    private void BindOutputBuffer(ConditionPairNode node)
    {
        BindNode(node.Left);
        BindNode(node.Right);
    }

    private void BindProcCache(EmptyNode7 node)
    {
    }

    /// <summary>
    /// Head and tail are bound as general nodes, and the items in between are only passed on to an
    /// empty-bodied helper.
    /// </summary>
    private void BindShowContig(ArgumentListNode node)
    {
        BindNode(node.Head);
        BindNode(node.Tail);
        foreach (var item in node.Items)
        {
            SkipEmptyNode3(item);
        }
    }

    private void BindShowStatistics(OperandPairNode2 node)
    {
        BindNode(node.First);
        BindNode(node.Second);
        foreach (var item in node.Items)
        {
            SkipPlaceholderNode10(item);
        }
    }

    private void BindShrinkDatabase(PairedListNode node)
    {
        BindNode(node.Start);
        BindNode(node.End);
        foreach (var item in node.Items)
        {
            SkipEmptyNode6(item);
        }
    }

    /// <summary>
    /// Left and right operands are bound, but the child list is not bound further.
    /// </summary>
    private void BindShrinkFile(BinaryExpressionNode node)
    {
        BindNode(node.Left);
        BindNode(node.Right);
        foreach (var item in node.Children)
        {
            SkipConstraintNode3(item);
        }
    }

    /// <summary>
    /// The single wrapped node is bound as an identifier rather than as a general node.
    /// </summary>
    private void BindSqlPerf(WrapperNode7 node)
    {
        BindIdentifier(node.WrappedNode);
    }

    /// <summary>
    /// Every argument is bound in list order, so an empty list leaves this DBCC kind with nothing
    /// bound.
    /// </summary>
    private void BindTraceOff(ExpressionListNode8 node)
    {
        foreach (var item in node.Items)
        {
            BindNode(item);
        }
    }

    private void BindTraceOn(ArgumentListNode3 node)
    {
        foreach (var item in node.Items)
        {
            BindNode(item);
        }
    }

    private void BindTraceStatus(ChildListNode3 node)
    {
        foreach (var item in node.Items)
        {
            BindNode(item);
        }
    }

    /// <summary>
    /// Operand, condition and else value are bound in that order before the item list, which
    /// receives no binding of its own.
    /// </summary>
    private void BindUpdateUsage(ConditionalListNode node)
    {
        BindNode(node.Operand);
        BindNode(node.Condition);
        BindNode(node.ElseValue);
        foreach (var item in node.Items)
        {
            SkipPlainNode(item);
        }
    }

    private void BindUserOptions(EmptyNode4 node)
    {
    }

    /// <summary>
    /// The lower bound is bound before the upper one, and both go through BindNode.
    /// </summary>
    private void BindCheckIdent(RangeNode3 node)
    {
        BindNode(node.Lower);
        BindNode(node.Upper);
    }

    /// <summary>
    /// The head is bound first, and then each listed option is unwrapped and bound one at a time.
    /// </summary>
    private void BindCheckFileGroup(ListedNode node)
    {
        BindNode(node.Head);
        foreach (var item in node.Items)
        {
            BindFileGroupItem(item);
        }
    }

    private void BindFileGroupItem(OptionNode node)
    {
        BindNode(node.Option);
    }

    private void BindDbReindex(ThreeChildNode node)
    {
        BindNode(node.FirstChild);
        BindNode(node.SecondChild);
        BindNode(node.ThirdChild);
    }

    /// <summary>
    /// The single leading child is bound before the list, and each list entry is a parenthesised
    /// wrapper whose inner node is bound.
    /// </summary>
    private void BindCheckDb(ChildAndListNode node)
    {
        BindNode(node.Single);
        foreach (var item in node.Items)
        {
            BindCheckDbItem(item);
        }
    }

    private void BindCheckDbItem(ParenthesizedNode4 node)
    {
        BindNode(node.Inner);
    }

    private void BindCheckConstraints(CheckConstraintsStatement node)
    {
        BindNode(node.Target);
    }

    private void BindCheckCatalog(ChildAndListNode node)
    {
        BindNode(node?.Single);
    }

    private void BindCheckAlloc(SingleChildNode node)
    {
        BindNode(node.Operand);
    }

    /// <summary>
    /// The parameter is nullable, so an absent clause returns here without touching the binder.
    /// </summary>
    private void BindOptionalExpression(AssignmentNode7? node)
    {
        if (node == null)
        {
            return;
        }
        // The name is bound as a name reference before the argument, so it is resolved in the
        // scope active for the enclosing statement.
        BindNameReference(node.Name);
        BindNode(node.Argument);
    }
}
