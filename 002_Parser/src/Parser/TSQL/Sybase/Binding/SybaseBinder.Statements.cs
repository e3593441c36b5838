/*
 * Resolves names in parsed Sybase statements to the objects, columns, cursors, labels,
 * transactions and procedure parameters they stand for, as private helpers of a partial binder
 * class. Each method takes one statement or clause node and passes its parts, in a fixed order, to
 * shared routines such as BindIdentifier, BindNode, BindNameReference and FindObjectByName.
 * Data-changing statements first resolve a target object and add it to the current Scope when it
 * is not already visible there. Column names are then matched against the target's items before
 * general lookup is tried. Merge, delete, update and trigger paths declare pseudo-table names in
 * Scope that point at that target. Every switch over option kinds throws
 * ArgumentOutOfRangeException for a kind it does not list.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Parser.Base;
using Parser.Base.Binding;
using Parser.Base.Interfaces;
using Parser.TSQL.Base;
using Parser.TSQL.Base.Ast;
using Util.Extensions;

namespace Parser.TSQL.Sybase.Binding
{
    public partial class SybaseBinder : BaseBinder
    {
        /// <summary>
        /// Binds the login name first, then the paired Windows-options body, then each login option
        /// in list order. A null statement binds nothing.
        /// </summary>
        private void BindCreateLogin(CreateStatementNode statement)
        {
            if (statement == null)
            {
                return;
            }
            BindIdentifier(statement.Name);
            BindLoginWindowsOptions(statement.Body);
            statement.Arguments.ForEach(BindLoginOption);
        }
        /// <summary>
        /// Only the options that carry a name or value are bound. Each option kind reads its value
        /// from a different child slot: Credential from NameExpression, DefaultDatabase from
        /// PrimaryOption, DefaultLanguage from SecondaryOption, Sid from TertiaryOption. A kind
        /// that is not listed throws.
        /// </summary>
        private void BindLoginOption(CreateLoginNode option)
        {
            if (option == null)
            {
                return;
            }
            switch (option.GetLoginType())
            {
                // These kinds are flags or literals with no reference to resolve.
                case CreateLoginType.CheckExpiration:
                case CreateLoginType.CheckPolicy:
                case CreateLoginType.Password:
                    break;

                case CreateLoginType.Credential:
                    BindIdentifier(option.NameExpression);
                    break;

                case CreateLoginType.DefaultDatabase:
                    BindNode(option.PrimaryOption);
                    break;

                case CreateLoginType.DefaultLanguage:
                    BindNode(option.SecondaryOption);
                    break;

                case CreateLoginType.Sid:
                    BindNode(option.TertiaryOption);
                    break;

                default:
                    throw new ArgumentOutOfRangeException();
            }
        }
        /// <summary>
        /// Binds both branch identifiers of the paired body before its clauses. A null clause
        /// inside the list is skipped, not treated as an error.
        /// </summary>
        private void BindLoginWindowsOptions(PairedBodyNode options)
        {
            if (options == null)
            {
                return;
            }
            BindIdentifier(options.ThenBody);
            BindIdentifier(options.ElseBody);
            options.Clauses.ForEach(option =>
            {
                if (option == null)
                {
                    return;
                }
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
        /// <summary>
        /// Resolves the table first, then the name reference, the filter clause, the column
        /// identifiers and finally each statistics option. The filter clause is passed to
        /// BindWhereClause, which returns at once when it is null.
        /// </summary>
        private void BindUpdateStatistics(TableDefinitionStatement2 statement)
        {
            if (statement == null)
            {
                return;
            }
            BindIdentifier(statement.TableName);
            BindNameReference(statement.TableOptions);
            BindWhereClause(statement.TableComment);
            statement.Columns.ForEach(BindIdentifier);
            statement.Indexes.ForEach(BindStatisticsOption);
        }
        /// <summary>
        /// The user name is bound before the kind-specific parts, and the base type and options are
        /// bound after them for every kind. The login, certificate, asymmetric-key and
        /// external-provider forms all keep their source name in DefaultValue. The Windows
        /// principal form binds CheckValue and Extra instead.
        /// </summary>
        private void BindCreateUser(CreateUserTypeStatement statement)
        {
            if (statement == null)
            {
                return;
            }
            BindIdentifier(statement.Name);
            switch (statement.GetUserTypeKind())
            {
                // A user without a login has no source name to resolve.
                case CreateUserType.WithoutLogin:
                    break;

                case CreateUserType.FromLogin:
                case CreateUserType.FromCertificate:
                case CreateUserType.FromAsymmetricKey:
                case CreateUserType.FromExternalProvider:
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
            statement.Members.ForEach(BindUserOption);
        }
        /// <summary>
        /// DefaultSchema and DefaultLanguage resolve an identifier. The remaining listed options
        /// hold values that need no binding.
        /// </summary>
        private void BindUserOption(CreateUserNode option)
        {
            switch (option?.GetCreateUserOptionType())
            {
                case CreateUserOptionType.DefaultSchema:
                    BindIdentifier(option.Principal);
                    break;

                case CreateUserOptionType.DefaultLanguage:
                    BindIdentifier(option.Password);
                    break;

                case CreateUserOptionType.AllowEncryptedValueModifications:
                case CreateUserOptionType.Password:
                case CreateUserOptionType.Sid:
                    break;

                default:
                    throw new ArgumentOutOfRangeException();
            }
        }
        /// <summary>
        /// FirstPart is always bound, with no null check. The other three parts are bound only when
        /// they are present.
        /// </summary>
        private void BindOptionalSources(AlterRoleStatement statement)
        {
            BindIdentifier(statement.FirstPart);
            if (statement.SecondPart != null)
            {
                BindIdentifier(statement.SecondPart);
            }
            if (statement.ThirdPart != null)
            {
                BindIdentifier(statement.ThirdPart);
            }
            if (statement.FourthPart != null)
            {
                BindIdentifier(statement.FourthPart);
            }
        }
        /// <summary>
        /// The grantor is optional. Every grantee is looked up by object name. The lookup results
        /// are not kept here.
        /// </summary>
        private void BindNameList(PrivilegeStatement3 statement)
        {
            if (statement.Grantor != null)
            {
                FindObjectByName(statement.Grantor);
            }
            foreach (FullyQualifiedNameNode grantee in statement.Grantees)
            {
                FindObjectByName(grantee);
            }
        }
        private void BindOptionalNameList(GrantStatement3 statement)
        {
            if (statement.Grantee != null)
            {
                FindObjectByName(statement.Grantee);
            }
            foreach (FullyQualifiedNameNode grantee in statement.Grantees)
            {
                FindObjectByName(grantee);
            }
        }
        /// <summary>
        /// Binds both branch identifiers. A null statement binds nothing.
        /// </summary>
        private void BindTwoOperands(TwoBranchStatement statement)
        {
            if (statement == null)
            {
                return;
            }
            BindIdentifier(statement.ThenStatement);
            BindIdentifier(statement.ElseStatement);
        }
        /// <summary>
        /// Resolves the index name in the context of the statement. The table name is then defined
        /// as a ColumnReference that points at the context returned for the index.
        /// </summary>
        private void BindNodeReference(AlterIndexStatement statement)
        {
            ContextInfo info = BindNameReference(statement.IndexName, statement);
            DefineReference(statement.TableName, ContextType.ColumnReference, statement, info);
        }
        /// <summary>
        /// Resolves the table first. For every constraint entry, each sequence option (cache size,
        /// start, max, min, increment, cycle) is bound only when it is set, so a missing option is
        /// skipped rather than passed on as null.
        /// </summary>
        private void BindOptionsList(ConstraintListStatement statement)
        {
            FindObjectByName(statement.Table);
            foreach (SequenceOptions options in statement.Constraints)
            {
                if (options.CacheSize != null)
                {
                    BindNode(options.CacheSize);
                }
                if (options.StartValue != null)
                {
                    BindNode(options.StartValue);
                }
                if (options.MaxValue != null)
                {
                    BindNode(options.MaxValue);
                }
                if (options.MinValue != null)
                {
                    BindNode(options.MinValue);
                }
                if (options.Increment != null)
                {
                    BindNode(options.Increment);
                }
                if (options.CycleOption != null)
                {
                    BindNode(options.CycleOption);
                }
            }
        }
        private void BindSingleOperand(SchemaTransferStatement statement)
        {
            FindObjectByName(statement.TargetName);
        }
        /// <summary>
        /// All atomic SET options are bound before any statement of the block.
        /// </summary>
        private void BindAtomicBlock(StatementAndBlockNode block)
        {
            block.Blocks.ForEach(BindAtomicSetOption);
            block.Statements.ForEach(BindStatementBody);
        }
        /// <summary>
        /// Language and DateFirst bind the value held in Name and in Language respectively. The
        /// other listed options carry nothing to resolve.
        /// </summary>
        private void BindAtomicSetOption(SetOptionsStatement option)
        {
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
        /// <summary>
        /// Binds the target name, then each parameter identifier, then each statistics option
        /// through BindStatisticsOption.
        /// </summary>
        private void BindStatisticsTarget(ContainerStatement statement)
        {
            BindNameReference(statement.TargetName);
            statement.Parameters.ForEach(BindIdentifier);
            statement.Arguments.ForEach(BindStatisticsOption);
        }
        /// <summary>
        /// Flag options carry no value. Each valued option reads a different child slot: Sample
        /// from Secondary, RowCount from ExtraValue, PageCount from Value, MaxDop from Primary,
        /// StatsStream from Extra.
        /// </summary>
        private void BindStatisticsOption(StatisticsNode option)
        {
            switch (option.GetStatisticsOption())
            {
                case StatisticsOptionType.FullScan:
                case StatisticsOptionType.NoRecompute:
                case StatisticsOptionType.Incremental:
                case StatisticsOptionType.AutoDrop:
                    break;

                case StatisticsOptionType.Sample:
                    BindNode(option.Secondary);
                    break;

                case StatisticsOptionType.RowCount:
                    BindNode(option.ExtraValue);
                    break;

                case StatisticsOptionType.PageCount:
                    BindNode(option.Value);
                    break;

                case StatisticsOptionType.MaxDop:
                    BindNode(option.Primary);
                    break;

                case StatisticsOptionType.StatsStream:
                    BindNode(option.Extra);
                    break;

                default:
                    throw new ArgumentOutOfRangeException();
            }
        }
        /// <summary>
        /// Links the columns of the target object to the select list of the source query by
        /// position. Scope is switched to the statement's own scope first, so the lookups below run
        /// in it and Scope stays set to it when the method returns.
        /// </summary>
        private void BindColumnReferences(FlaggedStatement5 statement)
        {
            Scope = statement.Scope;
            ContextInfo target = FindObjectByName(statement.Target);
            // The source is bound even when the target is not found, so names inside it are still
            // resolved.
            BindOutputClause(statement.Source);
            if (target == null)
            {
                return;
            }
            AssignmentNode2[] selectItems = statement.Source.SelectClause.Body.Query.SelectClause.Nodes.ToArray();
            // Links are made only when the counts match exactly. For example, a target with 3
            // columns and a select list of 2 items gets no links at all.
            if (target.Items.Count != selectItems.Length)
            {
                return;
            }
            // For item i: when the select item has an alias target, column i refers to that
            // target's end reference. Otherwise, when the value is a resolved, non-star qualified
            // name, column i refers to that name's end reference. In any other case column i gets
            // no link.
            int index = 0;
            foreach (ContextInfo item in target.Items)
            {
                AssignmentNode2 selectItem = selectItems[index];
                if (selectItem.Target != null)
                {
                    item.MakeReferenceTo(selectItem.Target.Info.EndReference);
                }
                else if (selectItem.Value is FullyQualifiedNameNode { IsResolved: true, IsStar: false } name)
                {
                    item.MakeReferenceTo(name.Info.EndReference);
                }
                ++index;
            }
        }
        /// <summary>
        /// Binds the body, then the close node, then the open node.
        /// </summary>
        private void BindThreeOperands(DelimitedStatement statement)
        {
            BindNode(statement.Body);
            BindNode(statement.Close);
            BindNode(statement.Open);
        }
        private void BindSingleValue(CheckpointStatement statement)
        {
            BindNode(statement.Content);
        }
        /// <summary>
        /// The target data sets are bound first. The source is then resolved once and used for both
        /// pseudo-tables and for every WHEN action.
        /// </summary>
        private void BindDmlStatement(MergeStatement8 statement)
        {
            BindDataSets(statement.Target);
            ContextInfo source = FindObjectByName(statement.Source);
            // Declares the two pseudo-table names that BindTriggerEvents also uses, both pointing
            // at the source. Because they are declared before the clauses are bound, names in the
            // later clauses can resolve through them.
            DeclareTriggerPseudoTable(StringResolver.GetString(-322667777), source, statement);
            DeclareTriggerPseudoTable(StringResolver.GetString(-322667794), source, statement);
            BindNameDeclaration(statement.Source, statement.Subquery);
            BindTopClause(statement.WhenMatched);
            BindTableSource(statement.Predicate);
            BindNode(statement.Alias);
            BindCommonTable(statement.Ordering);
            BindQueryOptions(statement.QueryOption);
            BindSourceList(statement.WhenNotMatched);
            // Each action clause binds its column assignments against the source context.
            foreach (MergeWhenClause clause in statement.Actions)
            {
                BindQueryBlock(clause, source);
            }
        }
        /// <summary>
        /// Looks the name up in the current Scope first and falls back to an object lookup. When
        /// either lookup finds it, the name is declared as a Variable in Scope and its context is
        /// linked to the match. Otherwise it is logged as an unknown object. A null name binds
        /// nothing, and no alias is declared for it.
        /// </summary>
        private void BindNameDeclaration(FullyQualifiedNameNode name, SimpleName alias)
        {
            if (name == null)
            {
                return;
            }
            ContextInfo found = Scope.Find(name);
            found ??= FindObjectByName(name);
            ContextInfo declared = null;
            if (found != null)
            {
                declared = Scope.Declare(name, ContextType.Variable, name);
                name.Info?.MakeReferenceTo(found);
            }
            else
            {
                LogUnknown(name.FullName2, name, InvalidReferenceType.Object);
            }
            if (alias == null)
            {
                return;
            }
            // The alias is declared whenever one is given, and refers to the Variable declared
            // above. When the name was not found, that Variable is null.
            Scope.Declare(alias, ContextType.Alias).MakeReferenceTo(declared);
        }
        private void BindSourceList(WithOptions options)
        {
            if (options == null)
            {
                return;
            }
            foreach (TableHintClause element in options.Elements)
            {
                BindSourceItem(element);
            }
        }
        /// <summary>
        /// Binds the then and else action nodes, then every matched and not-matched action, then
        /// the insert condition. All column assignments resolve against the same target.
        /// </summary>
        private void BindQueryBlock(MergeWhenClause clause, ContextInfo target)
        {
            BindNode(clause.ThenAction);
            BindNode(clause.ElseAction);
            foreach (MergeAction matched in clause.MatchedActions)
            {
                BindFilterGroup(matched, target);
            }
            foreach (MergeAction notMatched in clause.NotMatchedActions)
            {
                BindFilterGroup(notMatched, target);
            }
            BindTableReference(clause.Condition, target);
        }
        /// <summary>
        /// Insert columns are resolved against the target's items first. Then the value nodes are
        /// bound. A null clause binds nothing.
        /// </summary>
        private void BindTableReference(MergeNotMatchedClause clause, ContextInfo target)
        {
            if (clause == null)
            {
                return;
            }
            foreach (FullyQualifiedNameNode column in clause.Columns)
            {
                BindNameReference(column, target);
            }
            BindNodes(clause.Actions);
        }
        /// <summary>
        /// A null action binds nothing. Otherwise each assignment is bound against the target.
        /// </summary>
        private void BindFilterGroup(MergeAction action, ContextInfo target)
        {
            if (action == null)
            {
                return;
            }
            foreach (AssignmentNode5 assignment in action.Actions)
            {
                BindFilterItem(assignment, target);
            }
        }
        /// <summary>
        /// The assigned column is resolved against the target. The value expression goes through
        /// general binding.
        /// </summary>
        private void BindFilterItem(AssignmentNode5 assignment, ContextInfo target)
        {
            BindNameReference(assignment.Target, target);
            BindNode(assignment.Value);
        }
        /// <summary>
        /// Binds the hint source, then its leading items, then the hint identifiers. A null clause
        /// binds nothing.
        /// </summary>
        private void BindSourceItem(TableHintClause clause)
        {
            if (clause == null)
            {
                return;
            }
            BindIdentifier(clause.Source);
            BindNodes(clause.FirstItems);
            BindIdentifiers(clause.HintList);
        }
        private void BindQueryOptions(OptionClause clause)
        {
            if (clause == null)
            {
                return;
            }
            foreach (QueryOptionNode option in clause.Options)
            {
                BindQueryOption(option);
            }
        }
        /// <summary>
        /// Only the Hint kind has content to bind, and that is the Top node of its second child. A
        /// Label option has no reference to resolve.
        /// </summary>
        private void BindQueryOption(QueryOptionNode option)
        {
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
        /// <summary>
        /// Binds the lead identifier and the FROM clause before declaring the System name. Only the
        /// select items bound after that point are bound with this declaration in Scope.
        /// </summary>
        private void BindCommonTable(MultiListNode node)
        {
            if (node == null)
            {
                return;
            }
            BindIdentifier(node.Lead);
            BindFromClause(node);
            Scope.Declare(StringResolver.GetString(-322667808), ContextType.System);
            foreach (AssignmentNode2 item in node.FirstItems)
            {
                BindSelectItem(item, ContextType.ColumnAlias);
            }
        }
        /// <summary>
        /// Overload with no target: the pseudo-table declared by the other overload then gets no
        /// columns.
        /// </summary>
        private void BindDerivedTable(MultiListNode node)
        {
            BindDerivedTable(node, null);
        }
        /// <summary>
        /// Declares a single pseudo-table name as an Alias after the FROM clause is bound. When a
        /// target is given, the pseudo-table receives copies of the target's items, so a column
        /// name of the target also resolves through it.
        /// </summary>
        private void BindDerivedTable(MultiListNode node, ContextInfo target)
        {
            if (node == null)
            {
                return;
            }
            BindIdentifier(node.Lead);
            BindFromClause(node);
            ContextInfo deleted = Scope.Declare(StringResolver.GetString(-322667794), ContextType.Alias);
            if (target != null)
            {
                deleted.AddItems(target.Items);
            }
            foreach (AssignmentNode2 item in node.FirstItems)
            {
                BindSelectItem(item, ContextType.ColumnAlias);
            }
        }
        /// <summary>
        /// Binds message, state, code, argument and detail in that order.
        /// </summary>
        private void BindOutputClause(RaiseErrorStatement statement)
        {
            BindNode(statement.Message);
            BindNode(statement.State);
            BindIdentifier(statement.Code);
            BindNode(statement.Argument);
            BindIdentifier(statement.Detail);
        }
        /// <summary>
        /// All body statements are bound before any statement of the handler list.
        /// </summary>
        private void BindBatchStatements(BlockStatement block)
        {
            block.Body.ForEach(BindStatementBody);
            block.Handler.ForEach(BindStatementBody);
        }
        /// <summary>
        /// Every drop target is marked as a runtime Table object directly, without any scope or
        /// object lookup.
        /// </summary>
        private void BindTableNames(DropStatement statement)
        {
            statement.DropTargets.ForEach(name => { BaseBinder.ResolveNameAs(name, ResolvedKind.RuntimeObject, ContextType.Table); });
        }
        /// <summary>
        /// The state object carries this binder and the statement into the per-item callback.
        /// </summary>
        private void BindUpdateAssignments(DropIndexStatement statement)
        {
            foreach (RangeNode item in statement.Items)
            {
                if (item.End == null) continue;
                ContextInfo table = ResolveObjectReference(item.End, ContextType.Table, statement);
                if (item.Start != null && table?.FindItem(item.Start.GetObjectName4()) is { } index)
                {
                    DefineReference(item.Start, ContextType.Index, statement, index);
                }
            }
        }
        /// <summary>
        /// The cursor expression is optional. It is linked only when a Scope entry of that name
        /// exists and has the Cursor type; an entry of any other type leaves it unbound. The INTO
        /// variables are bound either way.
        /// </summary>
        private void BindFetchStatement(FetchStatement statement)
        {
            if (statement.CursorExpression != null)
            {
                ContextInfo cursor = Scope.Find(statement.CursorExpression);
                if (cursor != null && cursor.Type == ContextType.Cursor)
                {
                    BaseBinder.DefineReference(statement.CursorExpression, ContextType.CursorVariableReference, statement, cursor);
                }
            }
            foreach (SimpleName variable in statement.Variables)
            {
                BindIdentifier(variable);
            }
        }
        /// <summary>
        /// Links the named cursor only when Scope holds an entry of Cursor type under that name.
        /// Any other match is ignored.
        /// </summary>
        private void BindCloseCursor(ComparisonStatement statement)
        {
            ContextInfo cursor = Scope.Find(statement.Left);
            if (cursor != null && cursor.Type == ContextType.Cursor)
            {
                BaseBinder.DefineReference(statement.Left, ContextType.CursorVariableReference, statement, cursor);
            }
        }
        private void BindDeallocateCursor(FlaggedStatement2 statement)
        {
            ContextInfo cursor = Scope.Find(statement.Body);
            if (cursor != null && cursor.Type == ContextType.Cursor)
            {
                BaseBinder.DefineReference(statement.Body, ContextType.CursorVariableReference, statement, cursor);
            }
        }
        private void BindOpenCursor(NegatableStatement statement)
        {
            ContextInfo cursor = Scope.Find(statement.Body);
            if (cursor != null && cursor.Type == ContextType.Cursor)
            {
                BaseBinder.DefineReference(statement.Body, ContextType.CursorVariableReference, statement, cursor);
            }
        }
        /// <summary>
        /// The index name is declared before the table is resolved. When the table cannot be
        /// resolved, no sub-object is registered and no key column is linked.
        /// </summary>
        private void BindIndexDeclaration(IndexDefinition3 index)
        {
            BaseBinder.DefineDeclaration(index.LowBoundary, ContextType.Index, index);
            ContextInfo table = BindNameReference(index.HighBoundary, index);
            if (table == null)
            {
                return;
            }
            // Registers the index under the table's name so that the table's sub-object lookup can
            // find it.
            Context.DeclareSubObject(table.Name, index.LowBoundary.ObjectIdentifier, ContextType.Index);
            foreach (ConstraintEntry entry in index.KeyColumns)
            {
                INameNode column = entry.Constraint;
                if (column == null)
                {
                    continue;
                }
                // Key columns are matched by the last part of their name against the table's
                // items. A null entry is skipped, and a name that matches no column stays
                // unresolved.
                ContextInfo columnInfo = table.FindItem(column.FullName2.Name);
                if (columnInfo != null)
                {
                    BaseBinder.DefineReference(column, ContextType.ColumnReference, index, columnInfo);
                }
            }
        }
        private void BindTriggerNames(TriggerStatement statement)
        {
            foreach (FullyQualifiedNameNode name in statement.Statements)
            {
                BindAssemblyReference(name, statement);
            }
        }
        private void BindVariableReferences(TriggerStatement4 statement)
        {
            foreach (FullyQualifiedNameNode name in statement.Statements)
            {
                BindAssemblyReference(name, statement);
            }
        }
        /// <summary>
        /// Switches Scope to the scope stored on the trigger node before binding its body
        /// statements, so those statements are bound within that scope.
        /// </summary>
        private void BindProcedureScope(CreateTriggerStatement trigger)
        {
            Scope = trigger.Scope;
            BindStatementBodies(trigger.BodyStatements);
        }
        /// <summary>
        /// The finally block pops the scope even when event binding throws, for example on an
        /// unknown event type, so the scope stack stays balanced.
        /// </summary>
        private void BindProcedureDeclaration(CreateTriggerStatement trigger)
        {
            DeclareObjectAndEnterScope(trigger.Name, trigger, ContextType.Trigger);
            try
            {
                BindTriggerEvents(trigger, Engine);
            }
            finally
            {
                PopScope();
            }
        }
        /// <summary>
        /// Only triggers on an object get pseudo-tables, and only when the owning object resolves.
        /// Other trigger kinds, or an unresolved owner, declare nothing.
        /// </summary>
        private void BindTriggerEvents(CreateTriggerStatement trigger, ISemanticSqlEngine engine)
        {
            if (trigger.GetTriggerOnType() != TriggerOnType.Object)
            {
                return;
            }
            ContextInfo owner = BindNameReference(trigger.Owner, trigger);
            if (owner == null)
            {
                return;
            }
            // The set removes duplicates across events. For example, events Insert and Update give
            // {name -322667777} and then {name -322667794, name -322667777}, so each pseudo-table
            // is declared once.
            HashSet<string> pseudoTables = [];
            foreach (TriggerEvent2 triggerEvent in trigger.Attributes)
            {
                switch (triggerEvent.GetEventType())
                {
                    case TriggerEventType.Insert:
                        pseudoTables.Add(StringResolver.GetString(-322667777));
                        break;

                    case TriggerEventType.Delete:
                        pseudoTables.Add(StringResolver.GetString(-322667794));
                        break;

                    case TriggerEventType.Update:
                        pseudoTables.Add(StringResolver.GetString(-322667794));
                        pseudoTables.Add(StringResolver.GetString(-322667777));
                        break;

                    default:
                        throw new ArgumentOutOfRangeException();
                }
            }
            foreach (string pseudoTable in pseudoTables)
            {
                DeclareTriggerPseudoTable(pseudoTable, owner, trigger);
            }
        }
        /// <summary>
        /// Declares the name as a Table in the current Scope, points it at the target so column
        /// lookups go through the target, and marks it as needing full qualification.
        /// </summary>
        private void DeclareTriggerPseudoTable(string name, ContextInfo target, AstNode node)
        {
            ContextInfo pseudoTable = Scope.Declare(name, ContextType.Table);
            pseudoTable.MakeReferenceTo(target);
            pseudoTable.RequireFullQualification();
        }
        private void BindGrantTarget(CompoundStatement2 statement)
        {
            BindNameReference(statement.Header, statement);
        }
        /// <summary>
        /// Enters and leaves the synonym's scope straight away, so only the synonym itself is
        /// declared and nothing is bound inside its scope.
        /// </summary>
        private void BindViewDeclaration(CreateSynonymStatement statement)
        {
            BindNameReference(statement.TargetName);
            DeclareObjectAndEnterScope(statement.SynonymName, statement, ContextType.Synonym);
            PopScope();
        }
        /// <summary>
        /// A missing name is skipped. Otherwise the name is marked as a Transaction name, with no
        /// lookup. The four methods that follow do the same with their own nodes.
        /// </summary>
        private void BindSavepointName(SingleChildStatement5 statement)
        {
            if (statement.Child == null)
            {
                return;
            }
            BaseContextManager.ResolveAs(statement.Child, ResolvedKind.TransactionName,
                ContextType.Transaction);
        }
        private void BindCommitName(PrintStatement statement)
        {
            if (statement.Expression == null)
            {
                return;
            }
            BaseContextManager.ResolveAs(statement.Expression, ResolvedKind.TransactionName,
                ContextType.Transaction);
        }
        private void BindBeginTransactionName(CommitTransaction statement)
        {
            if (statement.Name == null)
            {
                return;
            }
            BaseContextManager.ResolveAs(statement.Name, ResolvedKind.TransactionName,
                ContextType.Transaction);
        }
        private void BindRollbackName(BoolOptionStatement statement)
        {
            if (statement.Option == null)
            {
                return;
            }
            BaseContextManager.ResolveAs(statement.Option, ResolvedKind.TransactionName,
                ContextType.Transaction);
        }
        private void BindTransactionVariable(SingleExpressionStatement3 statement)
        {
            if (statement.Expression == null)
            {
                return;
            }
            BaseContextManager.ResolveAs(statement.Expression, ResolvedKind.TransactionName,
                ContextType.Transaction);
        }
        /// <summary>
        /// The value is read with no null check. A label is linked only when a Scope entry of that
        /// name exists and has the Label type.
        /// </summary>
        private void BindGotoLabel(ExpressionStatement3 statement)
        {
            ContextInfo label = Scope.Find(statement.Value.FullName2);
            if (label != null && label.Type == ContextType.Label)
            {
                BaseBinder.DefineReference(statement.Value, ContextType.LabelReference, statement, label);
            }
        }
        /// <summary>
        /// The principal is bound first. Then, in order, the built-in binding, the system-procedure
        /// check and a general object lookup are tried. When either built-in path succeeds the
        /// method returns, so the arguments and destination are not bound here.
        /// </summary>
        private void BindExecuteStatement(ExecuteAsStatement statement)
        {
            if (statement == null)
            {
                return;
            }
            if (statement.Principal != null)
            {
                BindIdentifier(statement.Principal);
            }
            ContextInfo procedure = null;
            if (statement.Options != null)
            {
                if (BindBuiltInProcedure(statement))
                {
                    return;
                }

                // Check if it is a built-in system procedure
                if (TryBindBuiltInProcedure(statement))
                {
                    return;
                }

                // When no procedure is found and the name is not yet resolved, an Unknown
                // ProcedureReference context is created for it. Any arguments are then bound with
                // a null procedure.
                procedure = FindObjectByName(statement.Options);
                if (procedure != null)
                {
                    BaseBinder.DefineReference(statement.Options, ContextType.ProcedureReference, statement, procedure);
                }
                else if (!statement.Options.IsResolved)
                {
                    _ = new ContextInfo(statement.Options, ResolvedKind.Unknown, ContextType.ProcedureReference, null);
                }
            }
            // With no procedure, every parameter name that is not already resolved becomes an
            // Unknown Parameter.
            foreach (FlaggedPairNode4 argument in statement.Arguments)
            {
                BindProcedureParameter(procedure, argument);
            }
            // An unresolved destination gets an Unknown context of Integer type.
            if (statement.Destination != null && !statement.Destination.IsResolved)
            {
                _ = new ContextInfo(statement.Destination, ResolvedKind.Unknown, ContextType.Integer, null);
            }
        }
        /// <summary>
        /// Schema-qualified names never count as built-ins, and neither do names missing from
        /// ExecMap. A matching name is resolved as a BuiltInProcedure before its arguments are
        /// bound.
        /// </summary>
        private bool TryBindBuiltInProcedure(ExecuteAsStatement statement)
        {
            FullyQualifiedNameNode name = statement.Options;
            if (name.HasSchema() || !BaseTSqlSemanticEngine.ExecMap.Contains(name.GetObjectName4()))
            {
                return false;
            }
            name.ResolveObject(ResolvedKind.BuiltInProcedure, ContextType.Procedure);

            // For the procedure whose name has id -322464298, each argument value is bound and its
            // parameter name is registered directly, with no lookup. For other built-ins,
            // BindArgumentValue binds each argument.
            if (name.FullName2.NameIs(StringResolver.GetString(-322464298)))
            {
                foreach (FlaggedPairNode4 argument in statement.Arguments)
                {
                    BindNode(argument.Left);
                    argument.Right?.RegisterContext(ResolvedKind.ParameterName, ContextType.Parameter);
                }
            }
            else
            {
                statement.Arguments.ForEach(BindArgumentValue);
            }
            return true;
        }
        /// <summary>
        /// The parameter name is looked up on the procedure, with a null procedure giving no match.
        /// An unmatched name that is not already resolved becomes an Unknown Parameter. The
        /// argument value is bound in every case.
        /// </summary>
        private void BindProcedureParameter(ContextInfo procedure, FlaggedPairNode4 argument)
        {
            if (argument.Right != null)
            {
                ContextInfo parameter = procedure?.FindParameter(argument.Right.Name);
                if (parameter != null)
                {
                    BaseBinder.DefineReference(argument.Right, ContextType.Parameter, argument, parameter);
                }
                else if (!argument.Right.IsResolved)
                {
                    _ = new ContextInfo(argument.Right, ResolvedKind.Unknown, ContextType.Parameter, null);
                }
            }
            BindNode(argument.Left);
        }
        private void BindLoopStatement(ConditionalStatement7 statement)
        {
            BindNode(statement.Condition);
            BindStatementBody(statement.ThenStatement);
        }
        /// <summary>
        /// The target data sets are bound first. With an OUTPUT INTO clause, the join list is
        /// bound, the FROM name is resolved, and the target is read from its Info. Otherwise the
        /// name is resolved as an object, with a procedure reference as the fallback.
        /// </summary>
        private void BindMergeSource(DeleteStatement statement)
        {
            if (statement.Target != null)
            {
                BindDataSets(statement.Target);
            }
            ContextInfo target;
            if (statement.OutputIntoClause != null)
            {
                BindJoinList(statement.OutputIntoClause);
                BindNameReference(statement.FromClause);
                target = statement.FromClause.Info;
            }
            else
            {
                target = BindOrDeclareName(statement.FromClause, statement);
            }
            if (target == null)
            {
                return;
            }
            // The target is added to Scope only when no visible entry has its name. This lets
            // unqualified column names in the later clauses resolve without declaring the name
            // twice.
            if (FindScopedInfo(target.Name) == null)
            {
                Scope.Declare(target);
            }
            BindTopClause(statement.WithClause);
            if (statement.ReturningClause != null)
            {
                BindWhereClause(statement.ReturningClause);
            }
            BindQueryOptions(statement.QueryOptions);
            // The pseudo-table declared here receives the target's columns.
            BindDerivedTable(statement.WhereCurrentOf, target);
        }
        /// <summary>
        /// A current-of-cursor clause binds the cursor identifier. An expression clause binds the
        /// expression. A null clause binds nothing.
        /// </summary>
        private void BindWhereClause(WhereClause2 clause)
        {
            if (clause == null)
            {
                return;
            }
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
        /// <summary>
        /// Sources and the join list are bound before the target, so the target name is resolved
        /// after any aliases they declare. An unresolved target stops binding at that point.
        /// </summary>
        private void BindUpdateStatement(UpdateStatement2 statement)
        {
            if (statement.Sources != null)
            {
                BindDataSets(statement.Sources);
            }
            if (statement.Return != null)
            {
                BindJoinList(statement.Return);
            }
            ContextInfo target = BindNameReference(statement.Filter, statement);
            if (target == null)
            {
                return;
            }
            if (FindScopedInfo(target.Name) == null)
            {
                Scope.Declare(target);
            }
            // Set items are bound against the target, so assigned columns match its items before
            // general lookup is tried.
            foreach (UpdateSetItemNode item in statement.Hints)
            {
                BindUpdateSetItem(item, target);
            }
            if (statement.Values != null)
            {
                BindWhereClause(statement.Values);
            }
            // Both pseudo-table names receive the target's columns here.
            BindCteColumns(statement.OrderBy, target);
        }
        /// <summary>
        /// Operator items resolve the assigned column and the expression against the target.
        /// Method-call items bind the call alone.
        /// </summary>
        private void BindUpdateSetItem(UpdateSetItemNode item, ContextInfo target)
        {
            switch (item.GetUpdateSetItemType())
            {
                case UpdateSetItemType.Operator:
                    BindNameReference(item.Value, target);
                    BindSetExpression(item.Expression, target);
                    break;

                case UpdateSetItemType.MethodCall:
                    BindFunctionCall(item.Target);
                    break;

                default:
                    throw new ArgumentOutOfRangeException();
            }
        }
        /// <summary>
        /// Names are first matched against the target's columns, and only then is the expression
        /// bound generally. Names already resolved in the first step are left as they are by the
        /// second.
        /// </summary>
        private void BindSetExpression(SqlExpression expression, ContextInfo target)
        {
            BindUnresolvedNames(expression, target);
            BindNode(expression);
        }
        /// <summary>
        /// Collects every qualified name under the node, skipping resolved and schema-qualified
        /// ones. Each remaining name is looked up by its last part among the target's items, then
        /// among the items of the target's end reference. For example, when the target is an alias
        /// whose end reference is a table with column c, the name c is found in the second step.
        /// </summary>
        private void BindUnresolvedNames(AstNode node, ContextInfo target)
        {
            if (node == null || target == null)
            {
                return;
            }
            FullyQualifiedNameNode[] names = node.GetAllChildrenRecursivelyOfType<FullyQualifiedNameNode>().ToArray();
            foreach (FullyQualifiedNameNode name in names)
            {
                if (name.IsResolved || name.HasSchema())
                {
                    continue;
                }
                ContextInfo item = target.FindItem(name.FullName2.Name) ?? target.EndReference?.FindItem(name.FullName2.Name);
                if (item != null)
                {
                    BaseBinder.DefineReference(name, ContextType.ParameterReference, Master, item);
                }
            }
        }
        /// <summary>
        /// Each unresolved, unqualified name is linked to the first candidate, in array order, that
        /// the matcher accepts. An empty candidate array binds nothing.
        /// </summary>
        private void BindNamesToCandidates(AstNode node, ContextInfo[] candidates)
        {
            if (node == null || candidates.Length == 0)
            {
                return;
            }
            FullyQualifiedNameNode[] names = [.. node.GetAllChildrenRecursivelyOfType<FullyQualifiedNameNode>()];
            for (int index = 0; index < names.Length; index++)
            {
                FullyQualifiedNameNode item = names[index];
                if (item.IsResolved || item.HasSchema())
                {
                    continue;
                }
                ContextInfo candidate = candidates.FirstOrDefault(c => MatchesName(c, item));
                if (candidate != null)
                {
                    BaseBinder.DefineReference(item, ContextType.ParameterReference, Master, candidate);
                }
            }
        }
        /// <summary>
        /// Resolved names are left as they are. Schema-qualified names skip the target and use
        /// general lookup. Otherwise the target's items and then its end reference's items are
        /// tried, and general lookup is the fallback when neither has the name or the target is
        /// null.
        /// </summary>
        private void BindNameReference(FullyQualifiedNameNode name, ContextInfo target)
        {
            if (name == null || name.IsResolved)
            {
                return;
            }
            if (name.HasSchema())
            {
                BindNameReference(name);
                return;
            }
            ContextInfo item = target?.FindItem(name.FullName2.Name) ?? target?.EndReference?.FindItem(name.FullName2.Name);
            if (item != null)
            {
                BaseBinder.DefineReference(name, ContextType.ParameterReference, Master, item);
                return;
            }
            BindNameReference(name);
        }
        /// <summary>
        /// Binds the lead and the FROM clause, then declares both pseudo-table names as Aliases.
        /// When a target is given, each gets copies of the target's items, so either name resolves
        /// the target's columns.
        /// </summary>
        private void BindCteColumns(MultiListNode node, ContextInfo target)
        {
            if (node == null)
            {
                return;
            }
            BindIdentifier(node.Lead);
            BindFromClause(node);
            ContextInfo inserted = Scope.Declare(StringResolver.GetString(-322667777), ContextType.Alias);
            ContextInfo deleted = Scope.Declare(StringResolver.GetString(-322667794), ContextType.Alias);
            if (target != null)
            {
                inserted.AddItems(target.Items);
                deleted.AddItems(target.Items);
            }
            foreach (AssignmentNode2 item in node.FirstItems)
            {
                BindSelectItem(item, ContextType.ColumnAlias);
            }
        }
        private void BindSingleClause(SingleExpressionStatement statement)
        {
            if (statement.Expression != null)
            {
                BindNode(statement.Expression);
            }
        }
        private void BindIfStatement(IfElseStatement statement)
        {
            BindNode(statement.Condition);
            BindStatementBody(statement.ThenStatement);
            BindStatementBody(statement.ElseStatement);
        }
        /// <summary>
        /// An object reference is tried first. When that gives null, the name is bound as a
        /// procedure reference.
        /// </summary>
        private ContextInfo BindOrDeclareName(FullyQualifiedNameNode name, AstNode node)
        {
            ContextInfo info = BindNameReference(name, node);
            return info ?? BindProcedureReference(name, node);
        }
    }
}
