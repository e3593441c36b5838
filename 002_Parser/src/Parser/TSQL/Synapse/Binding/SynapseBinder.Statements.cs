/*
 * Resolves names in cloud data-warehouse statements as one part of a partial binder class. Each
 * statement handler walks its child AST nodes and passes them either to shared helpers (BindNode,
 * BindIdentifier, BindNameReference) or to lookup routines. The lookups search the current Scope,
 * then the wider context, and record links with DefineReference or MakeReferenceTo. Scope is the
 * shared state: some handlers replace it with a statement's stored scope, and others declare into
 * it or push and pop it around a body. Most kind-based switches throw ArgumentOutOfRangeException
 * on an unlisted kind. ResolveObjectReference2 is the common table lookup used by the index,
 * update, delete, trigger and alter handlers.
 */
using Parser.Base.Binding;
using Parser.Base.Interfaces;
using Parser.Base.Interfaces.Ast;
using Parser.TSQL.Base;
using Parser.TSQL.Base.Ast;
using Parser.Base;
using System;
using System.Collections.Generic;
using System.Linq;
using Util.Extensions;

namespace Parser.TSQL.Synapse.Binding;

public partial class SynapseBinder: BaseBinder
{
    /// <summary>
    /// Dispatches on GetDbccType to one handler per DBCC kind, and each handler receives a
    /// different child property of the statement. An unlisted kind throws, so every new DbccType
    /// member needs a case here.
    /// </summary>
    private void BindDbccStatement(DbccStatement2 a)
    {
        switch (a.GetDbccType())
        {
            case DbccType.CheckAlloc: BindCheckAlloc(a.Argument); break;
            case DbccType.CheckCatalog: BindCheckCatalog(a.Option); break;
            case DbccType.CheckConstraints: BindCheckConstraints(a.Command); break;
            case DbccType.CheckDb: BindCheckDb(a.Target); break;
            case DbccType.CheckFileGroup: BindCheckFileGroup(a.Parameter); break;
            case DbccType.CheckIdent: BindCheckIdent(a.Setting); break;
            case DbccType.CheckTable: BindCheckTable(a.Flag); break;
            case DbccType.CleanTable: BindCleanTable(a.Table); break;
            case DbccType.CloneDatabase: BindCloneDatabase(a.SecondaryIndex); break;
            case DbccType.DbReindex: BindDbReindex(a.Column); break;
            case DbccType.DllNameFree: BindDllNameFree((DbccDllNameFreeOption)a.Status); break;
            case DbccType.DropCleanBuffers: BindDropCleanBuffers(a.Result); break;
            case DbccType.FreeProcCache: BindFreeProcCache(a.Trace); break;
            case DbccType.FreeSessionCache: BindFreeSessionCache(a.Row); break;
            case DbccType.FreeSystemCache: BindFreeSystemCache(a.Schema); break;
            case DbccType.Help: BindHelp(a.Database); break;
            case DbccType.IndexBuffer: BindIndexBuffer(a.Repair); break;
            case DbccType.IndexDefrag: BindIndexDefrag(a.Check); break;
            case DbccType.OpenTran: BindOpenTran(a.Report); break;
            case DbccType.OutputBuffer: BindOutputBuffer(a.Summary); break;
            case DbccType.ProcCache: BindProcCache(a.Limit); break;
            case DbccType.ShowContig: BindShowContig(a.Sort); break;
            case DbccType.ShowStatistics: BindShowStatistics(a.Filter); break;
            case DbccType.ShrinkDatabase: BindShrinkDatabase(a.Group); break;
            case DbccType.ShrinkFile: BindShrinkFile(a.SecurityTarget); break;
            case DbccType.SqlPerf: BindSqlPerf((WrapperNode7)a.SecurityFilter); break;
            case DbccType.TraceOff: BindTraceOff(a.SecurityRole); break;
            case DbccType.TraceOn: BindTraceOn(a.SecurityPredicate); break;
            case DbccType.TraceStatus: BindTraceStatus(a.SecurityAction); break;
            case DbccType.UpdateUsage: BindUpdateUsage(a.SecurityPolicy); break;
            case DbccType.UserOptions: BindUserOptions(a.SecurityOptions); break;
            default:
                throw new ArgumentOutOfRangeException();
        }
    }

    private void BindCheckTable(ColumnListClause a)
    {
        // The name node is bound as a name reference, and each entry of Columns then goes through
        // BindSourceItem in list order.
        BindNameReference(a.Table);

        foreach (ContentNode item in a.Columns)
            BindSourceItem(item);
    }

    private void BindCleanTable(TriplePartNode a)
    {
        BindNode(a.First);
        BindNode(a.Second);
        BindNode(a.Third);
    }

    private void BindCloneDatabase(RangeClause a)
    {
        // Start and End are bound as identifiers, while each Ranges item is handed to
        // IgnorePlaceholderNode4 rather than bound.
        BindIdentifier(a.Start);
        BindIdentifier(a.End);

        foreach (PlaceholderNode4 item in a.Ranges)
            IgnorePlaceholderNode4(item);
    }

    private void BindDllNameFree(DbccDllNameFreeOption a)
    {
        BindIdentifier(a.Inner);
    }

    /// <summary>
    /// This kind has nothing to resolve, so the node is not visited at all.
    /// </summary>
    private void BindDropCleanBuffers(PlaceholderNode8 a)
    {
    }

    private void BindFreeProcCache(WrapperNode2 a)
    {
        BindNode(a.Inner);
    }

    private void BindFreeSessionCache(EmptyNode5 a)
    {
    }

    private void BindFreeSystemCache(CommonTableBlock a)
    {
        // Head is bound as an identifier, and the Items markers go to IgnoreMarker rather than
        // being bound.
        BindIdentifier(a.Head);

        foreach (Marker item in a.Items)
            IgnoreMarker(item);
    }

    private void BindHelp(ListWrapperNode a)
    {
        BindNode(a.Clause);
    }

    private void BindIndexBuffer(PairNode9 a)
    {
        BindNode(a.First);
        BindNode(a.Second);
    }

    private void BindIndexDefrag(FourPartNode2 a)
    {
        BindNode(a.FirstPart);
        BindNode(a.SecondPart);
        BindNode(a.ThirdPart);
        BindNode(a.FourthPart);
    }

    private void BindOpenTran(ChildWrapperNode2 a)
    {
        BindNode(a.Target);
    }

    private void BindOutputBuffer(ConditionPairNode a)
    {
        BindNode(a.Left);
        BindNode(a.Right);
    }

    private void BindProcCache(EmptyNode7 a)
    {
    }

    private void BindShowContig(ArgumentListNode a)
    {
        // Head and Tail are bound, and the list items are passed to IgnoreEmptyNode3 instead of being
        // resolved.
        BindNode(a.Head);
        BindNode(a.Tail);

        foreach (EmptyNode3 item in a.Items)
            IgnoreEmptyNode3(item);
    }

    private void BindShowStatistics(OperandPairNode2 a)
    {
        BindNode(a.First);
        BindNode(a.Second);

        // The two operands are bound, and each trailing item goes to IgnorePlaceholderNode10 rather than
        // BindNode.
        foreach (PlaceholderNode10 item in a.Items)
            IgnorePlaceholderNode10(item);
    }

    private void BindShrinkDatabase(PairedListNode a)
    {
        BindNode(a.Start);
        BindNode(a.End);

        foreach (EmptyNode6 item in a.Items)
            IgnoreEmptyNode6(item);
    }

    private void BindShrinkFile(BinaryExpressionNode a)
    {
        BindNode(a.Left);
        BindNode(a.Right);

        // Left and Right are bound as expressions, and each child goes to IgnoreConstraintNode3, so
        // children produce no references.
        foreach (ConstraintNode3 item in a.Children)
            IgnoreConstraintNode3(item);
    }

    private void BindSqlPerf(WrapperNode7 a)
    {
        BindIdentifier(a.WrappedNode);
    }

    private void BindTraceOff(ExpressionListNode8 a)
    {
        // Every expression in Items is bound in order, and an empty list binds nothing.
        foreach (SqlExpression memberBidingArg in a.Items)
            BindNode(memberBidingArg);
    }

    private void BindTraceOn(ArgumentListNode3 a)
    {
        foreach (SqlExpression memberBidingArg in a.Items)
            BindNode(memberBidingArg);
    }

    private void BindTraceStatus(ChildListNode3 a)
    {
        foreach (SqlExpression memberBidingArg in a.Items)
            BindNode(memberBidingArg);
    }

    private void BindUpdateUsage(ConditionalListNode a)
    {
        BindNode(a.Operand);
        BindNode(a.Condition);
        BindNode(a.ElseValue);

        // Operand, Condition and ElseValue are bound, and the plain Items are handed to
        // IgnorePlainNode.
        foreach (PlainNode item in a.Items)
            IgnorePlainNode(item);
    }

    private void BindUserOptions(EmptyNode4 a)
    {
    }

    private void BindCheckIdent(RangeNode3 a)
    {
        BindNode(a.Lower);
        BindNode(a.Upper);
    }

    private void BindCheckFileGroup(ListedNode a)
    {
        BindNode(a.Head);

        // Head is bound first, then each file entry goes through BindFileGroupFile, which binds
        // only its Option node.
        foreach (OptionNode item in a.Items)
            BindFileGroupFile(item);
    }

    private void BindFileGroupFile(OptionNode a)
    {
        BindNode(a.Option);
    }

    private void BindDbReindex(ThreeChildNode a)
    {
        BindNode(a.FirstChild);
        BindNode(a.SecondChild);
        BindNode(a.ThirdChild);
    }

    private void BindCheckDb(ChildAndListNode a)
    {
        BindNode(a.Single);

        // The single target is bound, then each parenthesised option goes through BindCheckDbItem,
        // which binds only its Inner node.
        foreach (ParenthesizedNode4 memberBidingOption in a.Items)
            BindCheckDbItem(memberBidingOption);
    }

    private void BindCheckDbItem(ParenthesizedNode4 a)
    {
        BindNode(a.Inner);
    }

    private void BindCheckConstraints(CheckConstraintsStatement a)
    {
        BindNode(a.Target);
    }

    private void BindCheckCatalog(ChildAndListNode a)
    {
        BindNode(a?.Single);
    }

    private void BindCheckAlloc(SingleChildNode a)
    {
        BindNode(a.Operand);
    }

    private void BindObjectNameTarget(AssignmentNode7 a)
    {
        // A missing target is a no-op. Otherwise the name is resolved as a name reference before
        // its argument expression is bound.
        if (a == null) return;

        BindNameReference(a.Name);
        BindNode(a.Argument);
    }

    private void BindCreateLogin(CreateStatementNode a)
    {
        if (a == null) return;

        // Returns early on null. The login name is bound first, then the Windows options (which
        // tolerate null themselves), then each option in Arguments.
        BindIdentifier(a.Name);
        BindCreateLoginWindowsOptions(a.Body);
        a.Arguments.ForEach(BindCreateLoginOption);
    }

    private void BindCreateLoginOption(CreateLoginNode a)
    {
        if (a == null) return;

        // CheckExpiration, CheckPolicy and Password carry no names, so they bind nothing.
        // Credential binds a name as an identifier, and the other kinds bind their own option
        // node. A kind not listed throws.
        switch (a.GetLoginType())
        {
            case CreateLoginType.CheckExpiration:
            case CreateLoginType.CheckPolicy:
            case CreateLoginType.Password:
                break;
            case CreateLoginType.Credential:
                BindIdentifier(a.NameExpression);
                break;
            case CreateLoginType.DefaultDatabase:
                BindNode(a.PrimaryOption);
                break;
            case CreateLoginType.DefaultLanguage:
                BindNode(a.SecondaryOption);
                break;
            case CreateLoginType.Sid:
                BindNode(a.TertiaryOption);
                break;

            default:
                throw new ArgumentOutOfRangeException();
        }
    }

    private void BindCreateLoginWindowsOptions(PairedBodyNode a)
    {
        if (a == null) return;

        // Both names are bound as identifiers, then each clause is handled. Null clauses are
        // skipped, and any clause kind other than DefaultDatabase or DefaultLanguage throws.
        BindIdentifier(a.ThenBody);
        BindIdentifier(a.ElseBody);

        a.Clauses.ForEach(item =>
        {
            if (item == null) return;

            switch (item.GetOptionType())
            {
                case CreateLoginWindowsOptionType.DefaultDatabase:
                    BindIdentifier(item.PrimaryOption);
                    break;
                case CreateLoginWindowsOptionType.DefaultLanguage:
                    BindIdentifier(item.SecondaryOption);
                    break;

                default:
                    throw new ArgumentOutOfRangeException();
            }
        });
    }

    private void BindUpdateStatistics(TableDefinitionStatement2 a)
    {
        if (a == null) return;

        // Binds the name as an identifier, the name reference, the WHERE-style clause
        // (null-tolerant), each column identifier and then each statistics option, in that order.
        BindIdentifier(a.TableName);
        BindNameReference(a.TableOptions);
        BindWhereClause(a.TableComment);
        a.Columns.ForEach(BindIdentifier);
        a.Indexes.ForEach(BindStatisticsOption);
    }

    private void BindCreateUser(CreateUserTypeStatement a)
    {
        if (a == null) return;

        BindIdentifier(a.Name);

        // The source name depends on the user kind. WithoutLogin has none, the four From kinds
        // bind DefaultValue, and WindowsPrincipal binds both CheckValue and Extra. BaseType and
        // the options are bound after the switch for every kind.
        switch (a.GetUserTypeKind())
        {
            case CreateUserType.WithoutLogin:
                break;
            case CreateUserType.FromAsymmetricKey:
            case CreateUserType.FromCertificate:
            case CreateUserType.FromExternalProvider:
            case CreateUserType.FromLogin:
                BindIdentifier(a.DefaultValue);
                break;

            case CreateUserType.WindowsPrincipal:
                BindIdentifier(a.CheckValue);
                BindIdentifier(a.Extra);
                break;

            default:
                throw new ArgumentOutOfRangeException();
        }

        BindIdentifier(a.BaseType);
        a.Members.ForEach(BindCreateUserOption);
    }

    private void BindCreateUserOption(CreateUserNode a)
    {
        // A null option makes the switch value null, which matches no case and reaches default, so
        // it throws instead of returning as the other option binders do.
        switch (a?.GetCreateUserOptionType())
        {
            case CreateUserOptionType.AllowEncryptedValueModifications:
            case CreateUserOptionType.Password:
            case CreateUserOptionType.Sid:
                break;
            case CreateUserOptionType.DefaultLanguage:
                BindIdentifier(a.Password);
                break;
            case CreateUserOptionType.DefaultSchema:
                BindIdentifier(a.Principal);
                break;

            default:
                throw new ArgumentOutOfRangeException();
        }
    }

    private void BindNamePair(TwoBranchStatement a)
    {
        if (a == null) return;

        BindIdentifier(a.ThenStatement);
        BindIdentifier(a.ElseStatement);
    }

    private void BindTableReference(AlterIndexStatement a)
    {
        // The returned info is discarded, so only the reference recorded by
        // ResolveObjectReference2 remains. An unresolved name records nothing.
        ResolveObjectReference2(a.IndexName, a);
    }

    private void BindAtomicBlock(StatementAndBlockNode a)
    {
        // All set options are bound before any statement in the block.
        a.Blocks.ForEach(BindAtomicSetOption);
        a.Statements.ForEach(BindStatementBody);
    }

    private void BindAtomicSetOption(SetOptionsStatement a)
    {
        // Language binds the Name node and DateFirst binds the Language node. DateFormat,
        // DelayedDurability and TransactionIsolationLevel carry nothing to resolve, and any other
        // kind throws.
        switch (a.GetAtomicSetOption())
        {
            case AtomicSetOptionType.Language:
                {
                    BindNode(a.Name);
                    break;
                }
            case AtomicSetOptionType.DateFirst:
                {
                    BindNode(a.Language);
                    break;
                }
            case AtomicSetOptionType.DateFormat:
            case AtomicSetOptionType.DelayedDurability:
            case AtomicSetOptionType.TransactionIsolationLevel:
                break;
            default:
                throw new ArgumentOutOfRangeException();
        }
    }

    private void BindStatisticsCommand(ContainerStatement a)
    {
        // The target is resolved as a name reference, then each parameter is bound as an
        // identifier, then each option goes through BindStatisticsOption.
        BindNameReference(a.TargetName);
        a.Parameters.ForEach(BindIdentifier);
        a.Arguments.ForEach(BindStatisticsOption);
    }

    private void BindStatisticsOption(StatisticsNode a)
    {
        // Each valued option binds exactly one node: MaxDop binds Primary, PageCount binds Value,
        // RowCount binds ExtraValue, Sample binds Secondary and StatsStream binds Extra. Flag-only
        // options bind nothing, and an unknown option throws.
        switch (a.GetStatisticsOption())
        {
            case StatisticsOptionType.MaxDop:
                {
                    BindNode(a.Primary);
                    break;
                }
            case StatisticsOptionType.PageCount:
                {
                    BindNode(a.Value);
                    break;
                }
            case StatisticsOptionType.RowCount:
                {
                    BindNode(a.ExtraValue);
                    break;
                }
            case StatisticsOptionType.Sample:
                {
                    BindNode(a.Secondary);
                    break;
                }
            case StatisticsOptionType.StatsStream:
                {
                    BindNode(a.Extra);
                    break;
                }
            case StatisticsOptionType.AutoDrop:
            case StatisticsOptionType.FullScan:
            case StatisticsOptionType.Incremental:
            case StatisticsOptionType.NoRecompute:
                break;
            default:
                throw new ArgumentOutOfRangeException();
        }
    }

    private void BindSourceReferences(FlaggedStatement5 a)
    {
        // Scope is replaced outright with the statement's stored scope rather than pushed, and
        // nothing here restores the previous one.
        Scope = a.Scope;

        FullyQualifiedNameNode sourceName;
        int index;
        AssignmentNode2 sourceColumn;
        // The target is looked up before the source query is bound, so its items are available for
        // linking once the select list has been resolved.
        ContextInfo targetInfo = FindObjectByName(a.Target);

        BindSelectStatement(a.Source);

        AssignmentNode2[] sourceColumns = a.Source.SelectClause.Body.Query.SelectClause.Nodes.ToArray();

        // Columns are matched by position, so linking happens only when the counts agree. For
        // example, four target columns against a three-column select list return here without
        // linking any of them.
        if (targetInfo == null || targetInfo.Items.Count != sourceColumns.Length) return;

        index = 0;

        // Each target item is linked positionally. For the select list x AS c, t.b, 1+2: item 0
        // follows the Target's end reference when the column has a Target, item 1 follows the
        // resolved name t.b, and item 2, a computed expression, stays unlinked.
        foreach (ContextInfo item in targetInfo.Items)
        {
            sourceColumn = sourceColumns[index];
            if (sourceColumn.Target != null)
            {
                item.MakeReferenceTo(sourceColumn.Target.Info.EndReference);
            }
            else
            {
                sourceName = sourceColumn.Value as FullyQualifiedNameNode;
                // Only a resolved, non-star qualified name gives a usable end reference, so
                // unresolved names and star columns leave the target item unlinked.
                if (sourceName != null && sourceName.IsResolved && !sourceName.IsStar)
                    item.MakeReferenceTo(sourceName.Info.EndReference);
            }

            ++index;
        }
    }

    private void BindNameList(DelimitedStatement a)
    {
        // Binds Body, then Close, then Open.
        BindNode(a.Body);
        BindNode(a.Close);
        BindNode(a.Open);
    }

    private void BindTarget(CheckpointStatement a)
    {
        BindNode(a.Content);
    }

    private void BindQuerySpecification(MergeStatement8 a)
    {
        // The source object is looked up once and shared by both aliases. These are the same two
        // alias names that BindTriggerEvents declares for Insert and Delete events.
        ContextInfo sourceInfo = FindObjectByName(a.Source);

        DeclareEventAlias(StringResolver.GetString(-322667777), sourceInfo, a);
        DeclareEventAlias(StringResolver.GetString(-322667794), sourceInfo, a);

        // The aliases are declared before any clause is bound, so they are already in Scope while
        // the source, predicate, options and WHEN actions are bound.
        BindNamedSource(a.Source, a.Subquery);
        BindTopClause(a.WhenMatched);
        BindTableSource(a.Predicate);
        BindNode(a.Alias);
        BindCteDefinition(a.Ordering);
        BindQueryOptions(a.QueryOption);
        BindColumnDefinitions(a.WhenNotMatched);

        foreach (MergeWhenClause item in a.Actions)
            BindJoinClause(item);
    }

    private void BindNamedSource(FullyQualifiedNameNode a, SimpleName b)
    {
        if (a == null) return;

        // Lookup checks Scope first and falls back to FindObjectByName. A found object is declared
        // in Scope as a MergeTarget and the name's Info is linked to it. Otherwise the name is
        // logged as an unknown object.
        ContextInfo objectInfo = Scope.Find(a);
        if (objectInfo == null)
            objectInfo = FindObjectByName(a);

        ContextInfo declaredInfo = null;
        if (objectInfo != null)
        {
            declaredInfo = Scope.Declare(a, ContextType.MergeTarget, a);
            a.Info?.MakeReferenceTo(objectInfo);
        }
        else
            LogUnknown(a.FullName2, a, InvalidReferenceType.Object);

        if (b == null) return;

        // The alias is declared even when the object was not found. It is linked to the declared
        // target only when both entries exist, so an unknown object leaves an unlinked alias.
        ContextInfo aliasInfo = Scope.Declare(b, ContextType.TableAlias, null);
        if (declaredInfo != null && aliasInfo != null)
            aliasInfo.MakeReferenceTo(declaredInfo);
    }

    private void BindColumnDefinitions(WithOptions a)
    {
        if (a == null) return;

        foreach (TableHintClause item in a.Elements)
            BindColumnDefinition(item);
    }

    private void BindJoinClause(MergeWhenClause a)
    {
        if (a == null) return;

        // Both branch actions are bound first, then every matched and not-matched action, and
        // Condition is bound last.
        BindNode(a.ThenAction);
        BindNode(a.ElseAction);

        foreach (MergeAction item in a.MatchedActions)
            BindGroupingSet(item);

        foreach (MergeAction item in a.NotMatchedActions)
            BindGroupingSet(item);

        BindOnCondition(a.Condition);
    }

    private void BindOnCondition(MergeNotMatchedClause a)
    {
        if (a == null) return;

        // The column list is resolved as name references, then the action nodes are bound.
        BindNameReferences(a.Columns);
        BindNodes(a.Actions);
    }

    private void BindGroupingSet(MergeAction a)
    {
        if (a == null) return;

        foreach (AssignmentNode5 item in a.Actions)
            BindGroupingItem(item);
    }

    private void BindGroupingItem(AssignmentNode5 a)
    {
        // The assigned column is resolved as a name reference before the value expression is
        // bound.
        BindNameReference(a.Target);
        BindNode(a.Value);
    }

    private void BindColumnDefinition(TableHintClause a)
    {
        if (a == null) return;

        // Source is bound as an identifier, FirstItems as nodes and HintList as identifiers.
        BindIdentifier(a.Source);
        BindNodes(a.FirstItems);
        BindIdentifiers(a.HintList);
    }

    private void BindQueryOptions(OptionClause a)
    {
        if (a == null) return;

        foreach (QueryOptionNode memberPSqlClause in a.Options)
            BindQueryOption(memberPSqlClause);
    }

    private void BindQueryOption(QueryOptionNode a)
    {
        // Hint binds its hint node, and Label carries nothing to resolve. Any other option type
        // throws.
        switch (a.GetOptionType())
        {
            case QueryOptionType.Hint:
                BindQueryHint(a.SecondChild);
                break;
            case QueryOptionType.Label:
                break;
            default:
                throw new ArgumentOutOfRangeException();
        }
    }

    private void BindQueryHint(QueryOptionsNode2 a)
    {
        BindNode(a.Top);
    }

    private void BindCteDefinition(MultiListNode a)
    {
        if (a == null) return;

        BindIdentifier(a.Lead);
        BindNameReference(a.Tail);
        // A Placeholder entry is declared in Scope after Lead and Tail are bound and before the
        // columns, which are then declared as ColumnAlias entries.
        Scope.Declare(StringResolver.GetString(-322667808), ContextType.Placeholder, null);

        foreach (AssignmentNode2 item in a.FirstItems)
            BindNamedColumn(item, ContextType.ColumnAlias);
    }

    private void BindAlterOptions(RaiseErrorStatement a)
    {
        // Message, State and Argument are bound as expressions, while Code and Detail are bound as
        // identifiers.
        BindNode(a.Message);
        BindNode(a.State);
        BindIdentifier(a.Code);
        BindNode(a.Argument);
        BindIdentifier(a.Detail);
    }

    private void BindBranchStatements(BlockStatement a)
    {
        // Every Body statement is bound before any Handler statement.
        a.Body.ForEach(BindStatementBody);
        a.Handler.ForEach(BindStatementBody);
    }

    private void BindReferencedNames(DropStatement a)
    {
        // Each drop target is resolved through the cached ResolveTable delegate.
        a.DropTargets.ForEach(CachedDelegates.TableItemPredicates.ResolveTable);
    }

    private void BindElementList(DropIndexStatement a)
    {
        // A fresh context carries this binder and the statement, so each item's
        // DefineSubObjectReference sees only this statement and no state survives between calls.
        ElementBinderContext context = new ElementBinderContext();
        context.Binder = this;
        context.Statement = a;
        context.Statement.Items.ForEach(context.DefineSubObjectReference);
    }

    private void BindFetchCursor(FetchStatement a)
    {
        // The reference is recorded only when Scope holds an entry of Cursor type. A missing name
        // or another kind records nothing and logs nothing, and the INTO variables are still
        // bound.
        ContextInfo cursorInfo = Scope.Find(a.CursorExpression);

        if (cursorInfo != null && cursorInfo.Type == ContextType.Cursor)
            DefineReference(a.CursorExpression, ContextType.Cursor, a, cursorInfo);

        foreach (SimpleName item in a.Variables)
            BindIdentifier(item);
    }

    private void BindCloseCursor(ComparisonStatement a)
    {
        // Same rule as for FETCH: only an in-scope entry of Cursor type gets a reference.
        ContextInfo cursorInfo = Scope.Find(a.Left);

        if (cursorInfo != null && cursorInfo.Type == ContextType.Cursor)
            DefineReference(a.Left, ContextType.Cursor, a, cursorInfo);
    }

    private void BindDeallocateCursor(FlaggedStatement2 a)
    {
        // Applies the same cursor-only rule to the DEALLOCATE target.
        ContextInfo cursorInfo = Scope.Find(a.Body);

        if (cursorInfo != null && cursorInfo.Type == ContextType.Cursor)
            DefineReference(a.Body, ContextType.Cursor, a, cursorInfo);
    }

    private void BindOpenCursor(NegatableStatement a)
    {
        // Applies the same cursor-only rule to the OPEN target.
        ContextInfo cursorInfo = Scope.Find(a.Body);

        if (cursorInfo != null && cursorInfo.Type == ContextType.Cursor)
            DefineReference(a.Body, ContextType.Cursor, a, cursorInfo);
    }

    private void BindIndexDeclaration(CreateIndexStatement2 a)
    {
        // The index name is declared before the table is resolved, so it exists even when the
        // table lookup fails.
        DefineDeclaration(a.Table, ContextType.Index, a);

        ContextInfo tableInfo = ResolveObjectReference2(a.Source, a);
        // With no resolved table, the index is not registered as a sub-object and no included
        // column is bound.
        if (tableInfo == null) return;

        Context.DeclareSubObject(tableInfo.Name, a.Table.ObjectIdentifier, ContextType.Index);

        foreach (ConstraintEntry entry in a.IncludedColumns)
        {
            INameNode columnName = entry.Constraint;
            if (columnName == null) continue;

            // Columns are matched by their last name part within the table's items. Entries
            // without a name, or with no matching column, are skipped silently.
            ContextInfo columnInfo = tableInfo.FindItem(columnName.FullName2.Name);
            if (columnInfo != null)
                DefineReference(columnName, ContextType.Column, a, columnInfo);
        }
    }

    private void BindGrantTargets(TriggerStatement a)
    {
        // Each listed name is resolved as a trigger reference against this statement.
        foreach (FullyQualifiedNameNode item in a.Statements)
            ResolveTriggerReference(item, a);
    }

    private void BindRevokeTargets(TriggerStatement4 a)
    {
        foreach (FullyQualifiedNameNode item in a.Statements)
            ResolveTriggerReference(item, a);
    }

    private void BindEmbeddedBody(CreateTriggerStatement a)
    {
        // Scope is replaced with the trigger's stored scope before the body is bound, and nothing
        // here restores the previous one.
        Scope = a.Scope;
        BindStatementBodies(a.BodyStatements);
    }

    private void BindObjectWithScope(CreateTriggerStatement a)
    {
        // Declaring the trigger pushes a new scope. The finally block pops it even when
        // BindTriggerEvents throws on an unknown event type, which keeps the scope stack balanced.
        DeclareObjectAndEnterScope(a.Name, a, ContextType.Trigger);
        try
        {
            BindTriggerEvents(a, Engine);
        }
        finally
        {
            PopScope();
        }
    }

    private void BindTriggerEvents(CreateTriggerStatement a, ISemanticSqlEngine b)
    {
        HashSet<string> aliases;
        ContextInfo ownerInfo = ResolveObjectReference2(a.Owner, a);
        // Without a resolved owner table, no event alias is declared.
        if (ownerInfo == null) return;

        // A set collects the alias names so each is declared once. For example, events Insert and
        // Update yield two names, and the Update adds nothing new for the Insert name.
        aliases = new HashSet<string>();

        foreach (TriggerEvent2 item in a.Attributes)
        {
            switch (item.GetEventType())
            {
                case TriggerEventType.Delete:
                    aliases.Add(StringResolver.GetString(-322667794));
                    break;
                case TriggerEventType.Insert:
                    aliases.Add(StringResolver.GetString(-322667777));
                    break;
                case TriggerEventType.Update:
                    aliases.Add(StringResolver.GetString(-322667794));
                    aliases.Add(StringResolver.GetString(-322667777));
                    break;
                default:
                    throw new ArgumentOutOfRangeException();
            }
        }

        foreach (string alias in aliases)
            DeclareEventAlias(alias, ownerInfo, a);
    }

    private void DeclareEventAlias(string a, ContextInfo b, AstNode c)
    {
        // The alias is declared as a Table entry pointing at the given object and must be used
        // fully qualified.
        ContextInfo aliasInfo = Scope.Declare(a, ContextType.Table, null);
        aliasInfo.MakeReferenceTo(b);
        aliasInfo.RequireFullQualification();
    }

    private void BindObjectReference(CompoundStatement2 a)
    {
        // Resolves the header name as a table or view reference and discards the result.
        ResolveObjectReference2(a.Header, a);
    }

    private void BindSequenceDeclaration(CreateSynonymStatement a)
    {
        // The target is resolved first. The synonym's scope is then entered and popped at once, so
        // the declaration is recorded without leaving a scope open.
        BindNameReference(a.TargetName);
        DeclareObjectAndEnterScope(a.SynonymName, a, ContextType.Synonym);
        PopScope();
    }

    private void BindSaveTransaction(SingleChildStatement5 a)
    {
        // Transaction names are optional. A null name is skipped, otherwise the name is resolved
        // as a TransactionName of Transaction type.
        if (a.Child == null) return;

        BaseContextManager.ResolveAs(
            a.Child,
            ResolvedKind.TransactionName,
            ContextType.Transaction);
    }

    private void BindRollbackTransaction(PrintStatement a)
    {
        // Uses the same rule as SAVE, applied to the Expression child.
        if (a.Expression == null) return;

        BaseContextManager.ResolveAs(
            a.Expression,
            ResolvedKind.TransactionName,
            ContextType.Transaction);
    }

    private void BindCommitTransaction(CommitTransaction a)
    {
        if (a.Name == null) return;

        BaseContextManager.ResolveAs(
            a.Name,
            ResolvedKind.TransactionName,
            ContextType.Transaction);
    }

    private void BindBeginTransaction(BoolOptionStatement a)
    {
        if (a.Option == null) return;

        BaseContextManager.ResolveAs(
            a.Option,
            ResolvedKind.TransactionName,
            ContextType.Transaction);
    }

    private void BindGotoLabel(ExpressionStatement3 a)
    {
        // A reference is recorded only for an in-scope Label entry. An unknown label or a name of
        // another kind is ignored without logging.
        ContextInfo labelInfo = Scope.Find(a.Value.FullName2);

        if (labelInfo == null || labelInfo.Type != ContextType.Label) return;

        DefineReference(
            a.Value,
            ContextType.Label,
            a,
            labelInfo);
    }

    private void BindExecuteStatement(ExecuteAsStatement a)
    {
        if (a == null) return;

        // The principal is bound before the procedure name.
        if (a.Principal != null)
            BindIdentifier(a.Principal);

        ContextInfo methodInfo = null;

        if (a.Options != null)
        {
            // The built-in checks run before any lookup. When either reports true, the call is
            // treated as handled and the method returns, so the arguments and destination are not
            // bound here.
            if (MarkBuiltInProcedure(a)) return;

            if (BindBuiltInProcedureCall(a)) return;

            // When the procedure is not found, methodInfo stays null, so the arguments below are
            // still bound but their parameter names are not linked.
            methodInfo = FindObjectByName(a.Options);
            if (methodInfo != null)
                DefineReference(a.Options, ContextType.Procedure, a, methodInfo);
        }

        if (a.Arguments != null && a.Arguments.Count != 0)
        {
            foreach (FlaggedPairNode4 item in a.Arguments)
                BindExecuteParameter(methodInfo, item);
        }

        if (a.Destination != null)
            BindIdentifier(a.Destination);
    }

    private void BindExecuteParameter(ContextInfo a, FlaggedPairNode4 b)
    {
        // A named argument is linked only when the procedure is known and has a parameter of that
        // name. The value in Left is bound in every case.
        if (b.Right != null && a != null)
        {
            ContextInfo parameterInfo = a.FindParameter(b.Right.Name);
            if (parameterInfo != null)
                DefineReference(b.Right, ContextType.Parameter, b, parameterInfo);
        }

        BindNode(b.Left);
    }

    private void BindWhileLoop(ConditionalStatement7 a)
    {
        BindNode(a.Condition);
        BindStatementBody(a.ThenStatement);
    }

    private void BindMergeStatement(DeleteStatement a)
    {
        ContextInfo targetInfo;

        // With an OUTPUT INTO clause, its sources are bound first and the target's own Info is
        // used. Otherwise the target goes through ResolveObjectReference2, which returns null for
        // names that are not tables, views or table variables.
        if (a.OutputIntoClause != null)
        {
            BindTableSources(a.OutputIntoClause);
            BindNameReference(a.FromClause);
            targetInfo = a.FromClause.Info;
        }
        else
            targetInfo = ResolveObjectReference2(a.FromClause, a);

        // An unresolved target stops binding, so Target, ReturningClause and the query options are
        // left unbound.
        if (targetInfo == null) return;

        if (a.Target != null)
            BindWithClause(a.Target);

        // The target is declared in Scope only when no entry with its name is visible. The same
        // check after the clauses keeps it from being declared twice.
        if (FindScopedInfo(targetInfo.Name) == null)
            Scope.Declare(targetInfo);

        if (a.ReturningClause != null)
            BindWhereClause(a.ReturningClause);

        BindQueryOptions(a.QueryOptions);

        if (FindScopedInfo(targetInfo.Name) == null)
            Scope.Declare(targetInfo);
    }

    private void BindWhereClause(WhereClause2 a)
    {
        if (a == null) return;

        // Expression binds the condition, CurrentOfCursor binds the cursor name as an identifier,
        // and any other type throws. A null clause returns before the switch.
        switch (a.GetWhereType())
        {
            case WhereType.Expression:
                BindNode(a.Expression);
                break;
            case WhereType.CurrentOfCursor:
                BindIdentifier(a.Extra);
                break;
            default:
                throw new ArgumentOutOfRangeException();
        }
    }

    private void BindUpdateStatement(UpdateStatement2 a)
    {
        // The WITH sources and the table sources are bound before the target is resolved.
        if (a.Sources != null)
            BindWithClause(a.Sources);

        if (a.Return != null)
            BindTableSources(a.Return);

        ContextInfo targetInfo = ResolveObjectReference2(a.Filter, a);
        // An unresolved target stops binding here, so no SET item or WHERE clause is bound.
        if (targetInfo == null) return;

        // The target is declared when not already visible, so it is in Scope while the SET items
        // and WHERE clause are bound.
        if (FindScopedInfo(targetInfo.Name) == null)
            Scope.Declare(targetInfo);

        a.Hints.ForEach(BindUpdateSetItem);

        if (a.Values != null)
            BindWhereClause(a.Values);
    }

    private void BindUpdateSetItem(UpdateSetItemNode a)
    {
        // MethodCall binds a function call on the target. Operator resolves the column as a name
        // reference and then binds the assigned expression. Any other type throws.
        switch (a.GetUpdateSetItemType())
        {
            case UpdateSetItemType.MethodCall:
                BindFunctionCall(a.Target);
                break;
            case UpdateSetItemType.Operator:
                BindNameReference(a.Value);
                BindNode(a.Expression);
                break;
            default:
                throw new ArgumentOutOfRangeException();
        }
    }

    private void BindAssignedValue(SingleExpressionStatement a)
    {
        if (a.Expression != null)
            BindNode(a.Expression);
    }

    private void BindConditionalStatement(IfElseStatement a)
    {
        BindNode(a.Condition);
        BindStatementBody(a.ThenStatement);
        BindStatementBody(a.ElseStatement);
    }

    /// <summary>
    /// Resolves a name in three tiers. First comes Scope.Find, and a hit is recorded as a Table
    /// reference whatever its entry type; a null Scope counts as no hit. Next comes a scoped lookup
    /// by full name, and only if that finds nothing, a global FindObject. On failure it returns
    /// null without logging.
    /// </summary>
    private ContextInfo ResolveObjectReference2(FullyQualifiedNameNode a, AstNode b)
    {
        ContextInfo scopedInfo = Scope?.Find(a);
        if (scopedInfo != null)
        {
            DefineReference(a, ContextType.Table, b, scopedInfo);
            return scopedInfo;
        }

        ContextInfo info = FindScopedInfo(a.FullName2);
        if (info == null)
        {
            info = FindObject(a.FullName2);
            // From the global lookup, only tables and views are accepted, and the reference takes
            // the object's own type.
            if (info != null && (info.Type == ContextType.Table || info.Type == ContextType.View))
            {
                DefineReference(a, info.Type, b, info);
                return info;
            }

            return null;
        }

        switch (info.Type)
        {
            case ContextType.Table:
                DefineReference(a, ContextType.Table, b, info);
                return info;
            case ContextType.FunctionReturnVariable:
                // A function's return variable counts only inside a function declared to return
                // TABLE, and is then recorded as a TableVariable. With an int return type, for
                // example, the name resolves to null.
                if (info.Construct is CreateFunctionStatement function)
                {
                    DataTypeReference returnType = function.ReturnType;
                    if (returnType != null && returnType.GetDataType() == DataType.Table)
                    {
                        DefineReference(a, ContextType.TableVariable, b, info);
                        return info;
                    }
                }

                break;
        }

        return null;
    }
}
