/*
 * Binds each parsed statement by choosing a routine from the statement's node type, and keeps the
 * binder's scope, current schema and current declaration (Master) right around that call.
 * BindStatementBody is the entry point. It reuses or enters a scope, runs one Bind or Skip routine
 * from its type switch, and then puts the saved state back. Those routines walk the statement's
 * child nodes through BindNode, BindIdentifier, ResolveObjectName and the Resolve calls on name
 * clauses. The rename and DBCC routines read a kind value off the statement to choose which
 * children to bind. CreateMasterContext fills a context manager with the objects from
 * BuildMasterContext and freezes it.
 */
namespace Parser.TSQL.FabricWarehouse.Binding;

using System;
using Parser.Base.Binding;
using Parser.Base.Interfaces;
using Parser.Base;
using Parser.Base.Interfaces.Ast;
using Parser.TSQL.Base;
using Meta;
using Util.Extensions;

public partial class FabricWarehouseBinder : BaseBinder
{
    /// <summary>
    /// Read access to the shared master context.
    /// </summary>
    public static FabricWarehouseContextManager SharedMasterContext => s_contextDefinitions.Value;

    /// <summary>
    /// Static factory that builds the context from scratch: a manager over a new semantic engine,
    /// named master, then filled with the objects BuildMasterContext returns. It
    /// reads no binder state, so the result is the same whichever binder or thread asks for it.
    /// </summary>
    private static FabricWarehouseContextManager CreateMasterContext()
    {
        var cm = new FabricWarehouseContextManager(new FabricWarehouseSemanticSqlEngine(), default(IdentifierComparisonMode));
        cm.SetDatabaseName("master");

        cm.AddObjects(BuildMasterContext());
        // Freeze is called only after AddObjects has received the full set from
        // BuildMasterContext, so everything in the catalogue is already present when it is frozen.
        cm.Freeze();
        return cm;
    }

    /// <summary>
    /// Binds one statement. Non-statement nodes are ignored. The statement gets its scope, and then
    /// the type switch calls the single routine for its node type. Whatever happens inside, Scope
    /// and CurrentSchema return to their values on entry, and Master is cleared if this statement
    /// set it, so the next statement bound by the caller starts from the caller's state.
    /// </summary>
    public override void BindStatementBody(AstNode statementNode)
    {
        // Only IStatement nodes are bound. Any other node returns here, before any state is saved
        // or changed.
        if (statementNode is not IStatement statement) return;

        // Both values are captured before either branch below can change them and are written back
        // in the finally block. A scope entered or a schema switched for this statement therefore
        // never carries over to the next one, even when a binding routine throws.
        var previousScope = Scope;
        var previousSchema = CurrentSchema;

        // An exception from any routine below, for example the ArgumentOutOfRangeException thrown
        // for a rename or DBCC kind with no case, is counted in SuppressedBindFailures after the
        // switch. It ends the binding of this statement only, and the finally block still
        // restores the saved state.
        try
        {
            // An object declaration that already has a scope keeps that scope instead of entering
            // a new one. It becomes Master for the rest of this call, and CurrentSchema switches
            // to the schema GetObjectSchema derives from it, so the routines below run with that
            // schema as current. A declaration whose Scope is still null falls through to the next
            // branch.
            if (statement is IObjectDeclaration objectDeclaration && statement.Scope is not null)
            {
                Master = objectDeclaration;
                Scope = statement.Scope;
                CurrentSchema = GetObjectSchema(Master);
            }
            else if (statement is not IdentifiedStatement)
            {
                // Every other statement, except an IdentifiedStatement, gets a new scope entered
                // from the current one, and that scope is recorded on the statement. An
                // IdentifiedStatement keeps whatever scope was current when it was reached.
                Scope = Scope.Enter(statementNode);
                statement.AssignScope(Scope);
            }

            // These two types get the scope handling above but no binding. The return still runs
            // the finally block, so the saved state is restored.
            if (statement is CreateSequenceStatement2 || statement is EmptyStatement)
            {
                return;
            }

            // Cases are tested top to bottom and the first matching type wins, so if one listed
            // type derives from another, the later case never runs for it. A statement whose type
            // matches no case gets only the scope handling above.
            switch (statement)
            {
                case CreateProcedureStatement createProcedure:
                    EnterProcedureScope(createProcedure);
                    break;
                case StatementBlock3 statementBlock:
                    BindStatementBodiesOf(statementBlock);
                    break;
                case SelectStatement select:
                    BindSelectStatement(select);
                    break;
                case InsertStatement insert:
                    BindInsertStatement(insert);
                    break;
                case UpdateStatement2 update:
                    BindUpdateStatement(update);
                    break;
                // A DELETE goes only through BindTableSource; no other routine in this switch sees
                // it.
                case DeleteStatement delete:
                    BindTableSource(delete);
                    break;
                case CompoundStatement5 compound:
                    BindCreateTableStatement(compound);
                    break;
                case MergeStatement8 merge:
                    BindDmlStatement(merge);
                    break;
                case CreateViewStatement3 createView:
                    BindViewColumnReferences(createView);
                    break;
                case CreateViewStatement2 createIndexedView:
                    BindIndexedViewColumnReferences(createIndexedView);
                    break;
                case CreateFunctionStatement createFunction:
                    BindFunctionBody(createFunction);
                    break;
                case IfElseStatement @if:
                    BindIfStatement(@if);
                    break;
                case StatementList statementList:
                    BindChildNodes(statementList.Statements);
                    break;
                case CreateTableStatement3 createTable:
                    BindCreateTable(createTable);
                    break;
                case TwoBranchStatement twoBranch:
                    BindNamePair(twoBranch);
                    break;
                case CreateUserTypeStatement createUserType:
                    BindCreateUser(createUserType);
                    break;
                case TableDefinitionStatement2 tableDefinition:
                    BindStatisticsUpdate(tableDefinition);
                    break;
                case AlterIndexStatement2 indexDefinition:
                    BindIndexDefinition(indexDefinition);
                    break;
                case AlterTableStatement3 alterTable:
                    BindAlterTable(alterTable);
                    break;
                case AlterIndexStatement alterIndex:
                    BindDefinitionReference(alterIndex);
                    break;
                // The variable names in these cases do not always match the routine they call. The
                // case type alone decides the routine, as with CommitTransaction going to
                // BindRollbackTransaction and PrintStatement going to BindCommitTransaction.
                case FlaggedStatement5 resultColumns:
                    LinkResultColumnReferences(resultColumns);
                    break;
                case SingleExpressionStatement singleExpression:
                    BindOptionalExpression(singleExpression);
                    break;
                case DeclareVariableStatement declareVariable:
                    BindDeclareStatement(declareVariable);
                    break;
                case BoolOptionStatement saveTransaction:
                    BindSaveTransaction(saveTransaction);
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
                case ConditionalStatement7 conditional:
                    BindExpressionAndBody(conditional);
                    break;
                case ExpressionStatement3 gotoLabel:
                    BindGotoLabel(gotoLabel);
                    break;
                case ChildStatement2 simpleName:
                    BindSimpleName(simpleName);
                    break;
                case WrappedStatement7 argumentNode:
                    BindArgumentNode(argumentNode);
                    break;
                case ConditionalBlockStatement2 executeNode:
                    BindExecuteNode(executeNode);
                    break;
                case OptionalStatement returnNode:
                    BindReturnNode(returnNode);
                    break;
                case NamedFlagStatement referenceNode:
                    BindReferenceNode(referenceNode);
                    break;
                case WrappedStatement3 nodeA:
                    SkipWrappedStatement3(nodeA);
                    break;
                case WrappedValueStatement nodeB:
                    SkipWrappedValueStatement(nodeB);
                    break;
                case ClauseStatement nodeC:
                    SkipClauseStatement(nodeC);
                    break;
                case ContentStatement nodeD:
                    SkipContentStatement(nodeD);
                    break;
                case WrappedStatement6 nodeE:
                    SkipWrappedStatement6(nodeE);
                    break;
                case WrapperStatement2 nodeF:
                    SkipWrapperStatement2(nodeF);
                    break;
                case WrapperStatement6 nodeG:
                    SkipWrapperStatement6(nodeG);
                    break;
                case WrappedStatement4 nodeH:
                    SkipWrappedStatement4(nodeH);
                    break;
                case ChildStatement nodeI:
                    SkipChildStatement(nodeI);
                    break;
                case OptionStatement3 nodeJ:
                    SkipOptionStatement3(nodeJ);
                    break;
                case OptionStatement2 nameListNode:
                    BindNameListNode(nameListNode);
                    break;
                case ItemListStatement2 nodeK:
                    SkipItemListStatement2(nodeK);
                    break;
                case StatementHolderNode nodeL:
                    SkipStatementHolderNode(nodeL);
                    break;
                case ReturnStatementNode nodeM:
                    SkipReturnStatementNode(nodeM);
                    break;
                case SingleChildStatement3 nodeN:
                    SkipSingleChildStatement3(nodeN);
                    break;
                case ExpressionStatement nodeO:
                    SkipExpressionStatement(nodeO);
                    break;
                case CompoundStatement7 nodeP:
                    SkipCompoundStatement7(nodeP);
                    break;
                case WrapperStatement4 nodeQ:
                    SkipWrapperStatement4(nodeQ);
                    break;
                case SingleChildStatement nodeR:
                    SkipSingleChildStatement(nodeR);
                    break;
                case DropEventNotificationStatement nodeS:
                    SkipDropEventNotificationStatement(nodeS);
                    break;
                case WrappedStatement10 nodeT:
                    SkipWrappedStatement10(nodeT);
                    break;
                case ContractStatement nodeU:
                    SkipContractStatement(nodeU);
                    break;
                case TsqlWrapperStatement nodeV:
                    SkipTsqlWrapperStatement(nodeV);
                    break;
                case WrapperStatement9 nodeW:
                    SkipWrapperStatement9(nodeW);
                    break;
                case BlockStatement4 nameSet:
                    BindNameSet(nameSet);
                    break;
                case DropIndexStatement dropIndex:
                    BindBatchStatements(dropIndex);
                    break;
                case SingleNameStatement nodeX:
                    SkipSingleNameStatement(nodeX);
                    break;
                case EmptyStatement3 nodeY:
                    SkipEmptyStatement3(nodeY);
                    break;
                case WrappedStatement2 nodeZ:
                    SkipWrappedStatement2(nodeZ);
                    break;
                case OtherSingleChildStatement partitionFunction:
                    BindPartitionFunction(partitionFunction);
                    break;
                case SingleOperandStatement2 nodeAa:
                    SkipNodeAa(nodeAa);
                    break;
                case ItemListStatement3 nameListHolder:
                    BindNameListHolder(nameListHolder);
                    break;
                case SingleChildStatement2 nodeAb:
                    SkipNodeAb(nodeAb);
                    break;
                case TargetStatement nodeAc:
                    SkipNodeAc(nodeAc);
                    break;
                case WrapperStatement7 nodeAd:
                    SkipNodeAd(nodeAd);
                    break;
                case SkipStatementNode nodeAe:
                    SkipNodeAe(nodeAe);
                    break;
                case BodyStatement nodeAf:
                    SkipNodeAf(nodeAf);
                    break;
                case ListStatementNode nodeAg:
                    SkipNodeAg(nodeAg);
                    break;
                case SingleExpressionStatement2 nodeAh:
                    SkipNodeAh(nodeAh);
                    break;
                case SingleOperandStatement nodeAi:
                    SkipNodeAi(nodeAi);
                    break;
                case FlagStatement2 nodeAj:
                    SkipNodeAj(nodeAj);
                    break;
                case StatementBlock nodeAk:
                    SkipNodeAk(nodeAk);
                    break;
                case TableListStatement nodeAl:
                    SkipNodeAl(nodeAl);
                    break;
                case ExpressionStatementNode nodeAm:
                    SkipNodeAm(nodeAm);
                    break;
                case WrappedStatement9 nodeAn:
                    SkipNodeAn(nodeAn);
                    break;
                case SingleNameStatement2 nodeAo:
                    SkipNodeAo(nodeAo);
                    break;
                case WrapperStatement8 nodeAp:
                    SkipNodeAp(nodeAp);
                    break;
                case ClauseNode3 nodeAq:
                    SkipNodeAq(nodeAq);
                    break;
                case ItemListStatement nodeAr:
                    SkipNodeAr(nodeAr);
                    break;
                case FlaggedStatement nodeAs:
                    SkipNodeAs(nodeAs);
                    break;
                case OptionStatement4 declaredNodeWrapper:
                    BindDeclaredNodeWrapper(declaredNodeWrapper);
                    break;
                case DropStatement drop:
                    BindTableNames(drop);
                    break;
                case DropTriggerStatement dropTrigger:
                    BindNameListHolderB(dropTrigger);
                    break;
                case OptionalStatement2 nodeAt:
                    SkipNodeAt(nodeAt);
                    break;
                case FlaggedStatement3 nodeAu:
                    SkipNodeAu(nodeAu);
                    break;
                case OptionStatement viewNameHolder:
                    BindViewNameHolder(viewNameHolder);
                    break;
                case StatementWrapper2 nodeAv:
                    SkipNodeAv(nodeAv);
                    break;
                case WrappedStatement5 nodeAw:
                    SkipNodeAw(nodeAw);
                    break;
                case WrappedStatement nodeAx:
                    SkipNodeAx(nodeAx);
                    break;
                case CompoundStatement2 singleReference:
                    BindSingleReference(singleReference);
                    break;
                case CreateTriggerStatement createTrigger:
                    BindModuleStatements(createTrigger);
                    break;
                case CreateStatementNode createLogin:
                    BindCreateLoginOptions(createLogin);
                    break;
                case TriggerStatement4 referencedObjects:
                    BindReferencedObjectNames(referencedObjects);
                    break;
                case TriggerStatement objectNameList:
                    BindObjectNameList(objectNameList);
                    break;
                case WrappedNode3 setStatement:
                    BindSetStatement(setStatement);
                    break;
                case StatementAndBlockNode atomicBlock:
                    BindAtomicBlock(atomicBlock);
                    break;
                case BlockStatement statementBlocks:
                    BindStatementBlocks(statementBlocks);
                    break;
                case ExecuteAsStatement execute:
                    BindExecuteStatement(execute);
                    break;
                case RaiseErrorStatement raiseError:
                    BindNamedOptions(raiseError);
                    break;
                // These two types match a case that does nothing, so they leave the switch with no
                // binding beyond the scope entered above.
                case PassThroughStatement:
                case SingleChildStatement4:
                    break;
                case DelimitedStatement delimited:
                    BindThreeExpressions(delimited);
                    break;
                case CheckpointStatement checkpoint:
                    BindWrappedExpression(checkpoint);
                    break;
                case ContainerStatement container:
                    BindStatisticsClause(container);
                    break;
                case AssignmentNode7 assignment:
                    BindNameAndExpression(assignment);
                    break;
                case DbccStatement2 dbcc:
                    BindDbccStatement(dbcc);
                    break;
                // Matched and ignored, the same as the pass-through cases. Because they match
                // here, none of the cases that follow is tested for them.
                case PlainStatement2:
                case PlainStatement:
                case FlaggedStatement4:
                case WaitForStatement:
                case AlterStatement:
                    break;
                // External table creation goes to BindPlaceholderNode, whose body is empty, so
                // nothing inside the statement is bound.
                case CreateExternalTableStatement createExternalTable:
                    BindPlaceholderNode(createExternalTable);
                    break;
                case RenameStatement2 renameStatement:
                    BindRenameStatement(renameStatement);
                    break;
            }
        }
        catch (Exception)
        {
            ++SuppressedBindFailures;
        }
        finally
        {
            // The restore runs on every exit path: normal completion, the early return for
            // sequence and empty statements, and a counted exception.
            Scope = previousScope;
            CurrentSchema = previousSchema;

            // Master is not saved and restored like Scope; it is cleared only when this same
            // statement set it in the first branch. A nested statement that is not a declaration
            // therefore leaves the enclosing declaration in place as Master.
            if (ReferenceEquals(Master, statement))
            {
                Master = null;
            }
        }
    }

    /// <summary>
    /// Chooses which name clauses to resolve from the rename kind. A database rename resolves
    /// TableClause and ColumnClause as database names. A table rename resolves NewName through
    /// ResolveObjectName and OldName as a table reference. A column rename resolves TargetName
    /// through ResolveObjectName and both SchemaClause and ObjectTypeClause as table-column
    /// references.
    /// </summary>
    private void BindRenameStatement(RenameStatement2 statement)
    {
        switch (statement.GetRenameKind())
        {
            case RenameType.Database:
                ResolveNameAs(statement.TableClause, ResolvedKind.DatabaseName, ContextType.Database);
                ResolveNameAs(statement.ColumnClause, ResolvedKind.DatabaseName, ContextType.Database);
                break;
            case RenameType.Table:
                // ResolveObjectName receives the whole statement along with the name, unlike the
                // direct ResolveNameAs calls beside it, which get only a kind and a context type.
                ResolveObjectName(statement.NewName, statement);
                ResolveNameAs(statement.OldName, ResolvedKind.Reference, ContextType.Table);
                break;
            case RenameType.TableColumn:
                ResolveObjectName(statement.TargetName, statement);
                ResolveNameAs(statement.SchemaClause, ResolvedKind.Reference, ContextType.TableColumn);
                ResolveNameAs(statement.ObjectTypeClause, ResolvedKind.Reference, ContextType.TableColumn);
                break;
            // Any other kind throws before anything is resolved. BindStatementBody counts the
            // exception, so the statement is left with none of its names resolved.
            default:
                throw new ArgumentOutOfRangeException();
        }
    }

    /// <summary>
    /// Accepts a CREATE EXTERNAL TABLE node and binds nothing, so none of its names are resolved by
    /// this binder.
    /// </summary>
    private void BindPlaceholderNode(CreateExternalTableStatement statement)
    {
    }

    /// <summary>
    /// Walks every part of a CompoundStatement5 in a fixed order: the two operands as identifiers,
    /// then each list in turn, with each item sent to the helper for its node type. A condition
    /// leads to two bindings, its Option through BindColumnDefinition and its Target through
    /// BindOwnerName. Declarations reuse BindColumnDefinition, and Modifiers go to BindEmptyNode,
    /// which binds nothing. An empty list leads to no calls.
    /// </summary>
    private void BindCreateTableStatement(CompoundStatement5 statement)
    {
        BindIdentifier(statement.FirstOperand);
        BindIdentifier(statement.SecondOperand);
        statement.Clauses.ForEach(BindColumnReference);
        statement.Conditions.ForEach(condition =>
        {
            BindColumnDefinition(condition.Option);
            BindOwnerName(condition.Target);
        });
        statement.Assignments.ForEach(BindPairedNames);
        statement.Declarations.ForEach(BindColumnDefinition);
        statement.Arguments.ForEach(BindSingleName);
        statement.Hints.ForEach(BindColumnList);
        statement.Modifiers.ForEach(BindEmptyNode);
    }

    /// <summary>
    /// Takes a modifier and binds nothing, so modifier nodes stay unbound.
    /// </summary>
    private void BindEmptyNode(TripleChildNode3 node)
    {
    }

    /// <summary>
    /// Each entry goes through BindColumnReference, so it has its Name bound as an identifier and
    /// its Path as a general node.
    /// </summary>
    private void BindColumnList(EntriesNode node)
    {
        node.Entries.ForEach(BindColumnReference);
    }

    private void BindSingleName(SingleChildNode5 node)
    {
        BindIdentifier(node.Operand);
    }

    /// <summary>
    /// Binds FirstPart, then SecondPart, both with the general BindNode.
    /// </summary>
    private void BindPairedNames(FileOrFilegroupSpec node)
    {
        BindNode(node.FirstPart);
        BindNode(node.SecondPart);
    }

    /// <summary>
    /// Only Value is bound, as an identifier.
    /// </summary>
    private void BindOwnerName(BackupLogOptionNode node)
    {
        BindIdentifier(node.Value);
    }

    /// <summary>
    /// Binds each option slot with BindNode, in the order listed. Destination is the exception: it
    /// goes through BindIdentifier. After all slots are bound, each Extras item is passed to
    /// BindTableDeclaration.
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
        node.Extras.ForEach(BindTableDeclaration);
    }

    /// <summary>
    /// Name is bound as an identifier and Path as a general node, in that order. BindColumnList and
    /// BindCheckTableStatement both reach this helper.
    /// </summary>
    private void BindColumnReference(BackupDeviceNode node)
    {
        BindIdentifier(node.Name);
        BindNode(node.Path);
    }

    /// <summary>
    /// Each DBCC kind binds exactly one property of the statement, through the routine for that
    /// kind, and leaves every other property unbound. For example, DbccType.CheckTable passes
    /// statement.Flag to BindCheckTableStatement, which binds its table and then each listed
    /// column. DbccType.ShrinkFile passes statement.SecurityTarget to BindShrinkFileStatement.
    /// </summary>
    private void BindDbccStatement(DbccStatement2 statement)
    {
        switch (statement.GetDbccType())
        {
            case DbccType.CheckAlloc:
                BindDefaultExpression(statement.Argument);
                break;
            case DbccType.CheckCatalog:
                BindValueExpression(statement.Option);
                break;
            case DbccType.CheckConstraints:
                BindSingleExpression(statement.Command);
                break;
            case DbccType.CheckDb:
                BindCheckDbStatement(statement.Target);
                break;
            case DbccType.CheckFileGroup:
                BindCheckFileGroupStatement(statement.Parameter);
                break;
            case DbccType.CheckIdent:
                BindCheckIdentStatement(statement.Setting);
                break;
            case DbccType.CheckTable:
                BindCheckTableStatement(statement.Flag);
                break;
            case DbccType.CleanTable:
                BindCleanTableStatement(statement.Table);
                break;
            case DbccType.CloneDatabase:
                BindCloneDatabaseStatement(statement.SecondaryIndex);
                break;
            case DbccType.DbReindex:
                BindDbReindexStatement(statement.Column);
                break;
            case DbccType.DllNameFree:
                BindDllNameFreeStatement((DbccDllNameFreeOption)statement.Status);
                break;
            case DbccType.DropCleanBuffers:
                BindDropCleanBuffersStatement(statement.Result);
                break;
            case DbccType.FreeProcCache:
                BindFreeProcCacheStatement(statement.Trace);
                break;
            case DbccType.FreeSessionCache:
                BindFreeSessionCacheStatement(statement.Row);
                break;
            case DbccType.FreeSystemCache:
                BindFreeSystemCacheStatement(statement.Schema);
                break;
            case DbccType.Help:
                BindHelpStatement(statement.Database);
                break;
            case DbccType.IndexBuffer:
                BindIndexBufferStatement(statement.Repair);
                break;
            case DbccType.IndexDefrag:
                BindIndexDefragStatement(statement.Check);
                break;
            case DbccType.OpenTran:
                BindOpenTranStatement(statement.Report);
                break;
            case DbccType.OutputBuffer:
                BindOutputBufferStatement(statement.Summary);
                break;
            case DbccType.ProcCache:
                BindProcCacheStatement(statement.Limit);
                break;
            case DbccType.ShowContig:
                BindShowContigStatement(statement.Sort);
                break;
            case DbccType.ShowStatistics:
                BindShowStatisticsStatement(statement.Filter);
                break;
            case DbccType.ShrinkDatabase:
                BindShrinkDatabaseStatement(statement.Group);
                break;
            case DbccType.ShrinkFile:
                BindShrinkFileStatement(statement.SecurityTarget);
                break;
            case DbccType.SqlPerf:
                BindSqlPerfStatement((WrapperNode7)statement.SecurityFilter);
                break;
            case DbccType.TraceOff:
                BindTraceOffStatement(statement.SecurityRole);
                break;
            case DbccType.TraceOn:
                BindTraceOnStatement(statement.SecurityPredicate);
                break;
            case DbccType.TraceStatus:
                BindTraceStatusStatement(statement.SecurityAction);
                break;
            case DbccType.UpdateUsage:
                BindUpdateUsageStatement(statement.SecurityPolicy);
                break;
            case DbccType.UserOptions:
                BindUserOptionsStatement(statement.SecurityOptions);
                break;
            // A kind outside this list throws ArgumentOutOfRangeException. BindStatementBody
            // counts it, which ends binding of this statement.
            default:
                throw new ArgumentOutOfRangeException();
        }
    }

    /// <summary>
    /// The table is bound first through BindColumnReference, which binds its Name and Path. Each
    /// column then goes through BindSubObjectReference. With no columns, only the table is bound.
    /// </summary>
    private void BindCheckTableStatement(ColumnListClause node)
    {
        BindColumnReference(node.Table);
        // The loop declares ContentNode as its element type, so each element is cast to
        // ContentNode as the loop reaches it.
        foreach (ContentNode column in node.Columns)
        {
            BindSubObjectReference(column);
        }
    }

    /// <summary>
    /// Binds First, Second and Third in that order with BindNode.
    /// </summary>
    private void BindCleanTableStatement(TriplePartNode node)
    {
        BindNode(node.First);
        BindNode(node.Second);
        BindNode(node.Third);
    }

    /// <summary>
    /// Start and End are bound as identifiers. Each range is then handed to SkipPlaceholderNode4, which
    /// decides what of it, if anything, is bound.
    /// </summary>
    private void BindCloneDatabaseStatement(RangeClause node)
    {
        BindIdentifier(node.Start);
        BindIdentifier(node.End);
        foreach (PlaceholderNode4 range in node.Ranges)
        {
            SkipPlaceholderNode4(range);
        }
    }

    private void BindDllNameFreeStatement(DbccDllNameFreeOption node)
    {
        BindIdentifier(node.Inner);
    }

    /// <summary>
    /// Accepts the node and binds nothing, so the DropCleanBuffers kind resolves no names.
    /// </summary>
    private void BindDropCleanBuffersStatement(PlaceholderNode8 node)
    {
    }

    /// <summary>
    /// Only the wrapped Inner node is bound.
    /// </summary>
    private void BindFreeProcCacheStatement(WrapperNode2 node)
    {
        BindNode(node.Inner);
    }

    /// <summary>
    /// Binds nothing for the FreeSessionCache kind.
    /// </summary>
    private void BindFreeSessionCacheStatement(EmptyNode5 node)
    {
    }

    /// <summary>
    /// Head is bound as an identifier. Each item then goes to SkipMarker.
    /// </summary>
    private void BindFreeSystemCacheStatement(CommonTableBlock node)
    {
        BindIdentifier(node.Head);
        foreach (Marker item in node.Items)
        {
            SkipMarker(item);
        }
    }

    private void BindHelpStatement(ListWrapperNode node)
    {
        BindNode(node.Clause);
    }

    /// <summary>
    /// Binds First, then Second.
    /// </summary>
    private void BindIndexBufferStatement(PairNode9 node)
    {
        BindNode(node.First);
        BindNode(node.Second);
    }

    /// <summary>
    /// The four parts are bound in order, each with BindNode.
    /// </summary>
    private void BindIndexDefragStatement(FourPartNode2 node)
    {
        BindNode(node.FirstPart);
        BindNode(node.SecondPart);
        BindNode(node.ThirdPart);
        BindNode(node.FourthPart);
    }

    private void BindOpenTranStatement(ChildWrapperNode2 node)
    {
        BindNode(node.Target);
    }

    /// <summary>
    /// Binds Left, then Right.
    /// </summary>
    private void BindOutputBufferStatement(ConditionPairNode node)
    {
        BindNode(node.Left);
        BindNode(node.Right);
    }

    /// <summary>
    /// Binds nothing for the ProcCache kind.
    /// </summary>
    private void BindProcCacheStatement(EmptyNode7 node)
    {
    }

    /// <summary>
    /// Head and Tail are bound as general nodes. Each item then goes to SkipEmptyNode3; with no items,
    /// only Head and Tail are bound.
    /// </summary>
    private void BindShowContigStatement(ArgumentListNode node)
    {
        BindNode(node.Head);
        BindNode(node.Tail);
        foreach (EmptyNode3 item in node.Items)
        {
            SkipEmptyNode3(item);
        }
    }

    /// <summary>
    /// Binds First and Second, then hands each item to SkipPlaceholderNode10.
    /// </summary>
    private void BindShowStatisticsStatement(OperandPairNode2 node)
    {
        BindNode(node.First);
        BindNode(node.Second);
        foreach (PlaceholderNode10 item in node.Items)
        {
            SkipPlaceholderNode10(item);
        }
    }

    /// <summary>
    /// Binds Start and End, then hands each item to SkipEmptyNode6.
    /// </summary>
    private void BindShrinkDatabaseStatement(PairedListNode node)
    {
        BindNode(node.Start);
        BindNode(node.End);
        foreach (EmptyNode6 item in node.Items)
        {
            SkipEmptyNode6(item);
        }
    }

    /// <summary>
    /// Binds Left and Right, then hands each child to SkipConstraintNode3.
    /// </summary>
    private void BindShrinkFileStatement(BinaryExpressionNode node)
    {
        BindNode(node.Left);
        BindNode(node.Right);
        foreach (ConstraintNode3 child in node.Children)
        {
            SkipConstraintNode3(child);
        }
    }

    /// <summary>
    /// Only the wrapped node is bound, as an identifier rather than through BindNode.
    /// </summary>
    private void BindSqlPerfStatement(WrapperNode7 node)
    {
        BindIdentifier(node.WrappedNode);
    }

    /// <summary>
    /// Binds each expression in list order; an empty list binds nothing. The TraceOn and
    /// TraceStatus routines below walk their lists the same way, each over its own node type.
    /// </summary>
    private void BindTraceOffStatement(ExpressionListNode8 node)
    {
        foreach (SqlExpression item in node.Items)
        {
            BindNode(item);
        }
    }

    private void BindTraceOnStatement(ArgumentListNode3 node)
    {
        foreach (SqlExpression item in node.Items)
        {
            BindNode(item);
        }
    }

    private void BindTraceStatusStatement(ChildListNode3 node)
    {
        foreach (SqlExpression item in node.Items)
        {
            BindNode(item);
        }
    }

    /// <summary>
    /// Operand, Condition and ElseValue are bound as general nodes in that order. Each item then
    /// goes to SkipPlainNode.
    /// </summary>
    private void BindUpdateUsageStatement(ConditionalListNode node)
    {
        BindNode(node.Operand);
        BindNode(node.Condition);
        BindNode(node.ElseValue);
        foreach (PlainNode item in node.Items)
        {
            SkipPlainNode(item);
        }
    }

    /// <summary>
    /// Binds nothing for the UserOptions kind.
    /// </summary>
    private void BindUserOptionsStatement(EmptyNode4 node)
    {
    }

    /// <summary>
    /// Binds Lower, then Upper.
    /// </summary>
    private void BindCheckIdentStatement(RangeNode3 node)
    {
        BindNode(node.Lower);
        BindNode(node.Upper);
    }

    /// <summary>
    /// Head is bound first. Each option item then goes through BindFileGroupItem, which binds only
    /// that item's Option.
    /// </summary>
    private void BindCheckFileGroupStatement(ListedNode node)
    {
        BindNode(node.Head);
        foreach (OptionNode item in node.Items)
        {
            BindFileGroupItem(item);
        }
    }

    private void BindFileGroupItem(OptionNode node)
    {
        BindNode(node.Option);
    }

    /// <summary>
    /// Binds the three children in order, each with BindNode.
    /// </summary>
    private void BindDbReindexStatement(ThreeChildNode node)
    {
        BindNode(node.FirstChild);
        BindNode(node.SecondChild);
        BindNode(node.ThirdChild);
    }

    /// <summary>
    /// Single is bound first. Each parenthesized item then goes through BindCheckDbItem, which
    /// binds only its Inner node.
    /// </summary>
    private void BindCheckDbStatement(ChildAndListNode node)
    {
        BindNode(node.Single);
        foreach (ParenthesizedNode4 item in node.Items)
        {
            BindCheckDbItem(item);
        }
    }

    private void BindCheckDbItem(ParenthesizedNode4 node)
    {
        BindNode(node.Inner);
    }
}
