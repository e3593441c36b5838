/*
 * Attaches declarations and references to the contexts of parsed CREATE, ALTER, INSERT and SET
 * statements. Declaring methods call DeclareObjectAndEnterScope and always call PopScope in a
 * finally block, so the scope stack stays balanced even when binding throws. Views and
 * table-as-select statements are handled in two passes. The definition pass copies the collected
 * select contexts into the declared object. The columns pass restores the statement's stored
 * Scope, finds the object again by name and links its items to the select-list targets by
 * position. Insert, constraint, index and alter-table binding look up columns by unqualified name
 * in the owning object's context, and an unlisted enum kind throws ArgumentOutOfRangeException.
 */
using System;
using System.Linq;
using Parser.Base;
using Parser.Base.Binding;
using Parser.Base.Interfaces;
using Parser.TSQL.Base;
using Parser.TSQL.Base.Ast;
using Util.Extensions;

namespace Parser.TSQL.Synapse.Binding;

public partial class SynapseBinder
{
    #region Object References

    /// <summary>
    /// Each Resolve…Reference wrapper forwards to ResolveObjectReference with a fixed ContextType
    /// and isRuntime: false. The second argument is the node that holds the reference.
    /// </summary>
    private ContextInfo ResolveViewReference(FullyQualifiedNameNode a, AstNode b)
    {
        return ResolveObjectReference(a, ContextType.View, b, isRuntime: false);
    }

    private ContextInfo ResolveProcedureReference(FullyQualifiedNameNode a, AstNode b)
    {
        return ResolveObjectReference(a, ContextType.Procedure, b, isRuntime: false);
    }

    private ContextInfo ResolveFunctionReference(FullyQualifiedNameNode a, AstNode b)
    {
        return ResolveObjectReference(a, ContextType.Function, b, isRuntime: false);
    }

    private ContextInfo ResolveTriggerReference(FullyQualifiedNameNode a, AstNode b)
    {
        return ResolveObjectReference(a, ContextType.Trigger, b, isRuntime: false);
    }

    private ContextInfo ResolveSequenceReference(FullyQualifiedNameNode a, AstNode b)
    {
        return ResolveObjectReference(a, ContextType.Sequence, b, isRuntime: false);
    }

    private ContextInfo ResolveSynonymReference(FullyQualifiedNameNode a, AstNode b)
    {
        return ResolveObjectReference(a, ContextType.Synonym, b, isRuntime: false);
    }

    /// <summary>
    /// Looks up only the FullName2 form of the name. Callers here treat null as "not declared":
    /// BindCreateTable then declares the table, and BindViewColumns stops.
    /// </summary>
    private ContextInfo FindObjectByName(FullyQualifiedNameNode a)
    {
        return FindObject(a.FullName2);
    }

    #endregion Object References

    #region Insert Statement

    /// <summary>
    /// Only object targets are bound. Invalid and RowsetFunction pass the switch and leave at the
    /// next check, while Builtin or any unknown kind throws before anything is bound.
    /// </summary>
    private void BindInsertStatement(InsertStatement a)
    {
        switch (a.GetInsertTargetType())
        {
            case InsertTargetType.Invalid:
            case InsertTargetType.Object:
            case InsertTargetType.RowsetFunction:
                break;
            default:
                throw new ArgumentOutOfRangeException();
        }

        if (a.GetInsertTargetType() != InsertTargetType.Object)
        {
            return;
        }

        // If the target object cannot be resolved, nothing else in the statement is bound,
        // including its clauses, columns and value rows.
        var context = ResolveObjectReference2(a.TableName, a);

        if (context == null)
        {
            return;
        }

        // The statement's sub-parts are bound before the column list is matched.
        BindWithClause(a.Target);
        BindTopClause(a.Source);
        BindSelectStatement(a.Top);
        BindExecuteStatement(a.Where);

        // Each column is matched against the target's items. For INSERT INTO t (a, b) where t has
        // only a, a gets a TableColumn reference and b is logged as an unknown column.
        foreach (var column in a.Columns)
        {
            // Columns carrying a schema part are skipped without any lookup or logging.
            if (column.HasSchema())
            {
                continue;
            }

            // The lookup uses only the last name part, so the qualifier takes no part in the
            // match.
            var info = context.FindItem(column.FullName2.Name);

            if (info != null)
            {
                DefineReference((INameNode)column, ContextType.TableColumn, a, info);
            }
            else
            {
                LogUnknown(column.FullName2, column, InvalidReferenceType.Column);
            }
        }

        // Value rows are bound last, and each row's entries are bound in order.
        a.Values.ForEach(BindColumnAssignment);
    }

    private void BindColumnAssignment(OwnedEntriesNode a)
    {
        BindNodes(a.Entries);
    }

    /// <summary>
    /// A missing clause binds nothing; otherwise only its Condition node is bound.
    /// </summary>
    private void BindTopClause(ToggleOptionNode a)
    {
        if(a is null)
        {
            return;
        }

        BindNode(a.Condition);
    }

    #endregion Insert Statement

    #region Set Statement

    /// <summary>
    /// Dispatches on GetSetKind and binds only the node that each kind carries. DateFormat,
    /// OnOffItems, the Statistics kinds and TransactionIsolationLevel bind nothing, a null
    /// statement is ignored, and an unlisted kind throws.
    /// </summary>
    private void BindSetStatement(WrapperStatementNode a)
    {
        if(a is null)
        {
            return;
        }

        switch (a.GetSetKind())
        {
            case SetType.ContextInfo:
                BindNode(a.ArithAbortOption);
                break;
            case SetType.DateFirst:
                BindNode(a.QuotedIdentifierOption);
                break;
            case SetType.DateFormat:
                break;
            case SetType.DeadlockPriority:
                BindNode(a.ConcatNullOption);
                break;
            case SetType.FipsFlagger:
                BindNode(a.StatisticsOption);
                break;
            case SetType.IdentityInsert:
                // IdentityInsert binds its Body as a name reference, so the table name is resolved
                // rather than bound as a plain node.
                BindNameReference(a.Body);
                break;
            case SetType.Language:
                BindNode(a.RowcountOption);
                break;
            // The local-variable kinds bind the variable identifier first, then the operand block
            // or options that act on it.
            case SetType.LocalVarMutatorMethod:
                BindIdentifier(a.Literal);
                BindNodes(a.Options);
                break;
            case SetType.LocalVarOperation:
                BindIdentifier(a.LanguageLiteral);
                BindStatementBlock(a.FirstOperand);
                BindNode(a.AnsiNullsOption);
                break;
            case SetType.LocalVarPropertyAssignment:
                BindIdentifier(a.LanguageLiteral);
                BindNode(a.AnsiNullsOption);
                break;
            case SetType.LockTimeout:
                BindNode(a.NoCountOption);
                break;
            case SetType.OnOffItems:
                break;
            case SetType.QueryGovernorCostLimit:
                BindNode(a.ShowplanOption);
                break;
            case SetType.RowCount:
                BindNode(a.FormatOnlyOption);
                break;
            case SetType.StatisticsIo:
                break;
            case SetType.StatisticsProfile:
                break;
            case SetType.StatisticsTime:
                break;
            case SetType.StatisticsXml:
                break;
            case SetType.TextSize:
                BindNode(a.LockTimeoutOption);
                break;
            case SetType.TransactionIsolationLevel:
                break;
            default:
                throw new ArgumentOutOfRangeException();
        }
    }

    #endregion Set Statement

    #region Function Statement

    /// <summary>
    /// Assigns Scope directly from the statement instead of pushing a new scope, and reads
    /// a.FunctionName.Info. Both must already be set when this runs. Forward and unknown function
    /// kinds throw.
    /// </summary>
    private void BindFunctionBody(CreateFunctionStatement a)
    {
        Scope = a.Scope;

        switch (a.GetFunctionType())
        {
            // BEGIN ATOMIC bodies bind the statements under ReturnTable and add no items to the
            // function.
            case FunctionType.BeginAtomic:
                BindStatementBodies(a.ReturnTable.Statements);
                break;
            case FunctionType.Block:
                BindStatementBodies2(a.FunctionOptions);
                var statements = a.FunctionOptions.Statements;

                // Only a Block body holding exactly one statement that is a SELECT gives the
                // function items. With zero statements, several statements, or a single non-SELECT
                // statement, the function gets no columns from its body.
                if (statements is { Count: 1 })
                {
                    if (statements[0] is SelectStatement returnStatement)
                    {
                        // The function gets its items from the contexts collected from the
                        // returned SELECT clause.
                        var contexts = CollectSelectContexts(returnStatement.SelectClause);
                        a.FunctionName.Info.AddItems(contexts);
                    }
                }

                break;
            case FunctionType.ExternalName:
                // External-name functions bind no body; their three option nodes are registered as
                // the CLR assembly, class and method contexts.
                a.SetOptions.RegisterContext(ResolvedKind.ExternalAssembly, ContextType.ClrAssembly);
                a.WithOptions.RegisterContext(ResolvedKind.ExternalClass, ContextType.ClrClass);
                a.AsClause.RegisterContext(ResolvedKind.ExternalMethod, ContextType.ClrMethod);
                break;
            case FunctionType.Select:
                // The query is bound before its contexts are collected, so the items copied onto
                // the function come from an already-bound select list.
                BindSelectStatement(a.Declaration);
                var info = CollectSelectContexts(a.Declaration.SelectClause);
                a.FunctionName.Info.AddItems(info);
                break;
            default:
                throw new ArgumentOutOfRangeException();
        }
    }

    #endregion Function Statement

    #region Routine Declaration

    /// <summary>
    /// Declares the function and enters its scope, then declares the parameters inside that scope.
    /// The finally block pops the scope even if a parameter fails to bind.
    /// </summary>
    private void BindRoutineDeclaration(CreateFunctionStatement a)
    {
        var context = DeclareObjectAndEnterScope(a.FunctionName, a, ContextType.Function);

        try
        {
            foreach (var parameter in a.Parameters)
            {
                // Parameters are declared in source order and appended to the function context in
                // that same order.
                var node = DeclareParameter(parameter);
                context.AddParameter(node);
            }

            if (a.ExecuteAs is { } alias)
            {
                // When ExecuteAs is present, it is declared in the current scope as a PrettyName
                // context.
                Scope.Declare(alias, ContextType.PrettyName);
            }

            BindNoOp(a.ReturnType);
        }
        finally
        {
            PopScope();
        }
    }

    /// <summary>
    /// Declares the parameter in the current Scope, binds its Source and Value nodes, and returns
    /// the declared context for the caller to attach to the routine.
    /// </summary>
    private ContextInfo DeclareParameter(OptionFlagsNode a)
    {
        var context = Scope.Declare(a.Target, ContextType.Parameter, a);

        BindNoOp(a.Source);
        BindNode(a.Value);

        return context;
    }

    #endregion Routine Declaration

    #region Table Statement

    /// <summary>
    /// Declares the table and adds one TableColumn item per column definition, in source order;
    /// constraints and other table items are ignored. The scope is popped before returning, but the
    /// returned context stays valid for the caller.
    /// </summary>
    private ContextInfo BindTableDefinition(CreateTableStatement6 a)
    {
        var context = DeclareObjectAndEnterScope(a.TableName, a, ContextType.Table);

        try
        {
            foreach (var definition in a.TableItems.Where(x => x.GetItemType() == TableItemType.ColumnDefinition))
            {
                BindColumnDefinition(context, definition.DefaultValue);
            }

            return context;
        }
        finally
        {
            PopScope();
        }
    }

    /// <summary>
    /// Clustering binds hints and columns from First, Distribution binds the column from Second,
    /// and Partition binds the column and values from Third. Location binds nothing, and unknown
    /// kinds throw.
    /// </summary>
    private void BindTableOption(TableOptionsNode2 a)
    {
        switch (a.GetTableOptionType())
        {
            case TableOptionType.Clustering:
                a.First.Options.ForEach(BindTableHint);
                a.First.Columns.ForEach(BindIdentifier);
                break;
            case TableOptionType.Distribution:
                BindIdentifier(a.Second.DistributionTarget);
                break;
            case TableOptionType.Partition:
                BindIdentifier(a.Third.Boundary);
                BindNodes(a.Third.Values);
                break;
            case TableOptionType.Location:
                break;
            default:
                throw new ArgumentOutOfRangeException();
        }
    }

    /// <summary>
    /// Follows the BindTableDefinition pattern for external tables: columns become items first,
    /// then each WITH option is bound. A null options list is skipped.
    /// </summary>
    private ContextInfo BindExternalTable(CreateExternalTableStatement a)
    {
        var context = DeclareObjectAndEnterScope(a.TableName, a, ContextType.Table);

        try
        {
            foreach (var item in a.Columns)
            {
                BindExternalColumn(context, item);
            }

            var options = a.Options;

            if (options is not null)
            {
                foreach (var option in options.Items)
                {
                    BindExternalTableOption(option);
                }
            }

            return context;
        }
        finally
        {
            PopScope();
        }
    }

    /// <summary>
    /// DataSource resolves its name as an ExternalDataSource constant and FileFormat as a
    /// SystemConstant. Reject options bind both value nodes, and Location binds nothing.
    /// </summary>
    private void BindExternalTableOption(ExternalTableStatement a)
    {
        switch (a.GetOption())
        {
            case ExternalTableOptionType.DataSource:
                ResolveNameAs(a.Location, ResolvedKind.ExternalDataSource, ContextType.Constant);
                break;
            case ExternalTableOptionType.FileFormat:
                ResolveNameAs(a.FileFormat, ResolvedKind.SystemConstant, ContextType.Constant);
                break;
            case ExternalTableOptionType.RejectOption:
                a.Options.ForEach(BindRejectOption);
                break;
            case ExternalTableOptionType.Location:
                break;
            default:
                throw new ArgumentOutOfRangeException();
        }
    }

    private void BindRejectOption(RejectClause a)
    {
        BindNode(a.Primary);
        BindNode(a.Secondary);
    }

    /// <summary>
    /// Reuses a table already found by name. When none exists, it declares the table in the parent
    /// scope as TemporaryTable or Table and adds its column definitions as items. An existing table
    /// that is not temporary is declared again in the current scope; an existing temporary table is
    /// not.
    /// </summary>
    private void BindCreateTable(CreateTableStatement6 a)
    {
        var context = FindObjectByName(a.TableName);

        if (context is null)
        {
            // When there is no parent scope, context stays null. BindColumnDefinition accepts a
            // null owner, and the method stops at the null check below, after any select binding.
            context = Scope.Parent?.Declare(a.TableName, a.IsTemporary() ? ContextType.TemporaryTable : ContextType.Table, a);
            var definitions = a.TableItems.Where(kw => kw.GetItemType() == TableItemType.ColumnDefinition);

            foreach (var definition in definitions)
            {
                BindColumnDefinition(context, definition.DefaultValue);
            }
        }
        else if (context.Type != ContextType.TemporaryTable)
        {
            Scope.Declare(context);
        }

        // For CREATE TABLE AS SELECT, each select-list assignment adds a TableColumn item. A plain
        // name reference such as c.id contributes its ObjectIdentifier; any other value
        // contributes the assignment Target, so x = 1 adds an item named x.
        if (a.GetCreateTableType() == CreateTableType.Select)
        {
            BindSelectStatement(a.CollationOption);
            // Because of the null-conditional chain, a statement without a simple query body adds
            // no select columns.
            var list = a.CollationOption?.SelectClause?.Body?.Query?.SelectClause.Nodes;

            if (list is { Count: > 0 })
            {
                foreach (var column in list)
                {
                    // dynamic lets the two branches of the conditional have different static
                    // types. Both must expose Name and TextRange at run time.
                    dynamic name = column.Value is FullyQualifiedNameNode t ? t.ObjectIdentifier : column.Target;

                    if (name is not null)
                    {
                        var id = new ContextInfo(
                            new SimpleName(name.Name, name.TextRange),
                            ResolvedKind.Internal,
                            ContextType.TableColumn,
                            null);

                        context?.AddItem(id);
                    }
                }
            }
        }

        if (context is null)
        {
            return;
        }

        // The column definitions are collected once. Each is bound, and their ColumnInfo values
        // then form the lookup set for every table constraint.
        var definitionColumns = a.TableItems
            .Where(x => x.GetItemType() == TableItemType.ColumnDefinition).Select(x => x.DefaultValue).ToArray();

        foreach (var column in definitionColumns)
        {
            BindCreateTable(column);
        }

        // Options are bound after the columns, and constraints are bound last.
        BindTableOptions(a.WithClause);

        var definitionContexts = a.TableItems.Where(nr => nr.GetItemType() == TableItemType.Constraint).Select(x => x.Options).OfType<FlaggedNode2>()
            .ToArray();

        foreach (var definitionContext in definitionContexts)
        {
            BindTableConstraint(definitionColumns.Select(p => p.Name.Info).ToArray(), definitionContext);
        }
    }

    private void BindTableOptions(ListNode2 a)
    {
        if(a is null)
        {
            return;
        }

        foreach (var option in a.Items)
        {
            BindTableOption(option);
        }
    }

    /// <summary>
    /// A named constraint is declared in the current scope. For PRIMARY KEY and UNIQUE, each key
    /// column is matched by Name against the supplied column contexts, and the first match gets a
    /// TableColumn reference. Unmatched names are skipped silently, and Check and ForeignKey bind
    /// no columns.
    /// </summary>
    private void BindTableConstraint(ContextInfo[] a, FlaggedNode2 b)
    {
        if (b.Expression is not null)
        {
            Scope.Declare(b.Expression.ObjectIdentifier, ContextType.Constraint);
        }

        switch (b.GetConstraintType())
        {
            case TableConstraintType.Check:
                break;
            case TableConstraintType.ForeignKey:
                break;
            case TableConstraintType.PrimaryKey:
            case TableConstraintType.UniqueKey:
                foreach (var name in b.Columns)
                {
                    var first = a.Where(p => MatchesName(p, name.Constraint)).FirstOrDefault();

                    if (first is null)
                    {
                        continue;
                    }

                    DefineReference((INameNode)name.Constraint, ContextType.TableColumn, b, first);
                }


                break;
            default:
                throw new ArgumentOutOfRangeException();
        }
    }

    #endregion Table Statement

    #region View Statement

    /// <summary>
    /// Restores the view's stored scope, binds its SELECT and links the view's items to the
    /// select-list targets by position. It stops when the view is not found, when neither Query nor
    /// Inner4.Query is present, or when the counts differ: a view with 3 items over a 2-column
    /// select gets no links.
    /// </summary>
    private void BindViewColumns(CreateViewStatement3 a)
    {
        Scope = a.Scope;

        var context = FindObjectByName(a.Name);

        if (context is null)
        {
            return;
        }

        BindSelectStatement(a.Select);

        QueryExpression2 o = a.Select.SelectClause.Body;
        AssignmentNode2[] columns = null;

        if (o.Query != null)
        {
            columns = o.Query.SelectClause.Nodes.ToArray();
        }
        else if (o.Inner4.Query != null)
            columns = o.Inner4.Query.SelectClause.Nodes.ToArray();

        if (columns == null)
        {
            return;
        }

        if (context.Items.Count != columns.Length)
        {
            return;
        }

        var i = 0;

        foreach (var child in context.Items)
        {
            var parent = columns[i];

            // Item i is linked to the EndReference of target i only when that target exists and
            // IsResolved is true; every other item stays unlinked.
            if (parent.Target != null && parent.Target.IsResolved)
            {
                child.MakeReferenceTo(parent.Target.Info.EndReference);
            }

            ++i;
        }
    }

    /// <summary>
    /// Applies the same positional linking as BindViewColumns to table-as-select statements, using
    /// ViewName and ViewColumns.
    /// </summary>
    private void BindTableAsSelectColumns(CreateViewStatement a)
    {
        Scope = a.Scope;

        var context = FindObjectByName(a.ViewName);

        if (context is null)
        {
            return;
        }

        BindSelectStatement(a.ViewColumns);

        QueryExpression2 o = a.ViewColumns.SelectClause.Body;
        AssignmentNode2[] columns = null;

        if (o.Query != null)
        {
            columns = o.Query.SelectClause.Nodes.ToArray();
        }
        else if (o.Inner4.Query != null)
            columns = o.Inner4.Query.SelectClause.Nodes.ToArray();

        if (columns == null)
        {
            return;
        }

        if (context.Items.Count != columns.Length)
        {
            return;
        }

        var i = 0;

        foreach (var child in context.Items)
        {
            var parent = columns[i];

            if (parent.Target != null && parent.Target.IsResolved)
            {
                child.MakeReferenceTo(parent.Target.Info.EndReference);
            }

            ++i;
        }
    }

    /// <summary>
    /// Declares the view and fills its items from the select's collected contexts. A context that
    /// has items contributes all of them, a context with no parent is added directly, and a context
    /// with a parent is wrapped in a new ViewColumn reference pointing to it.
    /// </summary>
    private void BindViewDefinition(CreateViewStatement3 a)
    {
        var context = DeclareObjectAndEnterScope(a.Name, a, ContextType.View);

        try
        {
            var contexts = CollectSelectContexts(a.Select.SelectClause);

            foreach (var c in contexts)
            {
                if (c.Items.Count != 0)
                {
                    context.AddItems(c.Items);
                }
                else if (c.Parent == null)
                {
                    context.AddItem(c);
                }
                else
                {
                    var internalReference =
                        new ContextInfo(c.Name, ResolvedKind.Reference, ContextType.ViewColumn, null);

                    internalReference.MakeReferenceTo(c);
                    context.AddItem(internalReference);
                }
            }
        }
        finally
        {
            PopScope();
        }
    }

    /// <summary>
    /// Collects the select contexts the same way as BindViewDefinition. For hash-distributed
    /// statements, a ViewColumn reference is also made to each collected context whose Name matches
    /// a distribution column.
    /// </summary>
    private void BindTableAsSelect(CreateViewStatement a)
    {
        var context = DeclareObjectAndEnterScope(a.ViewName, a, ContextType.View);

        try
        {
            var contexts = CollectSelectContexts(a.ViewColumns.SelectClause);

            for (var i = 0; i < contexts.Length; ++i)
            {
                var info = contexts[i];
                if (info.Items.Count != 0)
                {
                    context.AddItems(info.Items);
                }
                else if (info.Parent == null)
                {
                    context.AddItem(info);
                }
                else
                {
                    var columnReference = new ContextInfo(info.Name, ResolvedKind.Reference,
                        ContextType.ViewColumn, null);
                    columnReference.MakeReferenceTo(info);
                    context.AddItem(columnReference);
                }

                // For any distribution other than Hash, distribution-column matching is skipped
                // for every context.
                if (a.Query.GetDistributionType() != DistributionType.Hash)
                {
                    continue;
                }

                var column = a.Query.Columns.FirstOrDefault(qc => MatchesName(info, qc));

                if (column == null)
                {
                    continue;
                }

                var distinctColumn = new ContextInfo(column, ResolvedKind.Reference, ContextType.ViewColumn, null);
                distinctColumn.MakeReferenceTo(info);
            }
        }
        finally
        {
            PopScope();
        }
    }

    #endregion View Statement

    #region Alter Table Statement

    /// <summary>
    /// Resolves the altered table and stops if it is unresolved. Otherwise it declares the table in
    /// the current scope so that later names can resolve against it. ADD binds each item and
    /// SetSystemVersioning binds each period storage item. The other listed kinds bind nothing, and
    /// unlisted kinds throw.
    /// </summary>
    private void BindAlterTable(AlterTableStatement3 a)
    {
        var context = ResolveObjectReference2(a.TableName, a);

        if (context is null)
        {
            return;
        }

        Scope.Declare(context);

        switch (a.GetAlterType())
        {
            case AlterTableType.Add:
                foreach (var definition in a.ConstraintItems)
                {
                    BindAlterTableItem(definition, context);
                }

                break;
            case AlterTableType.AlterColumn:
            case AlterTableType.Constraint:
            case AlterTableType.DisableChangeTracking:
            case AlterTableType.DisableFileTableNamespace:
            case AlterTableType.DisableTrigger:
            case AlterTableType.Drop:
            case AlterTableType.EnableChangeTracking:
            case AlterTableType.EnableFileTableNamespace:
            case AlterTableType.EnableTrigger:
            case AlterTableType.RebuildPartition:
            case AlterTableType.SetDataDeletion:
            case AlterTableType.SetFileStreamOn:
            case AlterTableType.SetFileTableDirectory:
            case AlterTableType.SetLockEscalation:
            case AlterTableType.SetRemoteDataArchive:
            case AlterTableType.SwitchPartition:
                break;
            case AlterTableType.SetSystemVersioning:
                a.StorageItems.ForEach(BindSystemVersioning);
                break;
            default:
                throw new ArgumentOutOfRangeException();
        }
    }

    /// <summary>
    /// Entries without a Start are skipped. The resolved context is not kept, so only the
    /// resolution itself has an effect.
    /// </summary>
    private void BindSystemVersioning(PeriodDefinition a)
    {
        if (a.Start == null)
        {
            return;
        }

        ResolveObjectReference2(a.Start, a);
    }

    /// <summary>
    /// Only Constraint and PeriodForSystemTime items bind anything. A named constraint is declared
    /// as a Key. FOREIGN KEY binds its local columns against table b and its referenced columns
    /// against the referenced table, skipping the latter when that table is unresolved. PRIMARY KEY
    /// and UNIQUE bind their index-option columns against b.
    /// </summary>
    private void BindAlterTableItem(ConstraintNode2 a, ContextInfo b)
    {
        switch (a.GetTableItemType())
        {
            case TableItemType.AlterColumn:
                break;
            case TableItemType.ColumnDefinition:
                break;
            case TableItemType.ColumnSet:
                break;
            case TableItemType.Computed:
                break;
            case TableItemType.Constraint:
                var constraint = a.Definition;

                if (constraint.ColumnRef is not null)
                {
                    Scope.Declare(constraint.ColumnRef, ContextType.Key);
                }

                switch (constraint.GetConstraintType())
                {
                    case AlterTableConstraintType.Check:
                        break;
                    case AlterTableConstraintType.Connection:
                        break;
                    case AlterTableConstraintType.Default:
                        break;
                    case AlterTableConstraintType.ForeignKey:
                        foreach (var name in constraint.ColumnList)
                        {
                            BindColumnReference(name, b);
                        }

                        var info = ResolveObjectReference2(constraint.ReferencedTable, a);

                        if (info is not null)
                        {
                            foreach (var name in constraint.ReferencedColumns)
                            {
                                BindColumnReference(name, info);
                            }
                        }

                        break;
                    case AlterTableConstraintType.PrimaryKey:
                    case AlterTableConstraintType.Unique:
                        foreach (var definition in constraint.IndexOptions)
                        {
                            BindColumnReference(definition.Constraint, b);
                        }

                        break;
                    default:
                        throw new ArgumentOutOfRangeException();
                }

                break;
            case TableItemType.Index:
                break;
            case TableItemType.PeriodForSystemTime:
                BindPeriodColumns(a.Extra, b);
                break;
            default:
                throw new ArgumentOutOfRangeException();
        }
    }

    /// <summary>
    /// Binds the period's start and end columns against the table, each only when it is present.
    /// </summary>
    private void BindPeriodColumns(PairNode10 a, ContextInfo b)
    {
        var startReference = a.Left;

        if (startReference is not null)
        {
            BindColumnReference(startReference, b);
        }

        var endReference = a.Right;

        if (endReference is not null)
        {
            BindColumnReference(endReference, b);
        }
    }

    /// <summary>
    /// Creates a Reference context for the column and links it to the owner's item with the same
    /// last name part. When the owner has no such item, the new context stays unlinked and nothing
    /// is logged here.
    /// </summary>
    private void BindColumnReference(INameNode columnName, ContextInfo owner, ContextType type = ContextType.TableColumn)
    {
        var reference = new ContextInfo(columnName, ResolvedKind.Reference, type);

        var parent = owner.FindItem(columnName.FullName2.Name);

        if (parent == null)
        {
            return;
        }

        reference.MakeReferenceTo(parent);
    }

    /// <summary>
    /// Declares a named index, then links either key columns (row-store kinds) or include columns
    /// (columnstore kinds) by Name against the supplied column contexts. Unmatched names are
    /// skipped, and unknown index kinds throw.
    /// </summary>
    private void BindIndexDefinition(ContextInfo[] a, TableIndexDefinition b)
    {
        if (b.IdentifierName != null)
        {
            Scope.Declare(b.IdentifierName.ObjectIdentifier, ContextType.Index);
        }

        switch (b.GetIndexType())
        {
            case IndexType.Clustered:
            case IndexType.NonClustered:
            case IndexType.Spatial:
            case IndexType.Standard:
            case IndexType.Unique:
            case IndexType.Xml:
                foreach (var name in b.KeyColumns)
                {
                    var first = a.Where(p => MatchesName(p, name.Constraint)).FirstOrDefault();

                    if (first is null)
                    {
                        continue;
                    }

                    DefineReference((INameNode)name.Constraint, ContextType.TableColumn, b, first);
                }

                break;
            case IndexType.ClusteredColumnstore:
            case IndexType.Columnstore:
            case IndexType.NonClusteredColumnstore:
                foreach (var name in b.IncludeColumns)
                {
                    var first = a.Where(p => MatchesName(p, name)).FirstOrDefault();

                    if (first is null)
                    {
                        continue;
                    }

                    DefineReference((INameNode)name, ContextType.TableColumn, b, first);
                }

                break;
            default:
                throw new ArgumentOutOfRangeException();
        }
    }

    #endregion Alter Table Statement

    #region Support Methods

    /// <summary>
    /// Adds a TableColumn item to the owner when there is one, binds the data type and, when
    /// present, registers ComputedExpression as a Collation context. The column context is returned
    /// even when the owner is null.
    /// </summary>
    private ContextInfo BindColumnDefinition(ContextInfo a, ColumnDefinitionNode2 b)
    {
        var context = new ContextInfo(b.Name, ResolvedKind.Internal, ContextType.TableColumn, b);
        a?.AddItem(context);
        BindNoOp(b.DataType);
        b.ComputedExpression?.RegisterContext(ResolvedKind.Collation, ContextType.Collation);

        // For sparse columns, MaskFunction and SequenceName are both registered as built-in
        // constants.
        if (b.GetIsSparse())
        {
            b.MaskFunction.RegisterContext(ResolvedKind.BuiltInConstant, ContextType.Constant);
            b.SequenceName.RegisterContext(ResolvedKind.BuiltInConstant, ContextType.Constant);
        }

        return context;
    }

    /// <summary>
    /// The external-table version of column binding: Column names the item, DefaultValue is bound,
    /// and Extra, when present, is registered as a Collation context.
    /// </summary>
    private ContextInfo BindExternalColumn(ContextInfo a, ColumnDefinitionNode7 b)
    {
        var context = new ContextInfo(b.Column, ResolvedKind.Internal, ContextType.TableColumn, b);
        a?.AddItem(context);
        BindNoOp(b.DefaultValue);
        b.Extra?.RegisterContext(ResolvedKind.Collation, ContextType.Collation);

        return context;
    }

    #endregion Support Methods
}
