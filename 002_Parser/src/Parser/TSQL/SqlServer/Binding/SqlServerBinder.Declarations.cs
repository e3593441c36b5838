/*
 * Binds SQL Server CREATE FUNCTION, CREATE TYPE, CREATE TABLE, external table, view, INSERT and
 * SET statements to the objects and columns their names denote. Declarations run in two passes:
 * the Declare methods, BindRoutineDeclaration and BindUserTypeDeclaration register an object with
 * its columns in a fresh scope that a finally block pops. Later, the body binders,
 * BindTableDeclaration, BindTableTypeBody and BindInsertValuesSource enter the scope saved on the
 * node, look the object up again by name and bind defaults, constraints, indexes and options
 * against those columns. Target names resolve through ResolveTargetReference, which tries the
 * current scope, then scoped infos, then the object catalogue. The Scope property is the state all
 * methods share: most pop or restore it before returning, while the body binders leave it set to
 * the node's scope.
 */
using System;
using System.Linq;
using Parser.Base;
using Parser.Base.Binding;
using Parser.Base.Interfaces;
using Parser.Base.Interfaces.Ast;
using Parser.TSQL.Base;
using Parser.TSQL.Base.Ast;
using Util.Extensions;

namespace Parser.TSQL.SqlServer.Binding;

public partial class SqlServerBinder : BaseBinder
{
    /// <summary>
    /// Looks a target name up in three places in order: the current Scope via Scope.Find, then
    /// FindScopedInfo on FullName2, then the object catalogue via FindObject. A Scope.Find hit is
    /// always recorded as a Table reference, whatever its type. If FindScopedInfo finds anything,
    /// FindObject is never tried. A scoped entry that is neither a table nor a table-returning
    /// function variable therefore shadows a catalogue object and yields null. Null is returned
    /// when nothing usable is found.
    /// </summary>
    private ContextInfo ResolveTargetReference(FullyQualifiedNameNode name, AstNode node)
    {
        ContextInfo info = Scope?.Find(name);
        if (info != null)
        {
            DefineReference(name, ContextType.Table, node, info);
            return info;
        }
        info = FindScopedInfo(name.FullName2);
        if (info == null)
        {
            info = FindObject(name.FullName2);
            // Only tables and views from the catalogue count as targets; a procedure or function
            // with the same name gives null.
            if (info != null && info.Type is ContextType.Table or ContextType.View)
            {
                DefineReference(name, info.Type, node, info);
                return info;
            }
        }
        else
        {
            switch (info.Type)
            {
                case ContextType.Table:
                    DefineReference(name, ContextType.Table, node, info);
                    return info;

                // A function's return variable is a target only when the enclosing CREATE FUNCTION
                // has a return type whose data type is Table; it is then recorded as a
                // TableVariable reference.
                case ContextType.FunctionReturnVariable
                    when info.Construct is CreateFunctionStatement
                    {
                        ReturnType: { } returnType
                    }
                    && returnType.GetDataType() == DataType.Table:
                    DefineReference(name, ContextType.TableVariable, node, info);
                    return info;
            }
        }

        return null;
    }

    private ContextInfo ResolveProcedureReference(FullyQualifiedNameNode name, AstNode node)
    {
        return ResolveObjectReference(name, ContextType.View, node, false);
    }

    private ContextInfo ResolveFunctionReference(FullyQualifiedNameNode name, AstNode node)
    {
        return ResolveObjectReference(name, ContextType.Procedure, node, false);
    }

    private ContextInfo ResolveTriggerReference(FullyQualifiedNameNode name, AstNode node)
    {
        return ResolveObjectReference(name, ContextType.Function, node, false);
    }

    private ContextInfo ResolveSynonymReference(FullyQualifiedNameNode name, AstNode node)
    {
        return ResolveObjectReference(name, ContextType.Trigger, node, false);
    }

    private ContextInfo ResolveSequenceReference(FullyQualifiedNameNode name, AstNode node)
    {
        return ResolveObjectReference(name, ContextType.Synonym, node, false);
    }

    private ContextInfo ResolveIndexReference(FullyQualifiedNameNode name, AstNode node)
    {
        return ResolveObjectReference(name, ContextType.Index, node, false);
    }

    /// <summary>
    /// Searches only the object catalogue by FullName2 and skips every scope lookup, so names
    /// declared only in a scope are not found here.
    /// </summary>
    private ContextInfo FindObjectByName(FullyQualifiedNameNode name)
    {
        return FindObject(name.FullName2);
    }

    /// <summary>
    /// Binds only INSERT statements whose target is an object; rowset-function and invalid targets
    /// return with nothing bound, and any other target kind throws.
    /// </summary>
    private void BindInsertStatement(InsertStatement insert)
    {
        switch (insert.GetInsertTargetType())
        {
            default:
                throw new ArgumentOutOfRangeException();

            case InsertTargetType.Invalid:
            case InsertTargetType.Object:
            case InsertTargetType.RowsetFunction:
            {
                // Invalid and RowsetFunction share this case but leave here before anything is
                // bound.
                if (insert.GetInsertTargetType() != InsertTargetType.Object)
                {
                    return;
                }

                BindCteList(insert.Target);
                // The target is resolved before the column list so that the listed columns can be
                // checked against its items.
                ContextInfo objectInfo = ResolveTargetReference(insert.TableName, insert);
                BindTopClause(insert.Source);
                BindWithClause(insert.Top);
                BindExecute(insert.Where);
                insert.Values.ForEach(BindOutputItem);

                // When the target can't be resolved, the column list is never checked, so an
                // unknown table produces no unknown-column entries.
                if (objectInfo == null)
                {
                    return;
                }

                // Each listed column is matched by the last part of its name against the target's
                // items; e.g. a column list (a, zz) on a table holding a and b links a and logs zz
                // as an unknown column.
                foreach (FullyQualifiedNameNode column in insert.Columns)
                {
                    ContextInfo info = objectInfo.FindItem(column.FullName2.Name);
                    if (info != null)
                    {
                        DefineReference(column, ContextType.Column, insert, info);
                    }
                    else
                    {
                        LogUnknown(column.FullName2, column, InvalidReferenceType.Column);
                    }
                }

                BindSelectColumns(insert.Select, objectInfo);
                return;
            }
        }
    }

    /// <summary>
    /// Binds a select-style list against an optional target: resolves the lead name, binds the tail
    /// table and its columns, declares a scope entry holding the target's columns, then binds each
    /// first-list item as a column alias. A null list binds nothing.
    /// </summary>
    private void BindSelectColumns(MultiListNode list, ContextInfo target)
    {
        if (list == null)
        {
            return;
        }

        ResolveSimpleName(list.Lead);
        BindTableAlias(list);
        // The ORDER-BY-SCOPE entry is declared in the current Scope as a Cte, so later lookups in
        // this scope can reach the target's columns through it; with a null target it is declared
        // with no items.
        ContextInfo scopeInfo = Scope.Declare("ORDER-BY-SCOPE", ContextType.Cte);
        if (target != null)
        {
            scopeInfo.AddItems(target.Items);
        }

        foreach (AssignmentNode2 item in list.FirstItems)
        {
            BindAliasedColumn(item, ContextType.ColumnAlias);
        }
    }

    /// <summary>
    /// Binds the list's tail as a table and each unresolved column of the second list against it;
    /// returns at once when there is no tail.
    /// </summary>
    private void BindTableAlias(MultiListNode list)
    {
        if (list.Tail == null)
        {
            return;
        }

        ContextInfo tableInfo = ResolveTargetReference(list.Tail, list);
        // When no target is found and the name is still unresolved, a Table context with
        // ResolvedKind.Resolved is constructed for it instead of logging it as unknown.
        if (tableInfo == null && !list.Tail.IsResolved)
        {
            new ContextInfo(list.Tail, ResolvedKind.Resolved, ContextType.Table);
        }

        foreach (SimpleName column in list.SecondItems)
        {
            // Columns that are already resolved are left alone. Others link to the table's
            // matching item, or get a Column context of their own when the table or the item is
            // missing, so this loop never logs unknown columns.
            if (!column.IsResolved)
            {
                ContextInfo info = tableInfo?.FindItem(column.Name);
                if (info != null)
                {
                    DefineReference(column, ContextType.Column, list, info);
                }
                else
                {
                    new ContextInfo(column, ResolvedKind.Resolved, ContextType.Column);
                }
            }
        }
    }

    private void BindTopClause(ToggleOptionNode option)
    {
        if (option == null)
        {
            return;
        }

        BindNode(option.Condition);
    }

    private void BindOutputItem(OwnedEntriesNode item)
    {
        BindAllNodes(item.Entries);
    }

    /// <summary>
    /// Binds the part of a SET statement that its kind carries; a null statement is ignored and a
    /// kind not listed here throws.
    /// </summary>
    private void BindSetStatement(SetStatement statement)
    {
        if (statement == null)
        {
            return;
        }

        switch (statement.GetSetKind())
        {
            default:
                throw new ArgumentOutOfRangeException();

            case SetType.ContextInfo:
                BindNode(statement.ArithAbortOption);
                return;

            case SetType.DateFirst:
                BindNode(statement.QuotedIdentifierOption);
                return;

            case SetType.DeadlockPriority:
                BindNode(statement.ConcatNullOption);
                return;

            case SetType.FipsFlagger:
                BindNode(statement.StatisticsOption);
                return;

            case SetType.IdentityInsert:
                ResolveColumn(statement.Body);
                return;

            case SetType.Language:
                BindNode(statement.RowcountOption);
                return;

            // Each local-variable form resolves its name node before binding the rest of the
            // statement.
            case SetType.LocalVarMutatorMethod:
                ResolveSimpleName(statement.Literal);
                BindAllNodes(statement.Options);
                return;

            case SetType.LocalVarOperation:
                ResolveSimpleName(statement.LanguageLiteral);
                BindStatementBlock(statement.FirstOperand);
                BindNode(statement.AnsiNullsOption);
                return;

            case SetType.LocalVarPropertyAssignment:
                ResolveSimpleName(statement.LanguageLiteral);
                BindNode(statement.AnsiNullsOption);
                return;

            case SetType.LockTimeout:
                BindNode(statement.NoCountOption);
                return;

            case SetType.QueryGovernorCostLimit:
                BindNode(statement.ShowplanOption);
                return;

            case SetType.RowCount:
                BindNode(statement.FormatOnlyOption);
                return;

            case SetType.TextSize:
                BindNode(statement.LockTimeoutOption);
                return;

            // These kinds carry nothing that needs binding, so they return without touching the
            // scope.
            case SetType.DateFormat:
            case SetType.OnOffItems:
            case SetType.StatisticsIo:
            case SetType.StatisticsProfile:
            case SetType.StatisticsTime:
            case SetType.StatisticsXml:
            case SetType.TransactionIsolationLevel:
                return;
        }
    }

    /// <summary>
    /// First pass over CREATE FUNCTION: declares the function and enters its scope, declares
    /// parameters and the return variable, resolves the return type and works out the result
    /// columns. The finally block pops the scope on every path, the early return included.
    /// </summary>
    private void BindRoutineDeclaration(CreateFunctionStatement function)
    {
        ContextInfo functionInfo = DeclareObjectAndEnterScope(function.FunctionName, function, ContextType.Function);

        try
        {
            foreach (OptionFlagsNode parameter in function.Parameters)
            {
                ContextInfo info = DeclareRoutineParameter(parameter);
                functionInfo.AddParameter(info);
            }

            SimpleName returnVariable = function.ExecuteAs;
            if (returnVariable != null)
            {
                // Declaring the return variable in the function scope lets ResolveTargetReference
                // later accept it as a TableVariable target.
                Scope.Declare(returnVariable, ContextType.FunctionReturnVariable);
            }

            DataTypeSpecifier returnType = (DataTypeSpecifier)function.ReturnType;
            ResolveDataType(returnType);
            if (returnType.GetDataType() == DataType.Table)
            {
                // For a table return type, each column definition is bound into the return
                // variable's context.
                foreach (ColumnDefinitionNode4 column in returnType.Arguments.Where(item =>
                             item.GetItemType() == TableItemType.ColumnDefinition))
                {
                    BindColumnDefinition(returnVariable?.Info, column.DefaultValue);
                }

                // With no column definitions, the result columns are derived from the function's
                // SELECT clause instead.
                if (returnType.Arguments.Count == 0)
                {
                    if (function.Declaration?.SelectClause != null)
                    {
                        foreach (ContextInfo context in GetContextsFromQueryStatement(function.Declaration.SelectClause))
                        {
                            // Each select context falls into one of three cases. A context with
                            // items contributes all of them, and a parentless context is added as
                            // is. A context owned by a parent is wrapped in a DerivedColumn that
                            // references it.
                            if (context.Items.Count != 0)
                            {
                                functionInfo.AddItems(context.Items);
                            }
                            else
                            {
                                if (context.Parent == null)
                                {
                                    functionInfo.AddItem(context);
                                }
                                else
                                {
                                    ContextInfo column =
                                        new ContextInfo(context.Name, ResolvedKind.Resolved, ContextType.DerivedColumn);
                                    column.MakeReferenceTo(context);
                                    functionInfo.AddItem(column);
                                }
                            }
                        }
                    }
                }

                // The return variable's columns are copied onto the function name's context, so
                // column lookups on the function's name find them.
                if (returnVariable != null)
                {
                    function.FunctionName.Info.AddItems(returnVariable.Info.Items);
                    return;
                }
            }
        }
        finally
        {
            PopScope();
        }
    }

    /// <summary>
    /// Second pass over a function body: sets Scope to the scope saved on the node and binds
    /// according to the body form. Scope stays set to the function's scope on return.
    /// </summary>
    private void BindFunctionBody(CreateFunctionStatement function)
    {
        Scope = function.Scope;
        switch (function.GetFunctionType())
        {
            case FunctionType.BeginAtomic:
                BindStatementBodies(function.ReturnTable.Statements);
                return;

            case FunctionType.Block:
            {
                BindBatchBody(function.FunctionOptions);
                OwnedList<Statement> statements = function.FunctionOptions.Statements;
                // Only a block body made of exactly one SELECT supplies result columns; with two
                // statements, e.g. a DECLARE followed by a SELECT, nothing is added.
                if (statements is { Count: 1 } && statements[0] is SelectStatement selectStatement)
                {
                    ContextInfo[] items = GetContextsFromQueryStatement(selectStatement.SelectClause);
                    function.FunctionName.Info.AddItems(items);
                }

                return;
            }

            // EXTERNAL NAME bodies have no SQL to bind; their three name parts are registered as
            // CLR assembly, class and method contexts.
            case FunctionType.ExternalName:
            {
                function.SetOptions.RegisterContext(ResolvedKind.ExternalAssembly, ContextType.ClrAssembly);
                function.WithOptions.RegisterContext(ResolvedKind.ExternalClass, ContextType.ClrClass);
                function.AsClause.RegisterContext(ResolvedKind.ExternalMethod, ContextType.ClrMethod);
                return;
            }

            case FunctionType.Select:
                BindWithClause(function.Declaration);
                return;

            default:
                throw new ArgumentOutOfRangeException();
        }
    }

    /// <summary>
    /// Same dispatch as BindFunctionBody for the other CREATE FUNCTION node shape; it reads the
    /// body, the external name parts and the result target from this node's own members.
    /// </summary>
    private void BindInlineFunctionBody(CreateFunctionStatement2 function)
    {
        Scope = function.Scope;
        switch (function.GetFunctionType())
        {
            case FunctionType.BeginAtomic:
                BindStatementBodies(function.Body.Statements);
                return;

            case FunctionType.Block:
            {
                BindBatchBody(function.BodyOptions);
                OwnedList<Statement> statements = function.BodyOptions.Statements;
                if (statements is { Count: 1 } && statements[0] is SelectStatement selectStatement)
                {
                    ContextInfo[] items = GetContextsFromQueryStatement(selectStatement.SelectClause);
                    function.ReturnType.Info.AddItems(items);
                }

                return;
            }

            case FunctionType.ExternalName:
            {
                function.Name.RegisterContext(ResolvedKind.ExternalAssembly, ContextType.ClrAssembly);
                function.Schema.RegisterContext(ResolvedKind.ExternalClass, ContextType.ClrClass);
                function.Options.RegisterContext(ResolvedKind.ExternalMethod, ContextType.ClrMethod);
                return;
            }

            case FunctionType.Select:
                BindWithClause(function.Scope2);
                return;

            default:
                throw new ArgumentOutOfRangeException();
        }
    }

    /// <summary>
    /// Declares a parameter in the current Scope, resolves its data type and binds its default
    /// value. For a user-defined type, the type's items are copied onto the parameter so that
    /// lookups through the parameter find them. If the type name has no Info after resolution, or
    /// there is no data type, nothing is copied.
    /// </summary>
    private ContextInfo DeclareRoutineParameter(OptionFlagsNode parameter)
    {
        ContextInfo parameterInfo = Scope.Declare(parameter.Target, ContextType.Parameter, parameter);
        DataTypeSpecifier dataType = (DataTypeSpecifier)parameter.Source;
        ResolveDataType(dataType);
        BindNode(parameter.Value);
        if (dataType != null && dataType.GetDataType() == DataType.UserDefined)
        {
            FullyQualifiedNameNode typeName = dataType.TypeName;
            if (typeName?.Info != null)
            {
                parameterInfo.AddItems(dataType.TypeName.Info.Items);
            }
        }

        return parameterInfo;
    }

    /// <summary>
    /// Declares a CREATE TYPE object as a TypeContextInfo that carries its kind and, when a base
    /// type is given, its OmniType. It then binds the columns inside the type's scope, which the
    /// finally block always pops.
    /// </summary>
    private void BindUserTypeDeclaration(CreateTypeNode typeNode)
    {
        Parser.Omni.TypeType typeKind = typeNode.GetTypeKind() == TypeType.Table
            ? Parser.Omni.TypeType.Table
            : Parser.Omni.TypeType.BaseTypeDerivation;

        DataTypeSpecifier dimensions = typeNode.Parameters;
        // Without a Parameters node, omniType stays null.
        OmniType? omniType = dimensions != null
            ? AstConverter.ToOmniType(dimensions.GetDataType())
            : null;

        TypeContextInfo typeInfo = DeclareObjectAndEnterScope<TypeContextInfo>(typeNode.Name, typeNode,
            (qualifiedName, kind, node) => new TypeContextInfo(new Meta.FullyQualifiedName(qualifiedName), kind, typeKind, dataType: omniType, construct: (AstNode)node));

        try
        {
            // A non-table type gets columns only when its base data type is itself Table;
            // otherwise the scope is popped and the type holds no items.
            if (typeNode.GetTypeKind() != TypeType.Table)
            {
                if (typeNode.Parameters?.GetDataType() != DataType.Table)
                {
                    return;
                }

                foreach (ColumnDefinitionNode2 column in typeNode.Parameters.Arguments
                             .Where(static item => item.GetItemType() == TableItemType.ColumnDefinition)
                             .Select(static item => item.DefaultValue))
                {
                    // Each column is first bound into its own name's context, then a
                    // UserTypeColumn entry with that name is added to the type, and then the
                    // column's remaining items are bound.
                    ContextInfo columnInfo = new ContextInfo(BindColumnDefinition(column.Name.Info, column).Name,
                        ResolvedKind.UserTypeColumn, ContextType.UserTypeColumn);
                    typeNode.Name.Info.AddItem(columnInfo);
                    BindColumnDefinitionItems(column);
                }
            }
            else
            {
                // A table type binds each member column definition straight into the type's
                // context.
                foreach (ColumnDefinitionNode4 member in typeNode.Members.Where(static item =>
                             item.GetItemType() == TableItemType.ColumnDefinition))
                {
                    BindColumnDefinition(typeInfo, member.DefaultValue);
                }
            }
        }
        finally
        {
            PopScope();
        }
    }

    /// <summary>
    /// Second pass over a table type: sets Scope to the node's scope, looks the type up again in
    /// the catalogue and binds column items, indexes and constraints against the declared columns.
    /// PopScope in finally runs even when the lookup fails and the method returns early.
    /// </summary>
    private void BindTableTypeBody(CreateTypeNode typeNode)
    {
        try
        {
            Scope = typeNode.Scope;
            ContextInfo info = FindObjectByName(typeNode.Name);
            if (info == null)
            {
                return;
            }

            // Declaring the found type in its own scope makes its columns reachable by name while
            // indexes and constraints are bound.
            Scope.Declare(info);
            // The column definitions are collected once, so the index and constraint loops both
            // work from the same column contexts.
            ColumnDefinitionNode2[] columns = typeNode.Members.Where(item =>
                    item.GetItemType() == TableItemType.ColumnDefinition)
                .Select(static item => item.DefaultValue)
                .ToArray();

            foreach (ColumnDefinitionNode2 column in columns)
            {
                BindColumnDefinitionItems(column);
            }

            foreach (TableIndexDefinition index in typeNode.Members
                         .Where(static item => item.GetItemType() == TableItemType.Index).Select(static item =>
                             item.Name))
            {
                BindIndex(columns.Select(static column => column.Name.Info).ToArray(), index);
            }

            foreach (OptionedNode constraint in typeNode.Members.Where(static item =>
                         item.GetItemType() == TableItemType.Constraint).Select(static item =>
                         item.Options))
            {
                BindTableConstraint(columns.Select(static column => column.Name.Info).ToArray(), constraint);
            }
        }
        finally
        {
            PopScope();
        }
    }

    /// <summary>
    /// First pass over CREATE TABLE: declares the table, binds every column definition into it and
    /// adds named column sets as declared columns. It then pops the scope in finally and returns
    /// the table context.
    /// </summary>
    private ContextInfo DeclareTableObject(CreateTableStatement7 table)
    {
        ContextInfo tableInfo = DeclareObjectAndEnterScope(table.TableName, table, ContextType.Table);

        try
        {
            foreach (ColumnDefinitionNode4 column in table.TableItems.Where(static item =>
                         item.GetItemType() == TableItemType.ColumnDefinition))
            {
                BindColumnDefinition(tableInfo, column.DefaultValue);
            }

            foreach (ColumnDefinitionNode4 columnSet in table.TableItems.Where(static item =>
                         item.GetItemType() == TableItemType.ColumnSet))
            {
                // A column set without a name is skipped and adds no column.
                SimpleName columnSetName = columnSet.NameNode?.Inner;
                if (columnSetName != null)
                {
                    tableInfo.AddItem(new ContextInfo(columnSetName, ResolvedKind.Declared, ContextType.Column, columnSetName));
                }
            }

            return tableInfo;
        }
        finally
        {
            PopScope();
        }
    }

    /// <summary>
    /// Second pass over CREATE TABLE. Unlike the PopScope methods, it saves the current Scope and
    /// restores it in finally, so the caller's scope is unchanged even when an exception is thrown.
    /// When table.Scope is null, it works in the caller's scope.
    /// </summary>
    private void BindTableDeclaration(CreateTableStatement7 table)
    {
        Scope scope = Scope;

        try
        {
            Scope = table.Scope ?? scope;
            ContextInfo tableInfo = FindObjectByName(table.TableName);
            // A table missing from the catalogue is declared in the parent scope, as
            // TemporaryTable when IsTempTable says so and otherwise as Table, and its columns are
            // bound there. With no parent scope, tableInfo stays null and the method returns.
            if (tableInfo == null)
            {
                tableInfo = Scope.Parent?.Declare(table.TableName,
                    table.IsTempTable() ? ContextType.TemporaryTable : ContextType.Table, table);
                foreach (ColumnDefinitionNode4 column in table.TableItems.Where(static item =>
                             item.GetItemType() == TableItemType.ColumnDefinition))
                {
                    BindColumnDefinition(tableInfo, column.DefaultValue);
                }
            }
            else if (tableInfo is { Type: not ContextType.TemporaryTable })
            {
                Scope.Declare(tableInfo);
            }

            if (tableInfo == null)
            {
                return;
            }

            // The column definitions are collected once; their Info contexts feed the constraint
            // and index binding below.
            ColumnDefinitionNode2[] columnsInfo = table.TableItems
                .Where(static item => item.GetItemType() == TableItemType.ColumnDefinition)
                .Select(static item => item.DefaultValue)
                .ToArray();

            foreach (ColumnDefinitionNode2 column in columnsInfo)
            {
                BindColumnDefinitionItems(column);
            }

            foreach (OptionedNode constraint in table.TableItems.Where(static item =>
                         item.GetItemType() == TableItemType.Constraint).Select(static item =>
                         item.Options))
            {
                BindTableConstraint(columnsInfo.Select(static column => column.Name.Info).ToArray(), constraint);
            }

            foreach (PairNode10 period in table.TableItems.Where(static item =>
                         item.GetItemType() == TableItemType.PeriodForSystemTime).Select(static item =>
                         item.DefaultNode))
            {
                BindPeriodColumns(period, tableInfo);
            }

            // Both the index column lists and the index's SchemaName part are resolved against
            // these column contexts.
            ContextInfo[] columnContexts = columnsInfo.Select(static column => column.Name.Info).ToArray();
            foreach (TableIndexDefinition index in table.TableItems.Where(static item =>
                         item.GetItemType() == TableItemType.Index).Select(static item => item.Name))
            {
                BindIndex(columnContexts, index);
                // When present, names under index.SchemaName are first matched to the table's
                // columns and then bound as a node.
                if (index.SchemaName != null)
                {
                    ResolveChildNamesInList(index.SchemaName, columnContexts);
                    BindNode(index.SchemaName);
                }
            }

            if (table.Properties != null)
            {
                DeclareAliasPair(table.Properties);
            }

            if (table.Location != null)
            {
                DeclareContextAlias(table.Location);
            }

            // The partition part is declared as a FileGroup in the current scope.
            if (table.Partition != null)
            {
                Scope.Declare(table.Partition, ContextType.FileGroup);
            }

            foreach (TableOptionsNode4 option in table.TableOptions)
            {
                BindTableOption(option);
            }
        }
        finally
        {
            Scope = scope;
        }
    }

    /// <summary>
    /// Binds the start and end columns of a period as TableColumn references to the table; a null
    /// side is skipped.
    /// </summary>
    private void BindPeriodColumns(PairNode10 period, ContextInfo tableInfo)
    {
        SimpleName columnDefinition1 = period.Left;
        if (columnDefinition1 != null)
        {
            BindColumnReference(columnDefinition1, tableInfo, ContextType.TableColumn);
        }

        SimpleName columnDefinition2 = period.Right;
        if (columnDefinition2 == null)
        {
            return;
        }

        BindColumnReference(columnDefinition2, tableInfo, ContextType.TableColumn);
    }

    /// <summary>
    /// Declares Upper as a FileGroup and, when present, Lower as a PartitionColumn, both in the
    /// current scope.
    /// </summary>
    private void DeclareAliasPair(RangePairNode pair)
    {
        Scope.Declare(pair.Upper, ContextType.FileGroup);
        if (pair.Lower == null)
        {
            return;
        }

        Scope.Declare(pair.Lower, ContextType.PartitionColumn);
    }

    private void DeclareContextAlias(WrappedNode4 node)
    {
        Scope.Declare(node.Inner, ContextType.FileGroup);
    }

    /// <summary>
    /// Binds the parts of a table option that can hold names or expressions; the listed kinds with
    /// nothing to bind return, and any other kind throws.
    /// </summary>
    private void BindTableOption(TableOptionsNode4 option)
    {
        switch (option.GetOptionsKind())
        {
            case TableOptionType.DataCompression:
            {
                // Each compression partition entry binds both of its operands.
                foreach (TwoOperandNode2 partition in option.Durability.Partitions)
                {
                    BindNode(partition.First);
                    BindNode(partition.Second);
                }

                return;
            }

            case TableOptionType.DataDeletion:
            {
                // A retention clause resolves its value as a name and binds its unit.
                TemporalRetentionClause retention = option.SystemVersioning;
                ResolveSimpleName(retention.Value);
                BindNode(retention.Unit);
                return;
            }

            case TableOptionType.SystemVersioning:
                BindColumnOptions(option.PartitionScheme);
                return;

            default:
                throw new ArgumentOutOfRangeException();

            case TableOptionType.FileTableCollateFilename:
            case TableOptionType.FileTableDirectory:
            case TableOptionType.FileTableFullPathUniqueConstraintName:
            case TableOptionType.FileTablePrimaryKeyConstraintName:
            case TableOptionType.FileTableStreamIdUniqueConstraintName:
            case TableOptionType.Ledger:
            case TableOptionType.RemoteDataArchive:
            case TableOptionType.Memory:
                return;
        }
    }

    private void BindColumnOptions(
        ItemListNode7 options)
    {
        foreach (PeriodDefinition period in options.Items)
        {
            BindSystemVersioning(period);
        }
    }

    /// <summary>
    /// Declares an external table, binds each column into it as a computed column and binds its
    /// options, then pops the scope in finally. A null options list is skipped.
    /// </summary>
    private ContextInfo DeclareExternalTable(CreateExternalTableStatement table)
    {
        ContextInfo tableInfo = DeclareObjectAndEnterScope(table.TableName, table, ContextType.Table);
        ItemListNode10 initialOptions;
        try
        {
            foreach (ColumnDefinitionNode7 column in table.Columns)
            {
                BindComputedColumn(tableInfo, column);
            }

            initialOptions = table.Options;
            if (initialOptions != null)
            {
                foreach (ExternalTableStatement option in initialOptions.Items)
                {
                    BindExternalTableOption(option);
                }
            }
            return tableInfo;
        }
        finally
        {
            PopScope();
        }
    }

    private void SkipExternalTableBinding(CreateExternalTableStatement table)
    {
    }

    /// <summary>
    /// Data source and file format names become Constant contexts with different resolved kinds,
    /// and reject options bind both of their parts. Location needs nothing, and any other kind
    /// throws.
    /// </summary>
    private void BindExternalTableOption(ExternalTableStatement option)
    {
        switch (option.GetOption())
        {
            case ExternalTableOptionType.DataSource:
                ResolveNameAs(option.Location, ResolvedKind.ExternalDataSource, ContextType.Constant);
                return;

            case ExternalTableOptionType.FileFormat:
                ResolveNameAs(option.FileFormat, ResolvedKind.SystemConstant, ContextType.Constant);
                return;

            case ExternalTableOptionType.RejectOption:
                option.Options.ForEach(this.BindRejectOption);
                return;

            default:
                throw new ArgumentOutOfRangeException();

            case ExternalTableOptionType.Location:
                return;
        }
    }

    private void BindRejectOption(RejectClause reject)
    {
        BindNode(reject.Primary);
        BindNode(reject.Secondary);
    }

    /// <summary>
    /// Second pass over a view: sets Scope to the view's scope, binds its query and links the
    /// view's declared columns to the select list by position.
    /// </summary>
    private void BindInsertValuesSource(CreateViewStatement3 view)
    {
        Scope = view.Scope;
        ContextInfo tableInfo = FindObjectByName(view.Name);
        BindWithClause(view.Select);
        QueryExpression2 query = view.Select.SelectClause.Body;

        AssignmentNode2[] assignmentColumns;
        // The select list comes from the body's query, or from the nested Inner4 query when the
        // body has none; with neither, no columns are linked.
        if (query.Query != null)
        {
            assignmentColumns = query.Query.SelectClause.Nodes.ToArray();
        }
        else if (query.Inner4.Query != null)
        {
            assignmentColumns = query.Inner4.Query.SelectClause.Nodes.ToArray();
        }
        else
        {
            return;
        }

        // Positional linking only happens when the counts match; e.g. a view with three columns
        // over a two-item select list links nothing.
        if (tableInfo.Items.Count != assignmentColumns.Length)
        {
            return;
        }

        // num walks the select list in step with the view's items: view column 0 pairs with
        // element 0, column 1 with element 1, and so on.
        int num = 0;
        foreach (ContextInfo column in tableInfo.Items)
        {
            AssignmentNode2 assignment = assignmentColumns[num];
            if (assignment.Target != null && assignment.Target.IsResolved)
            {
                // The view column references the end of the select item's reference chain rather
                // than the item's own context.
                column.MakeReferenceTo(assignment.Target.Info.EndReference);
            }

            num++;
        }
    }

    /// <summary>
    /// First pass over a view: declares it and derives its columns from the select clause, using
    /// the same three cases as function result columns. It then pops the scope in finally.
    /// </summary>
    private void DeclareValuesSource(CreateViewStatement3 view)
    {
        ContextInfo viewInfo = DeclareObjectAndEnterScope(view.Name, view, ContextType.View);
        try
        {
            QueryExpressionNode queryExpression = view.Select.SelectClause;
            foreach (ContextInfo context in GetContextsFromQueryStatement(queryExpression))
            {
                if (context.Items.Count != 0)
                {
                    viewInfo.AddItems(context.Items);
                    continue;
                }

                if (context.Parent == null)
                {
                    viewInfo.AddItem(context);
                    continue;
                }

                // A context owned by a parent is wrapped in a DerivedColumn that points at it, so
                // the view adds a column entry of its own rather than the parent's context.
                ContextInfo item = new ContextInfo(context.Name, ResolvedKind.Resolved, ContextType.DerivedColumn);
                item.MakeReferenceTo(context);
                viewInfo.AddItem(item);
            }
        }
        finally
        {
            PopScope();
        }
    }
}
