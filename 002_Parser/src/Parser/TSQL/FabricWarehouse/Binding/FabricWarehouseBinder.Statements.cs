/*
 * Links names in parsed warehouse T-SQL statements to scope entries and catalog objects, using one
 * binder method per statement or clause shape. Each method passes its children to BindNode,
 * BindIdentifier, BindColumnReference or a sibling binder. Object names go through
 * ResolveObjectName, which tries the current scope, then scoped info, then the catalog. Cursors,
 * labels, transactions and procedure parameters are linked only when a matching entry already
 * exists. Several methods assign Scope directly or enter and pop scopes, so pseudo-tables, aliases
 * and table entries declared for one statement are visible to the clauses bound after them. Option
 * and clause switches throw ArgumentOutOfRangeException for enum values they do not list.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Parser.Base;
using Parser.Base.Binding;
using Parser.Base.Interfaces;
using Parser.TSQL.Base.Ast;
using Parser.TSQL.Base;
using Util.Extensions;

namespace Parser.TSQL.FabricWarehouse.Binding
{
    /// <summary>
    /// Visitor for the T-SQL AST that is returned from parsing.
    /// This is based on the Visitor pattern, and its job is to
    /// go through the AST and figure out which references resolve
    /// to which objects and so on.
    /// </summary>
    public partial class FabricWarehouseBinder : BaseBinder
    {
        private void BindSingleExpression(CheckConstraintsStatement node)
        {
            BindNode(node.Target);
        }

        private void BindValueExpression(ChildAndListNode node)
        {
            BindNode(node.Single);
        }

        private void BindDefaultExpression(SingleChildNode node)
        {
            BindNode(node.Operand);
        }

        private void BindNameAndExpression(AssignmentNode7 node)
        {
            if (node == null) return;

            // The name is bound as a column reference before the argument expression; a null node
            // binds nothing.
            BindColumnReference(node.Name);
            BindNode(node.Argument);
        }

        private void BindCreateLoginOptions(CreateStatementNode node)
        {
            if (node == null) return;

            // Binds the login name, then the Windows options in Body, then each option in
            // Arguments; the Windows-options helper and the per-option helper each skip null input
            // themselves.
            BindIdentifier(node.Name);
            BindCreateLoginWindowsOptions(node.Body);
            node.Arguments.ForEach(BindCreateLoginOption);
        }

        private void BindCreateLoginOption(CreateLoginNode option)
        {
            if (option == null) return;

            // Each login option kind binds exactly one child field chosen here. CheckExpiration,
            // CheckPolicy and Password bind nothing, and any kind not listed throws, so a new
            // CreateLoginType value must be added to this switch.
            switch (option.GetLoginType())
            {
                case CreateLoginType.Credential:
                    BindIdentifier(option.NameExpression);
                    break;

                case CreateLoginType.DefaultDatabase:
                    BindNode(option.PrimaryOption);
                    break;

                case CreateLoginType.DefaultLanguage:
                    BindNode(option.SecondaryOption);
                    break;

                case CreateLoginType.CheckExpiration:
                case CreateLoginType.CheckPolicy:
                case CreateLoginType.Password:
                    break;

                case CreateLoginType.Sid:
                    BindNode(option.TertiaryOption);
                    break;

                default:
                    throw new ArgumentOutOfRangeException();
            }
        }

        private void BindCreateLoginWindowsOptions(PairedBodyNode node)
        {
            if (node == null) return;

            // ThenBody and ElseBody are bound as identifiers before the option clauses. The
            // clauses may only be default database or default language, null clauses are skipped,
            // and any other clause type throws.
            BindIdentifier(node.ThenBody);
            BindIdentifier(node.ElseBody);
            node.Clauses.ForEach(option =>
                               {
                                   if (option == null) return;

                                   switch (option.GetOptionType())
                                   {
                                       case CreateLoginWindowsOptionType.DefaultDatabase:
                                           BindIdentifier(option.PrimaryOption);
                                           break;

                                       case CreateLoginWindowsOptionType.DefaultLanguage:
                                           BindIdentifier(option.SecondaryOption);
                                           break;

                                       default:
                                           throw new ArgumentOutOfRangeException();
                                   }
                               });
        }

        private void BindStatisticsUpdate(TableDefinitionStatement2 statement)
        {
            if (statement == null) return;

            // Binds the table name, then TableOptions as a column reference, TableComment as a
            // where clause, each column as an identifier, and finally each statistics option
            // through BindStatisticsOption.
            BindIdentifier(statement.TableName);
            BindColumnReference(statement.TableOptions);
            BindWhereClause(statement.TableComment);
            statement.Columns.ForEach(BindIdentifier);
            statement.Indexes.ForEach(BindStatisticsOption);
        }

        private void BindCreateUser(CreateUserTypeStatement statement)
        {
            if (statement == null) return;

            BindIdentifier(statement.Name);
            // The extra name that is bound depends on the user kind: WithoutLogin binds none, the
            // four From kinds bind DefaultValue, and WindowsPrincipal binds CheckValue and Extra.
            // BaseType and Members are bound afterwards for every kind.
            switch (statement.GetUserTypeKind())
            {
                case CreateUserType.WithoutLogin:
                    break;
                case CreateUserType.FromAsymmetricKey:
                case CreateUserType.FromCertificate:
                case CreateUserType.FromExternalProvider:
                case CreateUserType.FromLogin:
                    BindIdentifier(statement.DefaultValue);
                    break;
                case CreateUserType.WindowsPrincipal:
                    BindIdentifier(statement.CheckValue);
                    BindIdentifier(statement.Extra);
                    break;
                default:
                    throw new ArgumentOutOfRangeException();
            }
            BindIdentifier(statement.BaseType);
            statement.Members.ForEach(BindCreateUserOption);
        }

        private void BindCreateUserOption(CreateUserNode option)
        {
            // The null-conditional turns a null option into a null switch value, which matches no
            // case and reaches the default branch. Unlike the sibling option binders, a null entry
            // therefore throws here instead of being skipped.
            switch (option?.GetCreateUserOptionType())
            {
                case CreateUserOptionType.AllowEncryptedValueModifications:
                case CreateUserOptionType.Password:
                case CreateUserOptionType.Sid:
                    break;

                case CreateUserOptionType.DefaultLanguage:
                    BindIdentifier(option.Password);
                    break;

                case CreateUserOptionType.DefaultSchema:
                    BindIdentifier(option.Principal);
                    break;

                default:
                    throw new ArgumentOutOfRangeException();
            }
        }

        private void BindNamePair(TwoBranchStatement statement)
        {
            if (statement == null) return;

            BindIdentifier(statement.ThenStatement);
            BindIdentifier(statement.ElseStatement);
        }

        private void BindDefinitionReference(AlterIndexStatement statement)
        {
            // The result of ResolveObjectName is discarded; only the reference it defines on
            // IndexName matters here.
            ResolveObjectName(statement.IndexName, statement);
        }

        private void BindAtomicBlock(StatementAndBlockNode node)
        {
            // All set options are bound before any statement in the block, and neither list is
            // null-checked.
            node.Blocks.ForEach(BindAtomicSetOption);
            node.Statements.ForEach(BindStatementBody);
        }

        private void BindAtomicSetOption(SetOptionsStatement option)
        {
            // Language binds Name and DateFirst binds Language; the other listed options carry
            // nothing to bind, and unlisted values throw.
            switch (option.GetAtomicSetOption())
            {
                case AtomicSetOptionType.Language:
                    BindNode(option.Name);
                    break;
                case AtomicSetOptionType.DateFirst:
                    BindNode(option.Language);
                    break;
                case AtomicSetOptionType.DateFormat:
                case AtomicSetOptionType.DelayedDurability:
                case AtomicSetOptionType.TransactionIsolationLevel:
                    break;

                default:
                    throw new ArgumentOutOfRangeException();
            }
        }

        private void BindStatisticsClause(ContainerStatement statement)
        {
            // The target is bound as a column reference, then the parameters as identifiers, then
            // each option through the shared statistics option binder.
            BindColumnReference(statement.TargetName);
            statement.Parameters.ForEach(BindIdentifier);
            statement.Arguments.ForEach(BindStatisticsOption);
        }

        private void BindStatisticsOption(StatisticsNode option)
        {
            // Each valued statistics option binds one specific child, for example MaxDop binds
            // Primary while Sample binds Secondary. Flag-only options bind nothing and unlisted
            // values throw.
            switch (option.GetStatisticsOption())
            {
                case StatisticsOptionType.MaxDop:
                    BindNode(option.Primary);
                    break;
                case StatisticsOptionType.PageCount:
                    BindNode(option.Value);
                    break;
                case StatisticsOptionType.RowCount:
                    BindNode(option.ExtraValue);
                    break;
                case StatisticsOptionType.Sample:
                    BindNode(option.Secondary);
                    break;
                case StatisticsOptionType.StatsStream:
                    BindNode(option.Extra);
                    break;

                case StatisticsOptionType.AutoDrop:
                case StatisticsOptionType.FullScan:
                case StatisticsOptionType.Incremental:
                case StatisticsOptionType.NoRecompute:
                    break;

                default:
                    throw new ArgumentOutOfRangeException();
            }
        }

        private void LinkResultColumnReferences(FlaggedStatement5 statement)
        {
            // Switches the binder's current scope to the statement's own scope without restoring
            // the previous one, so binding after this call continues in that scope.
            Scope = statement.Scope;
            
            // The target is looked up before the source select is bound, and the select is bound
            // even when the target turns out to be unknown.
            var target = FindObjectByName(statement.Target);
            BindSelectStatement(statement.Source);
            // The chain from Source down to the select list's Nodes is dereferenced without null
            // checks, so the source must be a plain query with a specification.
            var windowExpressions = statement.Source.SelectClause.Body.Query.SelectClause.Nodes.ToArray();
            if (target == null)
                return;

            // Columns are matched by position, so a count mismatch skips linking entirely; for
            // example, a 3-column target with a 2-item select list links nothing.
            if (target.Items.Count != windowExpressions.Length)
                return;

            var i = 0;
            foreach (var itemInfo in target.Items)
            {
                // For item i, an explicit alias target wins; otherwise a resolved, non-star column
                // name is used. For example, with select a AS x, b, * and three target columns,
                // item 0 links to x, item 1 links to the entry b resolved to, and item 2 stays
                // unlinked.
                var windowExpr = windowExpressions[i];
                if (windowExpr.Target != null)
                {
                    itemInfo.MakeReferenceTo(windowExpr.Target.Info.EndReference);
                }
                else if (windowExpr.Value is FullyQualifiedNameNode name && name.IsResolved && !name.IsStar)
                {
                    itemInfo.MakeReferenceTo(name.Info.EndReference);
                }

                ++i;
            }
        }

        private void BindThreeExpressions(DelimitedStatement statement)
        {
            // Children are bound in the order Body, Close, Open.
            BindNode(statement.Body);
            BindNode(statement.Close);
            BindNode(statement.Open);
        }

        private void BindWrappedExpression(CheckpointStatement statement)
        {
            BindNode(statement.Content);
        }

        private void BindDmlStatement(MergeStatement8 statement)
        {
            // The inserted and deleted pseudo-tables (the names the sibling binders declare)
            // are declared in the current scope before any clause is bound, so clause expressions
            // can refer to them. They point to whatever FindObjectByName returned for Source.
            var sessionInfo = FindObjectByName(statement.Source);
            DeclarePseudoTableReference(StringResolver.GetString(-322667777), sessionInfo, statement);
            DeclarePseudoTableReference(StringResolver.GetString(-322667794), sessionInfo, statement);

            // The source and its alias from Subquery are put in scope before the remaining
            // clauses, which may refer to either name.
            DeclareTargetReference(statement.Source, statement.Subquery);

            BindRowLimitExpression(statement.WhenMatched);
            BindTableSource(statement.Predicate);
            BindNode(statement.Alias);
            BindCteDefinition(statement.Ordering);
            BindQueryOptions(statement.QueryOption);
            BindAssignmentList(statement.WhenNotMatched);

            // Each action clause goes through BindFrameDefinition after all other clauses have
            // been bound.
            foreach (var setItem in statement.Actions)
                BindFrameDefinition(setItem);
        }

        private void DeclareTargetReference(FullyQualifiedNameNode target, SimpleName alias)
        {
            if (target == null) return;

            // Looks first in the current scope, then in the catalog. A target found in either
            // place is declared in scope as a TriggerSource, and its Info is linked to the entry
            // found.
            var scope = Scope.Find(target);
            if (scope == null)
                scope = FindObjectByName(target);

            ContextInfo targetInfo = null;
            if (scope != null)
            {
                targetInfo = Scope.Declare(target, ContextType.TriggerSource, target);
                if (target.Info != null) target.Info.MakeReferenceTo(scope);
            }
            else
            {
                // An unknown target is logged, but the alias below is still declared, only without
                // a link to a target.
                LogUnknown(target.FullName2, target, InvalidReferenceType.Object);
            }

            if (alias == null) return;

            // The alias is declared as TriggerAlias and linked only when both declarations
            // returned an entry.
            var qualifierInfo = Scope.Declare(alias, ContextType.TriggerAlias, null);
            if (targetInfo != null && qualifierInfo != null)
                qualifierInfo.MakeReferenceTo(targetInfo);
        }

        private void BindAssignmentList(WithOptions options)
        {
            if (options == null) return;

            foreach (var assignment in options.Elements)
                BindAssignment(assignment);
        }

        private void BindFrameDefinition(MergeWhenClause clause)
        {
            if (clause == null) return;

            // Binds both action expressions, then every assignment in the matched and not-matched
            // action groups, then the column list and child nodes of Condition.
            BindNode(clause.ThenAction);
            BindNode(clause.ElseAction);
            foreach (var w in clause.MatchedActions)
                BindKeyGroup(w);
            foreach (var id in clause.NotMatchedActions)
                BindKeyGroup(id);
            BindFrameBounds(clause.Condition);
        }

        private void BindFrameBounds(MergeNotMatchedClause clause)
        {
            if (clause == null) return;

            BindColumnReferences(clause.Columns);
            BindChildNodes(clause.Actions);
        }

        private void BindKeyGroup(MergeAction action)
        {
            if (action == null) return;

            foreach (var oc in action.Actions)
                BindKeyItem(oc);
        }

        private void BindKeyItem(AssignmentNode5 assignment)
        {
            // The assignment target is bound as a column reference and the value as an ordinary
            // expression; the assignment itself must not be null.
            BindColumnReference(assignment.Target);
            BindNode(assignment.Value);
        }

        private void BindAssignment(TableHintClause clause)
        {
            if (clause == null) return;

            // Source is bound as an identifier, FirstItems as child nodes and HintList as
            // identifier names.
            BindIdentifier(clause.Source);
            BindChildNodes(clause.FirstItems);
            BindIdentifierNames(clause.HintList);
        }

        private void BindQueryOptions(OptionClause clause)
        {
            if (clause == null) return;

            foreach (var o in clause.Options)
                BindQueryOption(o);
        }

        private void BindQueryOption(QueryOptionNode option)
        {
            // Only hint options have anything to bind; Label options bind nothing and any other
            // option type throws.
            switch (option.GetOptionType())
            {
                case QueryOptionType.Hint:
                    BindQueryHint(option.SecondChild);
                    break;
                case QueryOptionType.Label:
                    break;
                default:
                    throw new ArgumentOutOfRangeException();
            }
        }

        private void BindQueryHint(QueryOptionsNode2 hint)
        {
            BindNode(hint.Top);
        }

        private void BindCteDefinition(MultiListNode node)
        {
            if (node == null) return;

            BindIdentifier(node.Lead);
            BindColumnReference(node.Tail);

            // The name the sibling binders declare here is declared in the current scope as an
            // aggregate function before the items are bound, so items that call it can resolve.
            Scope.Declare(StringResolver.GetString(-322667808), ContextType.AggregateFunction, null);

            // Each item is bound with ColumnAlias as its context type.
            foreach (var id in node.FirstItems)
                BindSelectItem(id, ContextType.ColumnAlias);
        }

        private void BindNamedOptions(RaiseErrorStatement statement)
        {
            // Message, State and Argument are bound as expressions, while Code and Detail are
            // bound as identifiers.
            BindNode(statement.Message);
            BindNode(statement.State);
            BindIdentifier(statement.Code);
            BindNode(statement.Argument);
            BindIdentifier(statement.Detail);
        }

        private void BindStatementBlocks(BlockStatement statement)
        {
            // All body statements are bound before any handler statement.
            statement.Body.ForEach(BindStatementBody);
            statement.Handler.ForEach(BindStatementBody);
        }

        private void BindTableNames(DropStatement statement)
        {
            statement.DropTargets.ForEach(
                target =>
                    {
                        // Each drop target is resolved as a runtime object with the Table context
                        // type.
                        ResolveNameAs(target, ResolvedKind.RuntimeObject, ContextType.Table);
                    });
        }

        private void BindBatchStatements(DropIndexStatement statement)
        {
            // Each item binds as in the Synapse binder: with an End name, the index named by
            // Start's object part is looked up under End, Start is defined as an Index reference
            // to the result, and End itself is resolved. Without End, Start must carry a schema
            // part, and the owner name is Start's full name shifted right. A Start with neither
            // gets no reference.
            statement.Items.ForEach(
                item =>
                    {
                        if (item.End != null)
                        {
                            ContextInfo index = FindSubObject(item.End.FullName2, item.Start.GetObjectName4());
                            DefineReference(item.Start, ContextType.Index, statement, index);
                            ResolveObjectName(item.End, statement);
                            return;
                        }
                        if (item.Start.HasSchema())
                        {
                            ContextInfo index = FindSubObject(item.Start.FullName2.ShiftedRight(), item.Start.GetObjectName4());
                            DefineReference(item.Start, ContextType.Index, statement, index);
                        }
                    });
        }

        private void BindFetchCursor(FetchStatement statement)
        {
            // Links the cursor name only when the scope entry exists and is a Cursor; a missing or
            // differently typed entry stays unbound and nothing is logged. The fetch variables are
            // bound in every case.
            var cursor = Scope.Find(statement.CursorExpression);
            if (cursor != null && cursor.Type == ContextType.Cursor)
                DefineReference(statement.CursorExpression, ContextType.Cursor, statement, cursor);

            foreach (var variable in statement.Variables)
                BindIdentifier(variable);
        }

        private void BindCloseCursor(ComparisonStatement statement)
        {
            // Same rule as fetch: only an existing Cursor entry in scope is linked, here through
            // the Left name.
            var cursor = Scope.Find(statement.Left);
            if (cursor != null && cursor.Type == ContextType.Cursor)
                DefineReference(statement.Left, ContextType.Cursor, statement, cursor);
        }

        private void BindDeallocateCursor(FlaggedStatement2 statement)
        {
            // Body holds the cursor name for this statement and is linked under the same
            // Cursor-only rule.
            var cursor = Scope.Find(statement.Body);
            if (cursor != null && cursor.Type == ContextType.Cursor)
                DefineReference(statement.Body, ContextType.Cursor, statement, cursor);
        }

        private void BindOpenCursor(NegatableStatement statement)
        {
            var cursor = Scope.Find(statement.Body);
            if (cursor != null && cursor.Type == ContextType.Cursor)
                DefineReference(statement.Body, ContextType.Cursor, statement, cursor);
        }

        private void BindIndexDefinition(AlterIndexStatement2 statement)
        {
            // The index name is declared before the owner is resolved, so it stays declared even
            // when the owning table is unknown and the method returns early.
            DefineDeclaration(statement.Table, ContextType.Index, statement);
            var owner = ResolveObjectName(statement.Source, statement);
            if (owner == null) return;

            // Registers the index as a sub-object under the owner's name so it can later be found
            // through its table.
            Context.DeclareSubObject(owner.Name, statement.Table.ObjectIdentifier, ContextType.Index);

            // Included columns are matched by simple name against the owner's items. Null
            // constraints are skipped, and unmatched names are ignored without logging, unlike
            // insert columns.
            foreach (var c in statement.IncludedColumns)
            {
                var column = c.Constraint;
                if (column == null) continue;

                var columnInfo = owner.FindItem(column.FullName2.Name);
                if (columnInfo != null) DefineReference(column, ContextType.Column, statement, columnInfo);
            }
        }

        private void BindObjectNameList(TriggerStatement statement)
        {
            // Each listed name is resolved with the Trigger context type through
            // ResolveObjectReference, and the results are discarded.
            foreach (var name in statement.Statements)
                ResolveRoutineObject(name, statement);
        }

        private void BindReferencedObjectNames(TriggerStatement4 statement)
        {
            foreach (var name in statement.Statements)
                ResolveRoutineObject(name, statement);
        }

        private void BindModuleStatements(CreateTriggerStatement statement)
        {
            // Enters the trigger's own scope without restoring the previous one, then binds the
            // body statements inside it.
            Scope = statement.Scope;
            BindStatementBodies(statement.BodyStatements);
        }

        private void BindTriggerDefinition(CreateTriggerStatement statement)
        {
            // DeclareObjectAndEnterScope pushes a scope that the finally block pops, so an
            // exception from an unknown event type still leaves the scope stack balanced.
            DeclareObjectAndEnterScope(statement.Name, statement, ContextType.Trigger);
            try
            {
                BindTriggerEvents(statement, Engine);
            }
            finally
            {
                PopScope();
            }
        }

        private void BindTriggerEvents(CreateTriggerStatement statement, ISemanticSqlEngine engine)
        {
            // When the owning table cannot be resolved, no pseudo-table is declared.
            var table = ResolveObjectName(statement.Owner, statement);
            if (table == null) return;

            // The set removes duplicates so each pseudo-table is declared once. For example,
            // events Insert and Update yield inserted and deleted with one declaration each,
            // not three.
            var scripts = new HashSet<string>();
            foreach (var et in statement.Attributes)
            {
                switch (et.GetEventType())
                {
                    case TriggerEventType.Delete:
                        scripts.Add(StringResolver.GetString(-322667794));
                        break;

                    case TriggerEventType.Insert:
                        scripts.Add(StringResolver.GetString(-322667777));
                        break;

                    case TriggerEventType.Update:
                        scripts.Add(StringResolver.GetString(-322667794));
                        scripts.Add(StringResolver.GetString(-322667777));
                        break;

                    default:
                        throw new ArgumentOutOfRangeException();
                }
            }

            foreach (var script in scripts)
                DeclarePseudoTableReference(script, table, statement);
        }

        private void DeclarePseudoTableReference(string name, ContextInfo table, AstNode node)
        {
            // Declares the name in the current scope as a Table that refers to the given table and
            // marks it with RequireFullQualification. The AstNode argument is not used.
            ContextInfo rowInfo = Scope.Declare(name, ContextType.Table, null);
            rowInfo.MakeReferenceTo(table);
            rowInfo.RequireFullQualification();
        }

        private void BindSingleReference(CompoundStatement2 statement)
        {
            ResolveObjectName(statement.Header, statement);
        }

        private void BindObjectDeclarationScope(CreateSynonymStatement statement)
        {
            // The target is bound before the synonym is declared. The scope entered for the
            // synonym is popped at once, so nothing is bound inside it.
            BindColumnReference(statement.TargetName);

            DeclareObjectAndEnterScope(statement.SynonymName, statement, ContextType.User);
            PopScope();
        }

        private void BindBeginTransaction(SingleChildStatement5 statement)
        {
            if (statement.Child == null) return;
            // The name is resolved as a transaction name of Transaction type through the shared
            // BaseContextManager, and a statement without a name binds nothing. The commit,
            // rollback and save binders below follow the same pattern on their own name fields.
            BaseContextManager.ResolveAs(statement.Child, ResolvedKind.TransactionName, ContextType.Transaction);
        }

        private void BindCommitTransaction(PrintStatement statement)
        {
            if (statement.Expression == null) return;
            BaseContextManager.ResolveAs(statement.Expression, ResolvedKind.TransactionName, ContextType.Transaction);
        }

        private void BindRollbackTransaction(CommitTransaction statement)
        {
            if (statement.Name == null) return;
            BaseContextManager.ResolveAs(statement.Name, ResolvedKind.TransactionName, ContextType.Transaction);
        }

        private void BindSaveTransaction(BoolOptionStatement statement)
        {
            if (statement.Option == null) return;
            BaseContextManager.ResolveAs(statement.Option, ResolvedKind.TransactionName, ContextType.Transaction);
        }

        private void BindGotoLabel(ExpressionStatement3 statement)
        {
            // Looks up the label by its full name; only an existing Label entry is linked, and
            // anything else stays unbound.
            var existing = Scope.Find(statement.Value.FullName2);
            if (existing != null && existing.Type == ContextType.Label)
                DefineReference(statement.Value, ContextType.Label, statement, existing);
        }

        private void BindExecuteStatement(ExecuteAsStatement statement)
        {
            if (statement == null)
                return;

            if (statement.Principal != null)
                BindIdentifier(statement.Principal);

            ContextInfo database = null;
            if (statement.Options != null)
            {
                // Built-in procedures are tried first, then system procedures. When either one
                // handles the statement the method returns, so the arguments and Destination are
                // left to that handler.
                if (TryBindBuiltInProcedure(statement))
                    return;

                if (TryBindSystemProcedure(statement))
                    return;

                // Otherwise the procedure is looked up in the catalog. If it is not found,
                // database stays null and the arguments are still bound, only without parameter
                // links.
                database = FindObjectByName(statement.Options);
                if (database != null)
                    DefineReference(statement.Options, ContextType.Procedure, statement, database);
            }

            if (statement.Arguments != null && statement.Arguments.Count > 0)
            {
                foreach (var param in statement.Arguments)
                    BindExecuteParameter(database, param);
            }

            if (statement.Destination != null)
                BindIdentifier(statement.Destination);
        }

        private void BindExecuteParameter(ContextInfo routine, FlaggedPairNode4 argument)
        {
            // A named argument in Right is linked to the routine's parameter of that name only
            // when the routine was found and has that parameter; the value in Left is always
            // bound.
            if (argument.Right != null && routine != null)
            {
                var p = routine.FindParameter(argument.Right.Name);
                if (p != null)
                    DefineReference(argument.Right, ContextType.Parameter, argument, p);
            }
            BindNode(argument.Left);
        }

        private void BindExpressionAndBody(ConditionalStatement7 statement)
        {
            BindNode(statement.Condition);
            // The condition expression is bound before the single body statement.
            BindStatementBody(statement.ThenStatement);
        }

        private void BindTableSource(DeleteStatement statement)
        {
            ContextInfo table;
            // With an OutputIntoClause, the select items are bound first and FromClause is bound
            // as a column reference whose Info becomes the table. Without one, FromClause is
            // resolved as an object name.
            if (statement.OutputIntoClause != null)
            {
                BindSelectItems(statement.OutputIntoClause);
                BindColumnReference(statement.FromClause);
                table = statement.FromClause.Info;
            }
            else
            {
                table = ResolveObjectName(statement.FromClause, statement);
            }
            // An unresolved table stops binding here, leaving Target, ReturningClause and
            // QueryOptions unbound.
            if (table == null)
                return;

            if (statement.Target != null)
                BindWithClause(statement.Target);

            // Make sure table alias is available in scope.
            if (FindScopedInfo(table.Name) == null)
                Scope.Declare(table);

            if (statement.ReturningClause != null)
                BindWhereClause(statement.ReturningClause);

            BindQueryOptions(statement.QueryOptions);

            // Repeats the visibility check after the query options are bound, declaring the table
            // only if FindScopedInfo still does not find its name.
            if (FindScopedInfo(table.Name) == null)
                Scope.Declare(table);
        }

        private void BindWhereClause(WhereClause2 clause)
        {
            if (clause == null)
                return;

            // CurrentOfCursor binds the cursor name in Extra as an identifier, and a plain
            // expression binds Expression; other where types throw.
            switch (clause.GetWhereType())
            {
                case WhereType.CurrentOfCursor:
                    BindIdentifier(clause.Extra);
                    break;

                case WhereType.Expression:
                    BindNode(clause.Expression);
                    break;

                default:
                    throw new ArgumentOutOfRangeException();
            }
        }

        private void BindUpdateStatement(UpdateStatement2 statement)
        {
            // The WITH sources and returned items are bound before the target table is resolved,
            // so they are bound even when the target is unknown.
            if (statement.Sources != null)
                BindWithClause(statement.Sources);

            if (statement.Return != null)
                BindSelectItems(statement.Return);

            var table = ResolveObjectName(statement.Filter, statement);

            if (table == null)
                return;

            // Make sure table alias is available in scope.
            if (FindScopedInfo(table.Name) == null)
                Scope.Declare(table);

            // The table is declared before the set items and the where clause are bound, so their
            // column names can resolve against it.
            statement.Hints.ForEach(BindUpdateSetItem);

            if (statement.Values != null)
                BindWhereClause(statement.Values);
        }

        private void BindUpdateSetItem(UpdateSetItemNode item)
        {
            // A method-call set item binds its call node. An operator set item binds the target
            // column and then the assigned expression. Other kinds throw.
            switch (item.GetUpdateSetItemType())
            {
                case UpdateSetItemType.MethodCall:
                    BindFunctionCallNode(item.Target);
                    break;
                case UpdateSetItemType.Operator:
                    BindColumnReference(item.Value);
                    BindNode(item.Expression);
                    break;
                default:
                    throw new ArgumentOutOfRangeException();
            }
        }

        private void BindOptionalExpression(SingleExpressionStatement statement)
        {
            if (statement.Expression != null)
                BindNode(statement.Expression);
        }

        private void BindIfStatement(IfElseStatement statement)
        {
            BindNode(statement.Condition);
            BindStatementBody(statement.ThenStatement);
            BindStatementBody(statement.ElseStatement);
        }

        private ContextInfo ResolveObjectName(FullyQualifiedNameNode name, AstNode node)
        {
            // The lookup order is the current scope, then FindScopedInfo, then the catalog, and
            // the first hit decides; a null Scope skips the first step.
            var localCte = Scope?.Find(name);
            if (localCte != null)
            {
                DefineReference(name, ContextType.Table, node, localCte);
                return localCte;
            }

            var info = FindScopedInfo(name.FullName2);
            if (info == null)
            {
                // A catalog entry is accepted only if it is a Table or View, and its own type is
                // used for the reference.
                info = FindObject(name.FullName2);
                if (info != null && (info.Type == ContextType.Table || info.Type == ContextType.View))
                {
                    DefineReference(name, info.Type, node, info);
                    return info;
                }

                return null;
            }

            // A scoped entry is accepted either as a Table, or as a function return variable whose
            // CreateFunctionStatement declares a table return type, which is linked as
            // FunctionTableParameter. Any other type returns null without defining a reference or
            // logging.
            switch (info.Type)
            {
                case ContextType.Table:
                    DefineReference(name, ContextType.Table, node, info);
                    return info;
                
                case ContextType.FunctionReturnVariable:
                    {
                        if (info.Construct is CreateFunctionStatement r && r.ReturnType?.GetDataType() == DataType.Table)
                        {
                            DefineReference(name, ContextType.FunctionTableParameter, node, info);
                            return info;
                        }
                    }
                    break;
            }

            return null;
        }

        private ContextInfo ResolveSourceObject(FullyQualifiedNameNode name, AstNode node)
        {
            // These wrappers differ only in the context type they pass to ResolveObjectReference;
            // all of them pass false as the last argument.
            return ResolveObjectReference(name, ContextType.Database, node, false);
        }

        private ContextInfo ResolveTargetObject(FullyQualifiedNameNode name, AstNode node)
        {
            return ResolveObjectReference(name, ContextType.Procedure, node, false);
        }

        private ContextInfo ResolveColumnObject(FullyQualifiedNameNode name, AstNode node)
        {
            return ResolveObjectReference(name, ContextType.Index, node, false);
        }

        private ContextInfo ResolveRoutineObject(FullyQualifiedNameNode name, AstNode node)
        {
            return ResolveObjectReference(name, ContextType.Trigger, node, false);
        }

        private ContextInfo ResolveTypeObject(FullyQualifiedNameNode name, AstNode node)
        {
            return ResolveObjectReference(name, ContextType.User, node, false);
        }

        private ContextInfo ResolveSequenceObject(FullyQualifiedNameNode name, AstNode node)
        {
            return ResolveObjectReference(name, ContextType.Role, node, false);
        }

        private ContextInfo FindObjectByName(FullyQualifiedNameNode name)
        {
            return FindObject(name.FullName2);
        }

        private void BindInsertStatement(InsertStatement statement)
        {
            switch (statement.GetInsertTargetType())
            {
                case InsertTargetType.Object:
                    {
                        // An unresolved target table stops binding, so the WITH clause, source,
                        // select, execute source, columns and values stay unbound.
                        var table = ResolveObjectName(statement.TableName, statement);
                        if (table == null)
                            return;

                        BindWithClause(statement.Target);
                        BindRowLimitExpression(statement.Source);
                        BindSelectStatement(statement.Top);
                        BindExecuteStatement(statement.Where);

                        // Resolve columns...
                        foreach (var c in statement.Columns)
                        {
                            // Column names with a schema part are skipped. The rest are matched by
                            // simple name against the table's items, and unmatched names are
                            // logged as unknown columns.
                            if (c.HasSchema())
                                continue;

                            var column = table.FindItem(c.FullName2.Name);
                            if (column != null)
                                DefineReference(c, ContextType.InsertColumn, statement, column);
                            else
                                LogUnknown(c.FullName2, c, InvalidReferenceType.Column);
                        }

                        // Each row of values binds its entries as child nodes.
                        statement.Values.ForEach(BindInsertValueRow);
                    }
                    break;

                // Invalid and rowset-function targets bind nothing.
                case InsertTargetType.Invalid:
                case InsertTargetType.RowsetFunction:
                    break;

                default:
                    throw new ArgumentOutOfRangeException();
            }
        }

        private void BindInsertValueRow(OwnedEntriesNode row)
        {
            BindChildNodes(row.Entries);
        }

        private void BindRowLimitExpression(ToggleOptionNode node)
        {
            if (node == null) return;

            BindNode(node.Condition);
        }

        private void BindSetStatement(WrappedNode3 statement)
        {
            if (statement == null) return;

            // Each valued SET kind binds exactly one child field with a fixed pairing; for
            // example, DateFirst binds QuotedIdentifierOption and TextSize binds
            // LockTimeoutOption. Flag-only kinds bind nothing and unlisted kinds throw.
            switch (statement.GetSetKind())
            {
                case SetType.ContextInfo:
                    BindNode(statement.ArithAbortOption);
                    break;

                case SetType.DateFirst:
                    BindNode(statement.QuotedIdentifierOption);
                    break;

                case SetType.DeadlockPriority:
                    BindNode(statement.ConcatNullOption);
                    break;

                case SetType.FipsFlagger:
                    BindNode(statement.StatisticsOption);
                    break;

                case SetType.IdentityInsert:
                    // IdentityInsert binds Body as a column reference.
                    BindColumnReference(statement.Body);
                    break;

                case SetType.Language:
                    BindNode(statement.RowcountOption);
                    break;

                case SetType.LocalVarMutatorMethod:
                    BindIdentifier(statement.Literal);
                    BindChildNodes(statement.Options);
                    break;

                case SetType.LocalVarOperation:
                    // LocalVarOperation binds the variable identifier, then FirstOperand within
                    // its own scope, then AnsiNullsOption. LocalVarPropertyAssignment does the
                    // same without FirstOperand.
                    BindIdentifier(statement.LanguageLiteral);
                    BindStatementWithScope(statement.FirstOperand);
                    BindNode(statement.AnsiNullsOption);
                    break;

                case SetType.LocalVarPropertyAssignment:
                    BindIdentifier(statement.LanguageLiteral);
                    BindNode(statement.AnsiNullsOption);
                    break;

                case SetType.LockTimeout:
                    BindNode(statement.NoCountOption);
                    break;

                case SetType.QueryGovernorCostLimit:
                    BindNode(statement.ShowplanOption);
                    break;

                case SetType.RowCount:
                    BindNode(statement.FormatOnlyOption);
                    break;

                case SetType.TextSize:
                    BindNode(statement.LockTimeoutOption);
                    break;

                case SetType.DateFormat:
                case SetType.OnOffItems:
                case SetType.StatisticsIo:
                case SetType.StatisticsProfile:
                case SetType.StatisticsTime:
                case SetType.StatisticsXml:
                case SetType.TransactionIsolationLevel:
                    break;

                default:
                    throw new ArgumentOutOfRangeException();
            }
        }
    }
}
