/*
 * Binds names in warehouse scripts: functions and their parameters, regular, CTAS and external
 * tables, views and indexed views, ALTER TABLE items, column and table constraints, indexes, and
 * the nested scopes of SELECT statements. Declaration methods call DeclareObjectAndEnterScope,
 * bind their children inside that scope, and call PopScope in a finally block, so the scope stack
 * stays balanced even when a switch throws ArgumentOutOfRangeException on a kind it does not
 * handle. Reference passes restore the scope saved on the statement (a.Scope) and use
 * FindObjectByName to get the context that the declaration pass created, so the declaration pass
 * must run first. The mutable Scope property is shared state that almost every method reads, and
 * many replace it. Query binding enters a child scope for each query level and always leaves it,
 * keeping or discarding that level's declarations depending on the caller.
 */
using Util.Extensions;
using Parser.TSQL.FabricWarehouse.Ast;
using System;
using System.Linq;
using Parser.Base.Binding;
using Parser.Base.Interfaces;
using Parser.Base.Interfaces.Ast;
using Parser.TSQL.Base;
using Parser.TSQL.Base.Ast;
using Parser.Base;
using Meta;

namespace Parser.TSQL.FabricWarehouse.Binding
{
    public partial class FabricWarehouseBinder: BaseBinder
    {
        /// <summary>
        /// Restores the scope that was stored on the function during declaration, then binds the
        /// body according to the function type. For Block and Select functions, the output columns
        /// of the query are attached to the function name, so later lookups of the function see its
        /// result shape. ExternalName functions only register their assembly, class and method
        /// names as CLR contexts; no lookup is made. Any other type throws.
        /// </summary>
        void BindFunctionBody           (CreateFunctionStatement a)
        { Scope = a.Scope;

            switch (a.GetFunctionType())
                {
                    case FunctionType.BeginAtomic:  
                    {
                           BindStatementBodies(a.ReturnTable.Statements);

                        break;
                    }
                    
                    case FunctionType.Block:
                    { BindStatementBodiesOf(a.FunctionOptions);

                        // The list pattern matches only when the body holds exactly one statement
                        // and that statement is a SelectStatement. A body with two statements, or
                        // with a single statement of another kind, leaves the function with no
                        // result columns.
                        if (a.FunctionOptions.Statements is [SelectStatement sq])
                        {
                            ContextInfo[] contexts = GetContextsForQuery(sq.SelectClause);
                            a.FunctionName.Info.AddItems(contexts);
                        }
                        break;
                    }
                    case FunctionType.ExternalName:
                    {
                        // These three names are registered in place under fixed kinds rather than
                        // resolved against any scope.
                        a.SetOptions    .RegisterContext(ResolvedKind.ExternalAssembly, ContextType.ClrAssembly);
                        a.WithOptions   .RegisterContext(ResolvedKind.ExternalClass   , ContextType.ClrClass);
                        a.AsClause      .RegisterContext(ResolvedKind.ExternalMethod  , ContextType.ClrMethod);
                        break;
                    }
                    
                    case FunctionType.Select:
                    {
                        BindSelectStatement(a.Declaration);
                        ContextInfo[] contexts = GetContextsForQuery(a.Declaration.SelectClause);
                        a.FunctionName.Info.AddItems(contexts);
                        break;
                    }

                    default:
                    {
                        throw new ArgumentOutOfRangeException();
                    }
                }
        }
        /// <summary>
        /// Declares the function name and enters its scope. Each parameter is declared in that
        /// scope and attached to the function context in declaration order, so the function's
        /// parameter list keeps the order of the source. The finally block pops the scope even if
        /// binding a parameter throws.
        /// </summary>
        void BindRoutineDeclaration (CreateFunctionStatement a)
        {
            ContextInfo info
                = DeclareObjectAndEnterScope(a.FunctionName, a, ContextType.Function);
            try
            {
            ContextInfo param;
            foreach (OptionFlagsNode p in a.Parameters)
            {
                  param = BindParameter(p);
                  info.AddParameter(param);
            }

            SimpleName executeAs = a.ExecuteAs;

            if (executeAs != null)
            {
                // A non-null ExecuteAs name is declared in the function's own scope as a
                // RoutineReturnType context. It is therefore dropped when the scope is popped.
                Scope.Declare(executeAs, ContextType.RoutineReturnType, null);
            }

            BindNoOp(a.ReturnType);
            }
            finally
            {
                PopScope();   
            }
        }
        /// <summary>
        /// Declares the parameter in the current scope, which is the function scope when this is
        /// called from BindRoutineDeclaration. It does this before binding the value, so the
        /// default-value expression is bound while the parameter name is already visible. The
        /// context is returned so that the caller can attach it to the routine.
        /// </summary>
        ContextInfo BindParameter (OptionFlagsNode a)
        { ContextInfo result
                = Scope.Declare(a.Target, ContextType.ProcedureParameter, a);

            BindNoOp(a.Source);
            BindNode(a.Value);
            return result;
        }
        
        /// <summary>
        /// Declaration pass for CREATE TABLE. Only items whose type is Column add a TableColumn
        /// context to the table; constraint items are skipped here and handled by BindCreateTable.
        /// </summary>
        ContextInfo BindTableDefinition(CreateTableStatement3 a)
        { ContextInfo info
                = DeclareObjectAndEnterScope(a.TableName, a, ContextType.Table);
            try
            {
            foreach (TableItem v in a.Columns.Where(x => x.GetItemType() == TableItemType.ColumnDefinition))
            {
                 BindColumnDefinition(info, v.DefaultValue);
            }

            // The return sits inside the try block, so PopScope still runs before control leaves.
            // The caller gets the table context with the scope already restored.
            return info;
            }
            finally
            {   PopScope();   }
        }
        /// <summary>
        /// Binds one warehouse table option. Clustering binds the ORDER BY columns as source
        /// references and the column names as identifiers. Distribution reads its column from
        /// a.Partition, while Partition reads its column and range values from a.Distribution.
        /// Location binds nothing.
        /// </summary>
        void BindTableOption(WarehouseTableOptions a)
        {
            switch (a.GetTableOptionType())
                {
                    case TableOptionType.Clustering:                     
                    {
                        a.Storage.Options.ForEach(BindSourceReference);
                        a.Storage.Columns.ForEach(BindIdentifier);
                        break;
                    }
                    case TableOptionType.Distribution:
                    {
                        BindIdentifier(a.Partition.DistributionTarget);
    
                        break;
                    }
                    
                   case TableOptionType.Partition: 
                   {
                      BindIdentifier(a.Distribution.Boundary);
      
                      BindChildNodes(a.Distribution.Values);
                      
                      break;
                    } 

                    // Case order has no effect in a C# switch, so Location still reaches its own
                    // empty case below instead of this throw.
                    default: throw new ArgumentOutOfRangeException();
                    
                    case TableOptionType.Location: 
                    {
                        break;
                    }
                }
        }
        /// <summary>
        /// Declaration pass for an external table. It declares the table and enters its scope, adds
        /// every column definition in source order, and then binds the WITH options. It pops the
        /// scope in finally.
        /// </summary>
        ContextInfo BindExternalTableDefinition(CreateExternalTableStatement a) 
        { 
            ContextInfo result
                = DeclareObjectAndEnterScope(a.TableName,a,ContextType.Table);
            try
            {
            //1. Bind Columns
            foreach (ColumnDefinitionNode7 v in a.Columns)
            {
                 BindExternalColumnDefinition(result,v);
            }
            
            //2. Bind WITH-Options
            ItemListNode10 options = a.Options;

            // A null options list means the statement has no WITH clause, and the option step is
            // skipped.
            if (options != null)
            {
                foreach (ExternalTableStatement option in options.Items)
                {
                    BindExternalTableOption(option);
                }
            }
            }
            finally 
            {   PopScope();    
            }
            // Returned after the finally block, so the scope has already been popped when the
            // caller receives the context.
            return result;
        }
        /// <summary>
        /// DataSource and FileFormat values are resolved as constants of different resolved kinds.
        /// RejectOption binds every reject clause in the list, and Location binds nothing. Any
        /// other option type throws.
        /// </summary>
        void BindExternalTableOption(ExternalTableStatement a)
        {
            switch (a.GetOption())
            {
                case ExternalTableOptionType.DataSource:
                {
                    ResolveNameAs(a.Location,ResolvedKind.ExternalDataSource,ContextType.Constant);
                    break;
                }
                case ExternalTableOptionType.FileFormat:
                {
                    ResolveNameAs(a.FileFormat,ResolvedKind.SystemConstant,ContextType.Constant);
                    break;
                }
                case ExternalTableOptionType.RejectOption:
                {
                    a.Options.ForEach(BindRejectOption);
                    break;
                }
                default: throw new ArgumentOutOfRangeException();
                case ExternalTableOptionType.Location: 
                {
                    break;
                }
            }
        }
        /// <summary>
        /// Both parts of a reject clause are bound as ordinary nodes.
        /// </summary>
        void BindRejectOption (RejectClause a)
        {
            BindNode(a.Primary);
            BindNode(a.Secondary);
        } 
        /// <summary>
        /// Reference pass for CREATE TABLE. If the table is not yet known, it is declared in the
        /// parent scope, as a TemporaryTable or a Table depending on IsTemporaryTable. When the
        /// current scope has no parent, the null-conditional leaves tableInfo null, and
        /// BindColumnDefinition then skips adding the columns. A known non-temporary table is
        /// re-declared in the current scope so that later names in the statement find it there; a
        /// known temporary table is not re-declared.
        /// </summary>
        void BindCreateTable(CreateTableStatement3 a)
        {   
            ContextInfo tableInfo
                = FindObjectByName(a.TableName);

            if (tableInfo == null)
            {
                tableInfo = Scope.Parent?.Declare(a.TableName, a.IsTemporaryTable() ? ContextType.TemporaryTable : ContextType.Table, a);

                foreach (TableItem column in a.Columns.Where(kw=>kw.GetItemType()==TableItemType.ColumnDefinition)) 
                {
                    BindColumnDefinition(tableInfo,column.DefaultValue);
                }
            }
            else if (tableInfo.Type != ContextType.TemporaryTable)
            {
                Scope.Declare(tableInfo);
            }

            // For CREATE TABLE AS SELECT, the query is bound first and its select list then
            // supplies the column names. A plain column reference contributes its last identifier;
            // any other item contributes its alias target. For example, t.Amount and Qty*2 AS
            // Total give the columns Amount and Total, while an expression with no alias has a
            // null target and is skipped.
            if (a.GetTableType()==CreateTableType.Select)
            { 
                BindSelectStatement(a.Options);

                OwnedList<AssignmentNode2> selectListItems   
                = a.Options?.SelectClause?.Body?.Query?.SelectClause.Nodes;

                if (selectListItems is {Count: > 0})
                {   
                    ContextInfo tableColumn;
                    
                    foreach (AssignmentNode2 item in selectListItems)
                    {  SimpleName columnName 
                            = item.Value is FullyQualifiedNameNode reference 
                              ? reference.ObjectIdentifier   
                              : item.Target;
                    
                        if (columnName != null)
                        {
                            tableColumn 
                                        = new ContextInfo
                                                       (new SimpleName(columnName.Name,columnName.TextRange)
                                                       ,ResolvedKind.Resolved
                                                       , ContextType.TableColumn
                                                       , null);

                            tableInfo?.AddItem(tableColumn);
                        }
                    }
                }
            }

            // Without a table context there is nothing to attach to, so column details, table
            // options and constraints are not bound.
            if (tableInfo == null) return;

            // The column definitions are materialised once and reused for every constraint in the
            // loop below.
            ColumnDefinitionNode2[] columns
                = a.Columns
                    .Where(kw=>kw.GetItemType()==TableItemType.ColumnDefinition)
                    .Select(kw=>kw.DefaultValue)
                    .ToArray();

            foreach (ColumnDefinitionNode2 column in columns)
            {
                BindColumnDetails(column);
            }

            // IdentityOption carries the table options list that BindTableOptions walks.
            BindTableOptions(a.IdentityOption);

            foreach (FlagStatement tableConstraint in a.Columns.Where(kw=>kw.GetItemType()==TableItemType.Constraint).Select(nr=>nr.Options))
            {
                // Each constraint receives the TableColumn contexts of the column definitions: the
                // ones BindColumnDefinition attached above (a name takes its info once), or, for a
                // table already known, new ones; the constraint code matches them by name only.
                BindTableConstraint(columns.Select(column=>column.Name.Info ?? new ContextInfo(column.Name,ResolvedKind.Resolved,ContextType.TableColumn,null)).ToArray(), tableConstraint);
            }
        }
        /// <summary>
        /// A null list means the table has no options.
        /// </summary>
        void BindTableOptions(ItemListNode5 a)
        { 
            if (a == null)
            {
                return;
            }

            foreach (WarehouseTableOptions option in a.Items)
            {
                BindTableOption(option);
            }
        }
        
        /// <summary>
        /// Declares the constraint name when one is given. For PRIMARY KEY and UNIQUE, each listed
        /// column is matched to tableColumns by its last name part, the first match wins, and the
        /// name node is tied to that column with the constraint as owner. Names are compared with
        /// ordinal, case-sensitive string equality, so Id does not match ID, and an unmatched
        /// column is skipped silently. CHECK and FOREIGN KEY bind nothing, and any other type
        /// throws.
        /// </summary>
        void BindTableConstraint(ContextInfo[] tableColumns, FlagStatement constraint)
        {
            FullyQualifiedNameNode constraintName = constraint.Expression;

            if (constraintName!=null)
            {
                  Scope.Declare(constraintName.ObjectIdentifier,ContextType.TableConstraint,null);
            }

            switch (constraint.GetConstraintType())
            {
                case TableConstraintType.PrimaryKey:
                
                case TableConstraintType.UniqueKey:
                { foreach (ConstraintEntry cr in constraint.Columns)
                  { 
                    var tableColumn
                         = tableColumns.Where(kw=>kw.Name.Name == cr.Constraint.FullName2.Name).FirstOrDefault();
             
                    if (tableColumn!=null)
                    {
                        DefineReference(cr.Constraint,ContextType.TableColumn,constraint,tableColumn);    
                    }
                  }
                  break;     
                }
                case TableConstraintType.Check:
                {
                    break;
                }
                 
                case TableConstraintType.ForeignKey:
                {
                    break;
                }
                  default: 
                  {
                    throw new ArgumentOutOfRangeException();
                  }
            }
        }

        /// <summary>
        /// Second pass for a view. It needs the view to have been declared already; otherwise
        /// FindObjectByName returns null and the method does nothing. It restores the saved scope,
        /// binds the query, and takes the select list either from the body itself or from one level
        /// of Inner4 nesting. Without either, it stops.
        /// </summary>
        void BindViewColumnReferences(CreateViewStatement3 a)
        {   Scope = a.Scope;
        
            ContextInfo  viewInfo 
                = FindObjectByName(a.Name);

            if (viewInfo == null)
            { return;                      
            }
            
            BindSelectStatement(a.Select);

            QueryExpression2 body = a.Select.SelectClause.Body;

            AssignmentNode2[] selectListItems;

            if (body.Query != null)
            {
                selectListItems = body.Query.SelectClause.Nodes.ToArray();
            }
            else if (body.Inner4.Query != null)
            {
                selectListItems = body.Inner4.Query.SelectClause.Nodes.ToArray();
            }
            else
            {
                return;
            }

            // The view items are paired with select items by position, so the two counts must
            // match. For example, a view with three items and a select list with two links
            // nothing.
            if (viewInfo.Items.Count!=selectListItems.Length)
            {return;}
                          
            int index=0;
            foreach (ContextInfo ty in viewInfo.Items)
            {
                AssignmentNode2 item = selectListItems[index];
                        
                // Only resolved targets are linked. The view item at the same index then refers
                // to the end of the reference chain of that target's context.
                if (item.Target!=null && item.Target.IsResolved)
                { 
                    ty.MakeReferenceTo(item.Target.Info.EndReference);
                }
                            
                index++;
            }
        }

        /// <summary>
        /// Same positional linking as BindViewColumnReferences, applied to the indexed-view
        /// statement, with the query taken from a.Body.
        /// </summary>
        void BindIndexedViewColumnReferences(CreateViewStatement2 a)
        {   Scope = a.Scope;
        
            ContextInfo  viewInfo 
                = FindObjectByName(a.Name);

            if (viewInfo == null)
            { return;
            }
            
            BindSelectStatement(a.Body);

            QueryExpression2 body = a.Body.SelectClause.Body;

            AssignmentNode2[] selectListItems;

            if (body.Query != null)
            {
                selectListItems = body.Query.SelectClause.Nodes.ToArray();
            }
            else if (body.Inner4.Query != null)
            {
                selectListItems = body.Inner4.Query.SelectClause.Nodes.ToArray();
            }
            else
            {
                return;
            }

            if (viewInfo.Items.Count!=selectListItems.Length)
            {return;}
                          
            int index=0;
            foreach (ContextInfo ty in viewInfo.Items)
            {
                AssignmentNode2 item = selectListItems[index];
                        
                if (item.Target!=null && item.Target.IsResolved)
                { 
                    ty.MakeReferenceTo(item.Target.Info.EndReference);
                }
                            
                index++;
            }
        }

        /// <summary>
        /// Declares the view and derives its columns from the contexts produced by its query. A
        /// context that carries its own items contributes those items directly. A context with no
        /// parent is added as it is. A context that has a parent is wrapped in a new ViewColumn
        /// that references it, so the view owns its own column object while still pointing at the
        /// source.
        /// </summary>
        void BindViewDeclaration (CreateViewStatement3 a)
        {
            ContextInfo viewInfo
                = DeclareObjectAndEnterScope(a.Name, a, ContextType.View);
            try
            {
                ContextInfo column;
                QueryExpressionNode query = a.Select.SelectClause;

                foreach (ContextInfo context in GetContextsForQuery(query))
                {
                    if (context.Items.Count != 0)
                    {
                        viewInfo.AddItems(context.Items);
                    }
                    else if (context.Parent == null)
                    {
                        viewInfo.AddItem(context);
                    }
                    else
                    {
                        column = new ContextInfo(context.Name, ResolvedKind.Referenced, ContextType.ViewColumn, null);
                        column.MakeReferenceTo(context);
                        viewInfo.AddItem(column);
                    }
                }
            }
            finally
            {
                PopScope();
            }
        }

        /// <summary>
        /// Same column derivation as BindViewDeclaration, for the indexed-view statement. When the
        /// view uses hash distribution, each derived context is also matched by last name part
        /// against the hash column names.
        /// </summary>
        void BindIndexedViewDeclaration (CreateViewStatement2 a)
        {
            ContextInfo viewInfo
                = DeclareObjectAndEnterScope(a.Name, a, ContextType.View);
            try
            {
                ContextInfo column;
                QueryExpressionNode query = a.Body.SelectClause;
                ContextInfo[] contexts = GetContextsForQuery(query);

                foreach (ContextInfo context in contexts)
                {
                    if (context.Items.Count != 0)
                    {
                        viewInfo.AddItems(context.Items);
                    }
                    else if (context.Parent == null)
                    {
                        viewInfo.AddItem(context);
                    }
                    else
                    {
                        column = new ContextInfo(context.Name, ResolvedKind.Referenced, ContextType.ViewColumn, null);
                        column.MakeReferenceTo(context);
                        viewInfo.AddItem(column);
                    }

                    // For example, with hash columns [CustomerId] and a query producing CustomerId
                    // and Total, only the CustomerId context gets a ViewColumn reference built
                    // from the hash column name.
                    if (a.Options.GetDistributionType() == DistributionType.Hash)
                    {
                        SimpleName hashColumn
                            = a.Options.Columns.FirstOrDefault(name => name.FullName2.Name == context.Name.Name);

                        if (hashColumn != null)
                        {
                            ContextInfo reference = new ContextInfo(hashColumn, ResolvedKind.Referenced, ContextType.ViewColumn, null);
                            reference.MakeReferenceTo(context);
                        }
                    }
                }
            }
            finally
            {
                PopScope();
            }
        }

        /// <summary>
        /// Resolves the altered table and stops when it is unknown. The found context is declared
        /// in the current scope before any item is bound. ADD binds each constraint item against
        /// the table, SET SYSTEM_VERSIONING binds each storage item, the listed kinds bind nothing,
        /// and any other kind throws.
        /// </summary>
        void BindAlterTable(AlterTableStatement3 a)
        { ContextInfo tableInfo
                = ResolveObjectName(a.TableName, a);

            if (tableInfo == null)
            {
                return;
            }

            Scope.Declare(tableInfo);
                
            switch (a.GetAlterType())
                {
                    case AlterTableType.Add:
                    {
                        foreach (ConstraintNode2 tableItem in a.ConstraintItems)
                        {
                            BindAlterTableItem(tableItem, tableInfo);
                        }
                        break;
                    }
                    case AlterTableType.SetSystemVersioning:
                    {
                        a.StorageItems.ForEach(BindSystemVersioningOption);
                       
                        break;
                    }
                    
                    default:
                    {
                    throw new ArgumentOutOfRangeException();
                    }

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
                }
        }
        /// <summary>
        /// A missing Start name is allowed and binds nothing. Otherwise the name is resolved as an
        /// object name, and the result is not used further here.
        /// </summary>
        void BindSystemVersioningOption(PeriodDefinition a)
        {
            if (a.Start == null)
            {
                return;
            }

            ResolveObjectName(a.Start, a);
        }
        /// <summary>
        /// For a constraint item, the optional constraint name is declared first. FOREIGN KEY binds
        /// its local columns against the altered table and its referenced columns against the
        /// referenced table. PRIMARY KEY and UNIQUE bind their entries against the altered table. A
        /// period item binds its start and end columns. The listed item kinds bind nothing, and any
        /// other kind throws.
        /// </summary>
        void BindAlterTableItem(ConstraintNode2 a, ContextInfo info)
        {
            switch (a.GetTableItemType())
            { 
                case TableItemType.Constraint:
                {
                    AlterTableConstraint alter = a.Definition;

                    if (alter.ColumnRef!=null)
                    {
                        Scope.Declare(alter.ColumnRef, ContextType.Constraint, null);
                    }
                    switch (alter.GetConstraintType())
                    {
                        case AlterTableConstraintType.Check:
                        {
                            break;
                        }
                        case AlterTableConstraintType.Connection:
                        {
                            break;
                        }
                        case AlterTableConstraintType.Default:
                        {
                            break;
                        }
                        case AlterTableConstraintType.ForeignKey:
                        {
                            foreach (SimpleName column in alter.ColumnList)
                            {
                                BindColumnReference(column,info,ContextType.TableColumn);
                            }
                            // If the referenced table cannot be resolved, only the local columns
                            // are linked and the referenced column names stay unbound.
                            ContextInfo? info2 
                                = ResolveObjectName(alter.ReferencedTable, a);
                            
                            if (info2!=null)  
                            {
                                foreach (SimpleName column in alter.ReferencedColumns)
                                {
                                    BindColumnReference(column,info2,ContextType.TableColumn);
                                }  
                            }
                            break;   
                        }
                        case AlterTableConstraintType.PrimaryKey:
                        case AlterTableConstraintType.Unique:
                        {
                            foreach (ConstraintEntry column in alter.IndexOptions)
                            {
                                BindColumnReference(column.Constraint,info,ContextType.TableColumn);
                            }
                            break;   
                        }
                        default: throw new ArgumentOutOfRangeException();
                    }
                    break;
                }
                case TableItemType.PeriodForSystemTime:
                {
                    BindPeriodDefinition(a.Extra,info);
                    break;
                }
                default: throw new ArgumentOutOfRangeException();
                case TableItemType.AlterColumn: break;
                case TableItemType.ColumnDefinition: break;
                case TableItemType.ColumnSet: break;
                case TableItemType.Computed: break;
                case TableItemType.Index: break;
            }
        }
        /// <summary>
        /// Either side of the period may be absent, and each side is bound independently.
        /// </summary>
        void BindPeriodDefinition(PairNode10 period, ContextInfo info)
        {
            SimpleName? startTimeColumnName = period.Left;

            if (startTimeColumnName != null)
              BindColumnReference(startTimeColumnName,info,ContextType.TableColumn);
            
            SimpleName? endTimeColumnName   = period.Right;
            
            if (endTimeColumnName != null)
                BindColumnReference(endTimeColumnName  ,info,ContextType.TableColumn);
        }
        /// <summary>
        /// Always builds a Referenced context for the name. When the table has an item with the
        /// same last name part, the new context is made to refer to it. Otherwise it stays unlinked
        /// and the method returns silently.
        /// </summary>
        void BindColumnReference(INameNode columnName, ContextInfo tableInfo, ContextType type)
        { ContextInfo columnInfo 
                = new ContextInfo(columnName, ResolvedKind.Referenced, type, null);

            ContextInfo? alterInfo 
                = tableInfo.FindItem(columnName.FullName2.Name);

            if (alterInfo == null)
            {
                return;    
            }

            columnInfo. MakeReferenceTo(alterInfo);
        }
        /// <summary>
        /// Declares the index name when present. Rowstore index types bind their key columns, and
        /// columnstore types bind their include columns. Each name is matched by last name part
        /// against tableColumns, and unmatched names are skipped. Any other index type throws.
        /// </summary>
        void BindIndexDefinition(ContextInfo[] tableColumns, TableIndexDefinition a)
        {
            if (a.IdentifierName!=null)
            { Scope.Declare(a.IdentifierName.ObjectIdentifier, ContextType.Index, null);
            }
            
            switch (a.GetIndexType())
            {   case IndexType.Clustered:
                case IndexType.NonClustered:
                case IndexType.Spatial:
                case IndexType.Standard:
                case IndexType.Unique:
                case IndexType.Xml:
                {
                    foreach (ConstraintEntry keyColumn in a.KeyColumns)
                    {
                        ContextInfo? column
                            = tableColumns.Where(columnName => columnName.Name.Name == keyColumn.Constraint.FullName2.Name).FirstOrDefault();

                        if (column==null)
                        { continue;
                        }
                        DefineReference(keyColumn.Constraint,ContextType.TableColumn,a,column);
                    }
                    break;
                }
                case IndexType.ClusteredColumnstore:
                case IndexType.Columnstore:
                case IndexType.NonClusteredColumnstore:
                {
                    foreach (SimpleName includeColumn in a.IncludeColumns)
                    {
                        ContextInfo? column
                            = tableColumns.Where(columnName => columnName.Name.Name == includeColumn.FullName2.Name).FirstOrDefault();

                        if (column==null)
                        { continue;
                        }
                        DefineReference(includeColumn,ContextType.TableColumn,a,column);
                    }
                    break;
                }

              default: throw new ArgumentOutOfRangeException();
            }
        }
        /// <summary>
        /// Creates a Resolved TableColumn that keeps the definition node, and adds it to the table
        /// only when a table context exists. The caller receives the column context either way.
        /// ComputedExpression is registered as a collation context. For sparse columns,
        /// MaskFunction and SequenceName are registered as built-in constants.
        /// </summary>
        ContextInfo BindColumnDefinition(ContextInfo tableInfo, ColumnDefinitionNode2 a)
        { ContextInfo result
                    = new ContextInfo(       a.Name, ResolvedKind.Resolved, ContextType.TableColumn, a);

                tableInfo?.AddItem(result);

                BindNoOp(a.DataType);
                a. ComputedExpression?.RegisterContext(ResolvedKind.Collation,ContextType.Collation);
                
                if (a. GetIsSparse())
                {
                    a.MaskFunction      .RegisterContext(ResolvedKind.BuiltInConstant,ContextType.Constant);
                    a.SequenceName      .RegisterContext(ResolvedKind.BuiltInConstant,ContextType.Constant);
                }
                
                return result;
        }
        /// <summary>
        /// External-table counterpart of BindColumnDefinition. It builds the column from a.Column,
        /// sends DefaultValue through BindNoOp, and registers Extra as a collation context when it
        /// is present.
        /// </summary>
        ContextInfo BindExternalColumnDefinition(ContextInfo tableInfo, ColumnDefinitionNode7 a)
        { ContextInfo result
                = new ContextInfo       ( a.Column,ResolvedKind.Resolved,ContextType.TableColumn,a);
            
            tableInfo?.AddItem(result);

            BindNoOp(a.DefaultValue);
            a. Extra?.RegisterContext(ResolvedKind.Collation,ContextType.Collation);

            return result;
        }
        /// <summary>
        /// Binds the collation node of the column, then each column constraint in order.
        /// </summary>
        void BindColumnDetails(ColumnDefinitionNode2 a)
        {
            BindNode(a.Collation);
            a.Options.ForEach(BindColumnConstraint);
        }
        /// <summary>
        /// Declares the constraint name when one is given. Only DEFAULT binds an expression, namely
        /// the default value. The listed constraint types bind nothing, and any other type throws.
        /// </summary>
        void BindColumnConstraint(ColumnConstraintNode a)
        {
            if (a. Expression!=null)
            {
                Scope.Declare(a.Expression.ObjectIdentifier, ContextType.Constraint, null);
            }

            switch (a.GetConstraintType())
            {
                case ColumnConstraintType.Default:
                { 
                    BindNode(a.Reference.Option);
                    break;
                }
                
                default: throw new ArgumentOutOfRangeException();

                case ColumnConstraintType.Check:
                case ColumnConstraintType.ForeignKey:
                case ColumnConstraintType.Nullability:
                case ColumnConstraintType.PrimaryKey:
                case ColumnConstraintType.UniqueKey:
                { 
                    break;
                }
            }
        }
        /// <summary>
        /// Binds the referenced table name and then only the first referenced column. For
        /// REFERENCES Customer(Id, Region), only Id is linked. The column list must hold at least
        /// one name for the index access to succeed.
        /// </summary>
        void BindOwnedColumnReference(ForeignKeyConstraint a)
        {
            ContextInfo tableInfo
                = ResolveObjectName(a.ReferencedTable, a);

            DefineReference(a.ReferencedTable, ContextType.Table, a, tableInfo);

            SimpleName column = a.ReferencedColumns[0];

            DefineReference(column, ContextType.TableColumn, a, tableInfo?.FindItem(column.Name));
        }
        /// <summary>
        /// A null statement binds nothing. CTEs are bound first, so their names are declared in the
        /// current scope before the main query looks them up. The main query passes
        /// keepDeclarations as true, so the declarations of its top level survive the child scope.
        /// </summary>
        void BindSelectStatement(SelectStatement a)
        {
            if (a == null)
            {
                return;
            }

            BindWithClause(a.WithClause);
            BindQueryOptions(a.QueryOption);
            BindQueryExpression(a.SelectClause, true);
        }
        void BindWithClause(ListNode a)
        {
            if (a == null)
            {
                return;
            }

            // CTEs are declared one after another in the same scope, so each one is visible to the
            // queries of the CTEs that follow it.
            a.Items.ForEach(BindCommonTableExpression);
        }
        /// <summary>
        /// Declares the CTE name. An explicit column list adds DataSetColumn declarations as items
        /// first. The query is then bound with its declarations discarded, and its result contexts
        /// are appended only when there is no column list. For WITH c(x, y) AS (SELECT a, b ...),
        /// the CTE therefore ends up with the items x and y.
        /// </summary>
        void BindCommonTableExpression(KeyValueNode a)
        {
            ContextInfo cteInfo
                = Scope.Declare(a.Key, ContextType.CommonTableExpression, null);

            ContextInfo[] contexts;

            if (a.Extras.Count != 0)
            {
                foreach (SimpleName column in a.Extras)
                {
                    ContextInfo columnInfo = DefineDeclaration(column, ContextType.DataSetColumn, a);
                    cteInfo.AddItem(columnInfo);
                }
            }

            BindQueryExpression(a.Value, false);
            contexts = GetContextsForQuery(a.Value);
            if (a.Extras.Count == 0) cteInfo.AddItems(contexts);
        }
        /// <summary>
        /// Binds one query level in a child of the outer scope and restores the scope in finally,
        /// so a throw cannot leave the binder inside the child. Each item in Items is then bound in
        /// its own fresh child of the same outer scope. As a result, operands never see each
        /// other's declarations or those of the first query.
        /// </summary>
        void BindQueryExpression(QueryExpressionNode a, bool keepDeclarations)
        {
            Scope outerScope = Scope;
            Scope = outerScope.Enter();
            try
            {
                BindQueryBody(a.Body);

                if (a.Clause != null)
                {
                    BindExpressionList(a.Clause);
                }
            }
            finally
            {
                // LeaveWithDeclarations is used when the caller asked to keep the declarations,
                // which is the top-level select from BindSelectStatement. CTE bodies and operands
                // pass false and have their declarations discarded by Leave.
                Scope = keepDeclarations ? Scope.LeaveWithDeclarations() : Scope.Leave();
            }

            foreach (JoinClause2 item in a.Items)
            {
                Scope = outerScope.Enter();
                try
                {
                    BindQueryOperand(item);
                }
                finally
                {
                    Scope = Scope.Leave();
                }
            }
        }
        /// <summary>
        /// Binds the operand query with its own declarations discarded.
        /// </summary>
        void BindSetOperand(JoinClause2 a)
        {
            BindQueryExpression(a.Source, false);
        }
        void BindQueryOperand(JoinClause2 a)
        {
            BindQueryExpression(a.Source, false);
        }
        /// <summary>
        /// Recurses through Inner4 until it reaches a level that has a Query. Set operands in
        /// Clauses are bound on the way back out, so the innermost level's operands are bound
        /// first.
        /// </summary>
        void BindQueryBody(QueryExpression2 a)
        {
            if (a.Query != null)
            {
                BindQuerySpecification(a.Query);
            }
            else
            {
                BindQueryBody(a.Inner4);
            }

            a.Clauses.ForEach(BindSetOperand);
        }
        /// <summary>
        /// Binds the clauses in a fixed order: GroupByClause, HavingClause, the ORDER BY
        /// expressions and ComputeClause. Only after them are the select list items declared as
        /// ColumnAlias contexts, so those clauses are bound before the aliases exist in scope. The
        /// FROM condition is bound last, after the target below.
        /// </summary>
        void BindQuerySpecification(QuerySpecification a)
        {
            BindSelectItems(a.GroupByClause);
            BindWhereClause(a.HavingClause);

            if (a.OrderByClause != null)
            {
                foreach (GroupByItem item in a.OrderByClause.Items)
                {
                    BindNode(item.Expression);
                }
            }

            BindNode(a.ComputeClause);

            foreach (AssignmentNode2 item in a.SelectClause.Nodes)
            {
                BindSelectItem(item, ContextType.ColumnAlias);
            }

            // A non-null WhereClause is treated here as the name of a target table, which receives
            // this query's result contexts as items.
            FullyQualifiedNameNode target = a.WhereClause;

            if (target != null)
            {
                FullyQualifiedName targetName = target.FullName2;
                ContextInfo targetInfo = Scope.Find(targetName);

                // An unknown target is declared in the target scope as a TemporaryTable or a
                // Table, using IsTemporaryName. A known target is reused, and the contexts are
                // appended to its existing items.
                if (targetInfo == null)
                {
                    targetInfo = GetTargetScope().Declare(target.ObjectIdentifier, IsTemporaryName(targetName) ? ContextType.TemporaryTable : ContextType.Table, null);
                }

                targetInfo.AddItems(GetContextsForQuerySpecification(a));
            }

            BindNode(a.FromClause?.Condition);
        }
        /// <summary>
        /// Uses Master's scope when Master and its scope are set; otherwise uses the current scope.
        /// </summary>
        Scope GetTargetScope()
        {
            return Master?.Scope ?? Scope;
        }
        /// <summary>
        /// The value expression is bound before the alias is declared, so it cannot resolve to its
        /// own alias. A null target declares nothing, and a collation, when present, is bound last.
        /// </summary>
        void BindSelectItem(AssignmentNode2 a, ContextType type)
        {
            BindNode(a.Value);
            BindIdentifier(a.Name);
            Scope.DeclareIfNotNull(a.Target, type, null);

            if (a.Collation != null)
            {
                BindOptionalAttributes(a.Collation);
            }
        }
        
        /// <summary>
        /// Example: #stage has no parent part and starts with '#', so it is temporary. dbo.#stage
        /// has a parent part, and stage has no '#', so both are false.
        /// </summary>
        static bool IsTemporaryName(FullyQualifiedName objectName)
        {
             return !objectName.HasParent() && objectName.Name.StartsWith('#');       
        }
    }
}
