/*
 * Links name nodes in parsed SQL statements to context records, and declares scopes and column
 * lists for created functions, types, tables, external tables and views. Name lookups try the
 * current scope chain first and then the object catalog. A failed lookup either returns null so
 * the caller stops, or builds a ContextInfo with ResolvedKind.False against the node. Declaring
 * methods pair DeclareObjectAndEnterScope with PopScope in a finally block, so the scope stack is
 * unwound even when binding throws. Body methods run later and switch Scope to the scope held on
 * the statement node, then look up the object the declaring pass recorded and bind columns,
 * constraints, indexes and options against it.
 */
using Parser.Base;
using Parser.Base.Binding;
using Parser.Base.Interfaces;
using Parser.Base.Interfaces.Ast;
using Parser.Omni;
using Parser.TSQL.Base;
using Parser.TSQL.Base.Ast;
using System;
using System.Linq;
using Util.Extensions;

using SetType = Parser.TSQL.Base.SetType;
using FunctionType = Parser.TSQL.Base.FunctionType;
namespace Parser.TSQL.Sybase.Binding;

/// <summary>
/// In Support of the Base Binder for SybaseBinder dialect/>
///  </summary>
public partial class SybaseBinder : BaseBinder
{
    /// <summary>
    /// Lookup order is Scope.Find on the whole node, then FindScopedInfo on FullName2, then the
    /// catalog through FindObject. Scoped entries count only if they are tables or the return
    /// variable of a table-valued function; catalog entries count only if they are tables or views.
    /// For example, a scoped entry of type Variable with the same name returns null and defines no
    /// reference.
    /// </summary>
    ContextInfo? BindNameReference(FullyQualifiedNameNode FunctionName, AstNode owner)
    {
        var staticFunction = Scope?.Find(FunctionName);
        if (staticFunction is not null)
        {
            // A hit from Scope.Find is always recorded as a Table reference, whatever the found
            // record's type.
            DefineReference(FunctionName, ContextType.Table, owner, staticFunction);
            return staticFunction;
        }
        var scopeInfo = FindScopedInfo(FunctionName.FullName2);
        if (scopeInfo is null)
        {
            var ctx = FindObject(FunctionName.FullName2);
            // A catalog function or type with this name is not accepted here, so the caller
            // receives null.
            if ((ctx != null) && ((ctx.Type == ContextType.Table) || (ctx.Type == ContextType.View)))
            {
                DefineReference(FunctionName, ctx.Type, owner, ctx);
                return ctx;
            }
            return null;
        }
        switch (scopeInfo.Type)
        {
            case ContextType.Table:
                DefineReference(FunctionName, ContextType.Table, owner, scopeInfo);
                return scopeInfo;

            // The return table variable of a function whose declared return type is TABLE can be
            // used like a table, and the reference is recorded as UserTable; a scalar return
            // variable falls through to null.
            case ContextType.FunctionReturnVariable:
                if (scopeInfo.Construct is CreateFunctionStatement innerFunction)
                {
                    if (innerFunction.ReturnType?.GetDataType() == DataType.Table)
                    {
                        DefineReference(FunctionName, ContextType.UserTable, owner, scopeInfo);
                        return scopeInfo;
                    }
                }
                break;
        }
        return null;
    }

    /// <summary>
    /// These wrappers differ only in the expected ContextType passed to ResolveObjectReference;
    /// every one passes false as the last argument.
    /// </summary>
    ContextInfo? BindProcedureReference(FullyQualifiedNameNode name, AstNode owner)
    {
        return ResolveObjectReference(name, ContextType.View, owner, false);
    }

    ContextInfo? BindTriggerReference(FullyQualifiedNameNode name, AstNode owner)
    {
        return ResolveObjectReference(name, ContextType.Trigger, owner, false);
    }

    ContextInfo? BindFunctionReference(FullyQualifiedNameNode name, AstNode owner)
    {
        return ResolveObjectReference(name, ContextType.Function, owner, false);
    }

    ContextInfo? BindAssemblyReference(FullyQualifiedNameNode name, AstNode owner)
    {
        return ResolveObjectReference(name, ContextType.Assembly, owner, false);
    }

    ContextInfo? BindTypeReference(FullyQualifiedNameNode name, AstNode owner)
    {
        return ResolveObjectReference(name, ContextType.Type, owner, false);
    }

    ContextInfo? BindSynonymReference(FullyQualifiedNameNode name, AstNode owner)
    {
        return ResolveObjectReference(name, ContextType.Synonym, owner, false);
    }

    /// <summary>
    /// Catalog lookup by FullName2 alone, without consulting Scope.Find or FindScopedInfo.
    /// </summary>
    ContextInfo? FindObjectByName(FullyQualifiedNameNode name)
    {
        return FindObject(name.FullName2);
    }

    /// <summary>
    /// Only Object targets are bound: Invalid and RowsetFunction share the case label but return at
    /// once. Any other enum value throws.
    /// </summary>
    void BindInsertStatement(InsertStatement statement)
    {
        switch (statement.GetInsertTargetType())
        {
            case InsertTargetType.Invalid:
            case InsertTargetType.Object:
            case InsertTargetType.RowsetFunction:

                if (statement.GetInsertTargetType() != InsertTargetType.Object)
                {
                    return;
                }

                // The surrounding clauses are bound before the target's column list, and do not
                // depend on whether the target resolves.
                BindDataSets(statement.Target);
                var tableCtx = BindNameReference(statement.TableName, statement);
                BindTopClause(statement.Source);
                BindOutputClause(statement.Top);
                BindExecuteStatement(statement.Where);
                statement.Values.ForEach(BindVariableDeclaration);

                // With no resolved target there are no items to search, so the column list and
                // output are left unbound and nothing is logged as unknown.
                if(tableCtx is null)
                {
                    return;
                }

                // Each listed column is matched by the last part of its name. For INSERT INTO t
                // (a, x) where t has only column a, the node a gets a TableColumn reference and x
                // is logged as an unknown column.
                foreach (var item in statement.Columns)
                {
                    var columnInfo = tableCtx.FindItem(item.FullName2.Name);
                    if (columnInfo is not null)
                    {
                        DefineReference(item, ContextType.TableColumn, statement, columnInfo);
                    }
                    else
                    {
                        LogUnknown(item.FullName2, item, InvalidReferenceType.Column);
                    }
                }
                
                // The target record is passed on so the inserted pseudo-table can copy its
                // columns.
                BindQuerySpecification(statement.Select, tableCtx);
 
                break;
            default:
                throw new ArgumentOutOfRangeException();
        }
    }
    /// <summary>
    /// Order matters: FROM is bound first, then an InsertedTable entry is declared in the current
    /// scope with the target's columns. The select items are bound last, so they can resolve
    /// against both. A null output binds nothing and declares nothing.
    /// </summary>
    void BindQuerySpecification(MultiListNode? output, ContextInfo? tableCtx)
    {
        if (output is null)
        {
            return;
        }
        BindIdentifier(output.Lead);
        BindFromClause(output);
        // The entry is declared with no owning node. When the target is unknown it stays empty, so
        // column names that use it do not resolve through it.
        var created = Scope.Declare(StringResolver.GetString(-322667777), ContextType.InsertedTable, null);
        if(tableCtx is not null)
        {
            created.AddItems(tableCtx.Items);
        }
        foreach(var col in output.FirstItems)
        {
            BindSelectItem(col, ContextType.ColumnAlias);
        }
    }
    /// <summary>
    /// Tail is the source object's name and SecondItems are the columns read from it. With no Tail
    /// there is nothing to bind.
    /// </summary>
    void BindFromClause(MultiListNode output)
    { 
        if(output.Tail is null)
        {
            return;
        }
        var context = BindNameReference(output.Tail, output);
        // An unresolved source name is marked with a ResolvedKind.False table record, so it is not
        // left untouched. The record is built only against the node and is not kept.
        if (context is null && !output.Tail.IsResolved)
        {
            _ = new ContextInfo(output.Tail, ResolvedKind.False, ContextType.Table, null);
        }
        foreach (var col in output.SecondItems)
        {
            // Columns that an earlier step already resolved keep their binding.
            if (col.IsResolved)
            {
                continue;
            }
            // When the source did not resolve, context is null, so every remaining column gets a
            // False record.
            var columnCtx = context?.FindItem(col.Name);
            if(columnCtx is not null)
            {
                DefineReference(col, ContextType.TableColumn, output, columnCtx);
            }
            else
            {
                _ = new ContextInfo(col, ResolvedKind.False, ContextType.TableColumn, null);
            }
        }
    }

    void BindVariableDeclaration(OwnedEntriesNode declaration)
    {
        BindNodes(declaration.Entries);
    }

    void BindTopClause(ToggleOptionNode? top)
    {
        if(top is null)
        {
            return;
        }
        BindNode(top.Condition);
    }

    /// <summary>
    /// Each SET kind binds only the single node that kind carries. Kinds with nothing to bind end
    /// in an empty break, null binds nothing, and an unknown kind throws.
    /// </summary>
    void BindSetStatement(SetStatement? set)
    {
        if (set is null)
        {
            return;
        }
        switch (set.GetSetKind())
        {
            case SetType.ContextInfo:
                BindNode(set.ArithAbortOption);
                break;
            case SetType.DateFirst:
                BindNode(set.QuotedIdentifierOption);
                break;
            case SetType.DeadlockPriority:
                BindNode(set.ConcatNullOption);
                break;
            case SetType.FipsFlagger:
                BindNode(set.StatisticsOption);
                break;
            case SetType.IdentityInsert:
                BindNameReference(set.Body);
                break;
            case SetType.Language:
                BindNode(set.RowcountOption);
                break;
            case SetType.LocalVarMutatorMethod:
                BindIdentifier(set.Literal);
                BindNodes(set.Options);
                break;
            case SetType.LocalVarOperation:
                BindIdentifier(set.LanguageLiteral);
                BindStatementBlock(set.FirstOperand);
                BindNode(set.AnsiNullsOption);
                break;
            case SetType.LocalVarPropertyAssignment:
                BindIdentifier(set.LanguageLiteral);
                BindNode(set.AnsiNullsOption);
                break;
            case SetType.LockTimeout:
                BindNode(set.NoCountOption);
                break;
            case SetType.QueryGovernorCostLimit:
                BindNode(set.ShowplanOption);
                break;
            case SetType.RowCount:
                BindNode(set.FormatOnlyOption);
                break;
            case SetType.TextSize:
                BindNode(set.LockTimeoutOption);
                break;
            case SetType.DateFormat:
                break;
            case SetType.OnOffItems:
                break;
            case SetType.StatisticsIo:
                break;
            case SetType.StatisticsProfile:
                break;
            case SetType.StatisticsTime:
                break;
            case SetType.StatisticsXml:
                break;
            case SetType.TransactionIsolationLevel:
                break;
            default:
                throw new ArgumentOutOfRangeException();
        }
    }

    /// <summary>
    /// Declares the function, enters its scope, and declares each parameter as a Variable.
    /// Parameters are appended to the function record in the order they are written.
    /// </summary>
    void BindFunctionDeclaration(CreateFunctionStatement function)
    {
        var myContext = DeclareObjectAndEnterScope(function.FunctionName, function, ContextType.Function);
        try
        {
            foreach (var param in function.Parameters)
            {
                var info = BindParameter(param);
                myContext.AddParameter(info);
            }
            // ExecuteAs holds the name of the return table variable; it is declared as a
            // TableAlias so the body can refer to it.
            var selfDef = function.ExecuteAs;
            if (selfDef is not null)
            {
                Scope.Declare(selfDef, ContextType.TableAlias, null);
            }
            // ReturnType must be a DataTypeSpec, because the direct cast throws
            // InvalidCastException for any other node type.
            var tbl = (DataTypeSpec)function.ReturnType;
            BindDataType(tbl);
            if (tbl.GetDataType() == DataType.Table)
            {
                foreach (var col in tbl.Columns.Where(n => n.GetItemType() == TableItemType.ColumnDefinition))
                {
                    // Column definitions are bound into the return variable's record. When there
                    // is no return variable name, null is passed as the target.
                    BindTableDefinition(selfDef?.Info, col.DefaultValue);
                }
                // With no declared columns, the columns are inferred from the declaration's
                // SELECT. A query context with items adds all of them, and a top-level column is
                // added as is. A nested column is wrapped in a ColumnAlias record that references
                // it, so the function owns the new record and not the original.
                if (tbl.Columns.Count == 0)
                {
                    if (function.Declaration?.SelectClause is not null)
                    {
                        foreach (var col in BuildQueryContexts(function.Declaration.SelectClause))
                        {
                            if (col.Items.Count != 0)
                            {
                                myContext.AddItems(col.Items);
                            }
                            else if (col.Parent is null)
                            {
                                myContext.AddItem(col);
                            }
                            else
                            {
                                var newCol = new ContextInfo(col.Name, ResolvedKind.False, ContextType.ColumnAlias, null);
                                newCol.MakeReferenceTo(col);
                                myContext.AddItem(newCol);
                            }
                        }
                    }
                }
                if (selfDef is not null)
                {
                    // Copies the return variable's columns onto the function name's record, so
                    // callers that resolve the function see its result columns.
                    function.FunctionName.Info.AddItems(selfDef.Info.Items);
                }
            }
        }
        finally
        {
            PopScope();
        }
    }

    /// <summary>
    /// Second pass over the body: switches Scope to the scope held on the function node and leaves
    /// it set on return.
    /// </summary>
    void BindFunctionStatements(CreateFunctionStatement function)
    {
        Scope = function.Scope;
        switch (function.GetFunctionType())
        {
            case FunctionType.BeginAtomic:
                {
                    BindStatementBodies(function.ReturnTable.Statements);
                    break;
                }
            case FunctionType.Block:
                {
                    BindRoutineBody(function.FunctionOptions);
                    // Columns are inferred only when the body is exactly one SELECT. A body with a
                    // DECLARE followed by a SELECT has a count of 2 and adds no columns.
                    if (function.FunctionOptions.Statements is { Count: 1 } && function.FunctionOptions.Statements[0] is SelectStatement ret)
                    {
                        var cntx = BuildQueryContexts(ret.SelectClause);
                        function.FunctionName.Info.AddItems(cntx);
                    }
                    break;
                }
            case FunctionType.ExternalName:
                {
                    // The three nodes are registered as assembly, class and method of an external
                    // routine rather than looked up in the catalog.
                    function.SetOptions.RegisterContext(ResolvedKind.ExternalAssembly, ContextType.ClrAssembly);
                    function.WithOptions.RegisterContext(ResolvedKind.ExternalClass, ContextType.ClrClass);
                    function.AsClause.RegisterContext(ResolvedKind.ExternalMethod, ContextType.ClrMethod);
                    break;
                }
            case FunctionType.Select:
                {
                    BindOutputClause(function.Declaration);
                    break;
                }
            default:
                throw new ArgumentOutOfRangeException();
        }

    }
    /// <summary>
    /// Uses the same dispatch as BindFunctionStatements for the second statement form, but adds
    /// inferred columns to the ReturnType node's record.
    /// </summary>
    void BindProcedureStatements(CreateFunctionStatement2 function)
    {
        Scope = function.Scope;
        switch (function.GetFunctionType())
        {
            case FunctionType.BeginAtomic:
                {
                    BindStatementBodies(function.Body.Statements);
                    break;
                }
            case FunctionType.Block:
                {
                    BindRoutineBody(function.BodyOptions);
                    if (function.BodyOptions.Statements is { Count: 1 } && function.BodyOptions.Statements[0] is SelectStatement ret)
                    {
                        var cntx = BuildQueryContexts(ret.SelectClause);
                        function.ReturnType.Info.AddItems(cntx);
                    }
                    break;
                }
            case FunctionType.ExternalName:
                {
                    function.Name.RegisterContext(ResolvedKind.ExternalAssembly, ContextType.ClrAssembly);
                    function.Schema.RegisterContext(ResolvedKind.ExternalClass, ContextType.ClrClass);
                    function.Options.RegisterContext(ResolvedKind.ExternalMethod, ContextType.ClrMethod);
                    break;
                }
            case FunctionType.Select:
                {
                    BindOutputClause(function.Scope2);
                    break;
                }
            default:
                throw new ArgumentOutOfRangeException();
        }

    }
    /// <summary>
    /// The parameter is declared as a Variable before its type and default value are bound. For a
    /// user-defined type whose name resolved, the type's items are copied onto the parameter
    /// record, so member names used on the parameter can be found. The record is returned so the
    /// caller can attach it to the routine.
    /// </summary>
    ContextInfo BindParameter(OptionFlagsNode param)
    {
        var created=Scope.Declare(param.Target, ContextType.Variable, param);
        var tbl = (DataTypeSpec?)param.Source;
        BindDataType(tbl);
        BindNode(param.Value);
        if (tbl is not null && tbl.GetDataType() == DataType.UserDefined)
        {
            var usrType = tbl.FirstName;
            if (usrType is { Info: not null })
            {
                created.AddItems(tbl.FirstName.Info.Items);
            }
        }
        return created;
    }
    void BindTypeDeclaration(AlterColumnStatement type)
    {
        // The dialect's table-or-scalar kind is mapped to the Omni TypeType, and OmniType is
        // derived only when a Definition exists; otherwise it is null.
        var typeType = type.GetTypeKind() == Parser.TSQL.Base.TypeType.Table ? Parser.Omni.TypeType.Table : Parser.Omni.TypeType.BaseTypeDerivation;
        var sizes = type.Definition;
        OmniType? omniType = sizes is not null ? AstConverter.ToOmniType(sizes.GetDataType()) : null;
        // The factory lets the declare step build a TypeContextInfo that carries the kind,
        // OmniType and sizes node, instead of a plain ContextInfo.
        var typeInfo = DeclareObjectAndEnterScope<TypeContextInfo>(type.NameNode, type, (name, kind, node) => new TypeContextInfo(new Meta.FullyQualifiedName(name), kind, typeType, dataType: omniType, construct: (AstNode)node));
        try
        {
            if (type.GetTypeKind() == Parser.TSQL.Base.TypeType.Table)
            {
                foreach (var col in type.Attributes.Where(n => n.GetItemType() == TableItemType.ColumnDefinition))
                {
                    BindTableDefinition(typeInfo, col.DefaultValue);
                }
                // Returning inside try still runs the finally block, so PopScope is called for
                // table types too.
                return;
            }
            // A scalar type whose definition is not TABLE has no columns to record.
            if (type.Definition?.GetDataType() != DataType.Table)
            {
                return;
            }
            var tableTypes = type.Definition.Columns.Where(n => n.GetItemType() == TableItemType.ColumnDefinition).Select(n => n.DefaultValue);
            foreach (var col in tableTypes)
            {
                // Each column is bound first, and a Column record with the bound name is added to
                // the type's record before the column's details are bound.
                var created = new ContextInfo(BindTableDefinition(col.Name.Info, col).Name, ResolvedKind.ColumnReference, ContextType.Column, null);
                type.NameNode.Info.AddItem(created);
                BindTableColumns(col);
            }
        }
        finally
        {
            PopScope();
        }

    }
    /// <summary>
    /// Body pass for a table type. It switches to the type's scope and needs the type's catalog
    /// record; when that is missing it returns, and the finally block still calls PopScope.
    /// </summary>
    void BindTableTypeBody(AlterColumnStatement type)
    {
        _ = CurrentSchema;
        try
        {
            Scope = type.Scope;
            var staticTable = FindObjectByName(type.NameNode);
            if (staticTable is null)
            {
                return;

            }
            Scope.Declare(staticTable);                                                            // Add a scope declaration that refers back to the original scope
            // Materialised once, because both the index loop and the constraint loop read the
            // column records again.
            var columns = type.Attributes.Where(n => n.GetItemType() == TableItemType.ColumnDefinition).Select(n => n.DefaultValue).ToArray();
            foreach (var col in columns)
            {
                BindTableColumns(col);
            }
            foreach (var idx in type.Attributes.Where(n => n.GetItemType() == TableItemType.Index).Select(n => n.Name))
            {
                BindIndex(columns.Select(n => n.Name.Info).ToArray(), idx);
            }
            // The explicit ProcedureStatement loop variable casts each Options node, so a
            // constraint of any other node type throws InvalidCastException.
            foreach (OptionedNode con in type.Attributes.Where(n => n.GetItemType() == TableItemType.Constraint).Select(n => n.Options))
            {
                BindTableConstraint(columns.Select(n => n.Name.Info).ToArray(), con);
            }
        }
        finally
        {
            PopScope();
        }
    }
    /// <summary>
    /// Declares the table and binds each column definition into it. Each column-set entry is added
    /// as a resolved TableColumn whose construct is its own name node. The returned record is read
    /// after PopScope has run.
    /// </summary>
    ContextInfo DeclareTableColumns(CreateTableStatement4 table)
    {
        var created = DeclareObjectAndEnterScope(table.Name, table, ContextType.Table);
        try
        {
            foreach (var col in table.Columns.Where(n => n.GetItemType() == TableItemType.ColumnDefinition))
            {
                BindTableDefinition(created, col.DefaultValue);
            }
            foreach (var col in table.Columns.Where(n => n.GetItemType() == TableItemType.ColumnSet))
            {
                var newItem = col.ColumnName?.Operand;
                if (newItem is not null)
                {
                    created.AddItem(new ContextInfo(newItem, ResolvedKind.True, ContextType.TableColumn, newItem));
                }
            }
            return created;
        }
        finally
        {
            PopScope();
        }
    }
    /// <summary>
    /// Body pass for a table. It uses the statement's scope, or the current one if none is stored,
    /// and restores the saved Scope in finally rather than popping.
    /// </summary>
    void BindTableDeclaration(CreateTableStatement4 table)
    {
        var defaultScope = Scope;
        _ = CurrentSchema;        
        try
        {
            Scope = table.Scope ?? defaultScope;
            var context = FindObjectByName(table.Name);
            if (context is null)
            {
                // An unknown table is declared in the parent scope, as TemporaryTable when the
                // statement creates a temp table and as Table otherwise, and its columns are bound
                // into it. With no parent scope the declared record is null and the method returns
                // below.
                context = Scope.Parent?.Declare(table.Name, table.IsTempTable() ? ContextType.TemporaryTable : ContextType.Table, table);
                var columns = table.Columns.Where(n => n.GetItemType() == TableItemType.ColumnDefinition);
                foreach (var col in columns)
                {
                    BindTableDefinition(context, col.DefaultValue);
                }
            }
            else if(context.Type != ContextType.TemporaryTable)
            {
                // A known permanent table is declared in this scope so names here refer back to
                // it. A known temporary table is used without redeclaring it.
                Scope.Declare(context);
            }
            if (context is null)
            {
                return;
            }
            // One array of column definitions serves the column, constraint and index loops, so
            // all of them see the same column records in the same order.
            var columnDecl = table.Columns.Where(n => n.GetItemType() == TableItemType.ColumnDefinition).Select(x => x.DefaultValue).ToArray();
            foreach (var col in columnDecl)
            {
                BindTableColumns(col);
            }
            foreach (OptionedNode constraint in table.Columns.Where(n => n.GetItemType() == TableItemType.Constraint).Select(n => n.Options))
            {
                BindTableConstraint(columnDecl.Select(n => n.Name.Info).ToArray(), constraint);
            }
            foreach (var period in table.Columns.Where(n => n.GetItemType() == TableItemType.PeriodForSystemTime).Select(n => n.ColumnType))
            {
                BindPeriodForSystemTime(period, context);
            }
            var indexRefs = columnDecl.Select(n => n.Name.Info).ToArray();
            foreach (var idx in table.Columns.Where(n => n.GetItemType() == TableItemType.Index).Select(n => n.Name))
            {
                BindIndex(indexRefs, idx);
                if (idx.SchemaName is not null)
                {
                    // Names under an index's SchemaName are matched against the table's columns as
                    // candidates before the node is bound.
                    BindNamesToCandidates(idx.SchemaName, indexRefs);
                    BindNode(idx.SchemaName);
                }
            }
            if (table.Schema is not null)
            {
                BindSystemVersioningPeriod(table.Schema);
            }
            if (table.Options is not null)
            {
                BindLedgerName(table.Options);
            }
            // Anchor, the ledger name and the system-versioning names are each declared as
            // HistoryTable, so later references to those tables resolve.
            if (table.Anchor is not null)
            {
                Scope.Declare(table.Anchor, ContextType.HistoryTable, null);
            }
            foreach (var opt in table.TableOptions)
            {
                BindTableOption(opt);
            }
        }
        finally
        {
            Scope = defaultScope;
        }
    }
    /// <summary>
    /// Start and end are each optional and are bound independently against the table's columns.
    /// </summary>
    void BindPeriodForSystemTime(PairNode10 period, ContextInfo table)
    {
        var start = period.Left;
        if (start is not null)
        {
            BindColumnReference(start, table, ContextType.TableColumn);
        }
        var end = period.Right;
        if (end is not null)
        {
            BindColumnReference(end, table, ContextType.TableColumn);
        }
    }
    void BindLedgerName(NameNode ledger)
    {
        Scope.Declare(ledger.Reference, ContextType.HistoryTable, null);
    }
    /// <summary>
    /// Second names the history table and is always declared; First, the history schema, is
    /// declared only when present.
    /// </summary>
    void BindSystemVersioningPeriod(PairNode history)
    {
        Scope.Declare(history.Second, ContextType.HistoryTable, null);
        if (history.First is not null)
        {
            Scope.Declare(history.First, ContextType.HistorySchema, null);
        }
    }
    /// <summary>
    /// DataCompression binds both sides of every pair, and DataDeletion binds the retention value
    /// and unit. The listed file-table, ledger, archive and memory options carry nothing to bind,
    /// and any other option throws.
    /// </summary>
    void BindTableOption(TableOptionsNode option)
    {
        switch (option.GetTableOption())
        {
            case TableOptionType.DataCompression:
                foreach (TwoOperandNode2 pair in option.Storage.Partitions)
                {
                    BindNode(pair.First);
                    BindNode(pair.Second);
                }
                break;
            case TableOptionType.DataDeletion:
                {
                    var retention = option.Encryption;
                    BindIdentifier(retention.Value);
                    BindNode(retention.Unit);
                    break;
                }
            case TableOptionType.SystemVersioning:
                BindSystemVersioningOptions(option.Identity);
                break;
            case TableOptionType.FileTableCollateFilename:
            case TableOptionType.FileTableDirectory:
            case TableOptionType.FileTableFullPathUniqueConstraintName:
            case TableOptionType.FileTablePrimaryKeyConstraintName:
            case TableOptionType.FileTableStreamIdUniqueConstraintName:
            case TableOptionType.Ledger:
            case TableOptionType.RemoteDataArchive:
            case TableOptionType.Memory:
                break;
            default:
                throw new ArgumentOutOfRangeException();
        }
    }
    void BindSystemVersioningOptions(ItemListNode7 options)
    {
        foreach (var item in options.Items)
        {
            BindSystemVersioning(item);
        }
    }
    /// <summary>
    /// Declares the external table, binds each column into its record, then binds each option. The
    /// record is returned after PopScope has run.
    /// </summary>
    ContextInfo BindExternalTable(CreateExternalTableStatement table)
    {
        var created = DeclareObjectAndEnterScope(table.TableName, table, ContextType.Table);
        try
        {
            foreach (var col in table.Columns)
            {
                BindComputedColumn(created, col);
            }
            var options = table.Options;
            if (options is not null)
            {
                foreach (var opt in options.Items)
                {
                    BindExternalTableOption(opt);
                }
            }
            return created;
        }
        finally
        {
            PopScope();
        }
    }
    void BindExternalTableNoop(CreateExternalTableStatement table)
    {
    }
    /// <summary>
    /// Data source and file format names are registered as constants instead of being looked up.
    /// Each reject clause binds its two nodes, Location binds nothing, and any other option throws.
    /// </summary>
    void BindExternalTableOption(ExternalTableStatement option)
    {
        switch (option.GetOption())
        {
            case ExternalTableOptionType.DataSource:
                ResolveNameAs(option.Location, ResolvedKind.ExternalDataSource, ContextType.Constant);
                break;
            case ExternalTableOptionType.FileFormat:
                ResolveNameAs(option.FileFormat, ResolvedKind.SystemConstant, ContextType.Constant);
                break;
            case ExternalTableOptionType.RejectOption:
                option.Options.ForEach(BindRejectOption);
                break;
            case ExternalTableOptionType.Location:
                break;
            default:
                throw new ArgumentOutOfRangeException();
        }
    }
    void BindRejectOption(RejectClause reject)
    {
        BindNode(reject.Primary);
        BindNode(reject.Secondary);
    }
    /// <summary>
    /// Body pass for a view. It switches to the view's scope without restoring it and binds the
    /// SELECT. The select list is taken from the direct query, or else from the Inner4 query; with
    /// neither there is nothing to link.
    /// </summary>
    void BindViewColumnNames(CreateViewStatement3 view)
    {
        Scope = view.Scope;
        var context = FindObjectByName(view.Name);
        BindOutputClause(view.Select);
        var query = view.Select.SelectClause.Body;
        AssignmentNode2[] selectItems;
        if (query.Query is not null)
        {
            selectItems = query.Query.SelectClause.Nodes.ToArray();
        }
        else if (query.Inner4.Query is not null)
        {
            selectItems = query.Inner4.Query.SelectClause.Nodes.ToArray();
        }
        else
        {
            return;
        }
        // Columns are linked by position only when the counts match. A view record with three
        // columns over a SELECT of two items links none.
        if (context.Items.Count != selectItems.Length)
        {
            return;
        }
        var index = 0;
        foreach (var col in context.Items)
        {
            var item = selectItems[index];
            // The view column at position i is pointed at the end of the reference chain of select
            // item i. Items with no target, or whose target is not resolved, are skipped, but
            // the index still advances so positions stay aligned.
            if (item.Target is not null && item.Target.IsResolved)
            {
                col.MakeReferenceTo(item.Target.Info.EndReference);
            }
            index++;
        }
    }
    /// <summary>
    /// Declares the view and infers its columns from the SELECT by the same rules as functions
    /// without declared columns: a query context's items are added whole, top-level columns are
    /// added directly, and nested ones are wrapped in referencing ColumnAlias records.
    /// </summary>
    void BindViewDeclaration(CreateViewStatement3 view)
    {
        var myContext = DeclareObjectAndEnterScope(view.Name, view, ContextType.View);
        try
        {
            var query = view.Select.SelectClause;
            foreach (var col in BuildQueryContexts(query))
            {
                if (col.Items.Count != 0)
                {
                    myContext.AddItems(col.Items);
                }
                else if (col.Parent is null)
                {
                    myContext.AddItem(col);
                }
                else
                {
                    var newCol = new ContextInfo(col.Name, ResolvedKind.False, ContextType.ColumnAlias, null);
                    newCol.MakeReferenceTo(col);
                    myContext.AddItem(newCol);
                }
            }
        }
        finally
        {
            PopScope();
        }
    }
}
