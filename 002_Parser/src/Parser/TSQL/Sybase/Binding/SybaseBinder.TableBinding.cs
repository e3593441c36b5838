/*
 * Binds table alterations, constraints, indexes, column definitions, query expressions with their
 * common table expressions, and variable or cursor declarations to symbols in the binder's shared
 * Scope property. Table-level methods first resolve or receive an owner ContextInfo, then link
 * column names to that owner's items through FindItem or MatchesName. When nothing matches, they
 * either leave the name alone or create an unlinked Reference context. Query binding swaps Scope
 * for a child scope with Enter and restores it in finally blocks, so each Enter is paired with
 * Leave or LeaveWithDeclarations even when binding throws. Declaration binding reports a semantic
 * error when a variable name is already declared in the current Scope.
 */
using System;
using System.Linq;
using Meta;
using Parser.Base;
using Parser.Base.Binding;
using Parser.TSQL.Base;
using ColumnConstraintType = Parser.TSQL.Base.ColumnConstraintType;
using IndexType = Parser.TSQL.Base.IndexType;
using TableConstraintType = Parser.TSQL.Base.TableConstraintType;
using TypeType = Parser.Omni.TypeType;
using Parser.TSQL.Base.Ast;
using Parser.Omni;
using Util.Extensions;

namespace Parser.TSQL.Sybase.Binding;

public partial class SybaseBinder
{
    #region TABLE BINDING

    /// <summary>
    /// Returns without binding any item when the target table does not resolve, because every
    /// column lookup below needs the owner's items. The owner is declared in the current Scope
    /// before the items are bound. Alter types listed with a bare break bind nothing further. Any
    /// unlisted AlterTableType value throws ArgumentOutOfRangeException, so a new value needs a
    /// case here.
    /// </summary>
    void ApplyAlterTable( AlterTableStatement3 a)
        {
            var owner = BindNameReference( a.TableName, a);
            if (owner == null) return;
            Scope.Declare( owner);
            switch (a.GetAlterType())
            {
                case AlterTableType.Add:
                    foreach (ConstraintNode2 item in a.ConstraintItems) BindAlterTableAddItem( item, owner);
                    break;
                case AlterTableType.Constraint:
                    // Names in ColumnItems are resolved as runtime constraint objects, not as
                    // columns of the owner.
                    a.ColumnItems.ForEach( name => ResolveNameAs( name, ResolvedKind.RuntimeObject, ContextType.Constraint));
                    break;
                case AlterTableType.Drop:
                    a.PartitionItems.ForEach( BindAlterTableDropItem);
                    break;
                case AlterTableType.SetSystemVersioning:
                    a.StorageItems.ForEach( BindSystemVersioning);
                    break;
                case AlterTableType.AlterColumn:
                case AlterTableType.SetFileStreamOn:
                case AlterTableType.EnableTrigger:
                case AlterTableType.DisableTrigger:
                case AlterTableType.SetFileTableDirectory:
                case AlterTableType.DisableFileTableNamespace:
                case AlterTableType.RebuildPartition:
                case AlterTableType.SetLockEscalation:
                case AlterTableType.SetDataDeletion:
                case AlterTableType.EnableChangeTracking:
                case AlterTableType.DisableChangeTracking:
                case AlterTableType.SwitchPartition:
                case AlterTableType.SetRemoteDataArchive:
                case AlterTableType.EnableFileTableNamespace:
                    break;
                default:
                    throw new ArgumentOutOfRangeException();
            }
        }

    /// <summary>
    /// Dropping a column or a system-time period leaves the name unbound here, and an unlisted drop
    /// item type throws.
    /// </summary>
    void BindAlterTableDropItem( AlterTableDropStatement d)
    {
        // sql server grammar mandates that constraint dropping
        // identifiers (if present) get resolved to constraints
        switch( d.GetDropItemType())
        {
            case AlterTableDropItemType.DropConstraint:
                ResolveNameAs( d.Action, ResolvedKind.RuntimeObject, ContextType.Constraint);
                break;
            case AlterTableDropItemType.DropColumn:
            case AlterTableDropItemType.DropPeriodForSystemTime:
                break;
            default:
                throw new ArgumentOutOfRangeException();
        }
    }

    void BindSystemVersioning( PeriodDefinition a)
    {
        // A period with no Start is skipped. Otherwise only Start is resolved as a target
        // reference, and the returned context is discarded.
        if( a.Start == null)
            return;
        BindNameReference( a.Start, a);
    }

    /// <summary>
    /// The cast requires each add item to be a WrapperNode3 at runtime; otherwise it throws
    /// InvalidCastException.
    /// </summary>
    void BindAlterTableAddItem( ConstraintNode2 a, ContextInfo owner)
        => BindTableItem( (WrapperNode3)a, owner);

    /// <summary>
    /// Only constraints and system-time periods bind names here. The owner supplies the items that
    /// constraint column names are looked up in.
    /// </summary>
    void BindTableItem( WrapperNode3 a, ContextInfo owner)
    {
        switch( a.GetTableItemType())
        {
            case TableItemType.Constraint:
            {
                var c = a.Definition;
                // A non-null ColumnRef is declared in the current Scope as a Constraint with no
                // node attached, before the constraint body is bound.
                if( c.ColumnRef != null)
                    Scope.Declare( c.ColumnRef, ContextType.Constraint, null);
                switch( c.GetConstraintType())
                {
                    case AlterTableConstraintType.Connection:
                        break;
                    case AlterTableConstraintType.Check:
                        BindNode( c.DefaultExpression);
                        break;
                    case AlterTableConstraintType.Default:
                        BindColumnReference( c.IndexColumn, owner, ContextType.TableColumn);
                        BindNode( c.FilterExpression);
                        break;
                    case AlterTableConstraintType.ForeignKey:
                        foreach( var ic in c.ColumnList)
                            BindColumnReference( ic, owner, ContextType.TableColumn);
                        // Referenced columns are looked up in the referenced table's items, not in
                        // the owner's. If the referenced table does not resolve, they stay
                        // unbound.
                        ContextInfo colInfoFk = BindNameReference( c.ReferencedTable, a);
                        if( colInfoFk != null)
                        {
                            foreach( var ic in c.ReferencedColumns)
                                BindColumnReference( ic, colInfoFk, ContextType.TableColumn);
                        }
                        break;
                    case AlterTableConstraintType.PrimaryKey:
                    case AlterTableConstraintType.Unique:
                        foreach( var ic in c.IndexOptions)
                            BindColumnReference( ic.Constraint, owner, ContextType.TableColumn);
                        break;
                    default:
                        throw new ArgumentOutOfRangeException();
                }

                break;
            }
            case TableItemType.PeriodForSystemTime:
                BindPeriodForSystemTime( a.Extra, owner);
                break;
            case TableItemType.AlterColumn:
            case TableItemType.ColumnDefinition:
            case TableItemType.ColumnSet:
            case TableItemType.Computed:
            case TableItemType.Index:
                break;
            default:
                throw new ArgumentOutOfRangeException();
        }
    }

    /// <summary>
    /// Always creates a Reference context for id, then links it to the owner item named by
    /// id.FullName2.Name. When no item has that name, the reference stays unlinked instead of
    /// failing.
    /// </summary>
    void BindColumnReference( INameNode id, ContextInfo owner, ContextType contextType)
    {
        var _ = new ContextInfo( id, ResolvedKind.Reference, contextType, null);
        var colRef = owner.FindItem( id.FullName2.Name);
        if( colRef == null)
            return;
        _.MakeReferenceTo( colRef);
    }

    /// <summary>
    /// A named index is declared as ContextType.Index before its columns are bound. Each column is
    /// linked to the first owner context that MatchesName accepts.
    /// </summary>
    void BindIndex( ContextInfo[] owner, TableIndexDefinition a)
    {
        if( a.IdentifierName != null)
            Scope.Declare( a.IdentifierName.ObjectIdentifier, ContextType.Index, null);

        switch( a.GetIndexType())
        {
            case IndexType.Clustered:
            case IndexType.NonClustered:
            case IndexType.Spatial:
            case IndexType.Standard:
            case IndexType.Unique:
            case IndexType.Xml:
                foreach( var i in a.KeyColumns)
                {
                    // The foreach with an immediate break acts like FirstOrDefault: only the first
                    // matching owner context gets the reference, so a column is never linked
                    // twice.
                    foreach( var info in owner.Where( o => MatchesName( o, i.Constraint)))
                    {
                        DefineReference( i.Constraint, ContextType.TableColumn, a, info);
                        break;
                    }
                }
                break;
            case IndexType.ClusteredColumnstore:
            case IndexType.Columnstore:
            case IndexType.NonClusteredColumnstore:
                foreach( var col in a.IncludeColumns)
                {
                    foreach( var info in owner.Where( o => MatchesName( o, col)))
                    {
                        DefineReference( col, ContextType.TableColumn, a, info);
                        break;
                    }
                }
                break;
            case IndexType.NonClusteredHash:
                foreach( var idx in a.FilterColumns)
                {
                    foreach( var info in owner.Where( o => MatchesName( o, idx)))
                    {
                        DefineReference( idx, ContextType.TableColumn, a, info);
                        break;
                    }
                    // This call sits inside the loop and runs once per filter column. With three
                    // filter columns the tail is bound three times, and with none it is not bound
                    // at all.
                    BindNode( a.Tail);
                }
                break;
            default:
                throw new ArgumentOutOfRangeException();
        }

        // Options are matched against the owner contexts in the same first-match way, for every
        // index type.
        foreach( var idx in a.Options)
        {
            foreach( var info in owner.Where( o => MatchesName( o, idx)))
            {
                DefineReference( idx, ContextType.TableColumn, a, info);
                break;
            }
        }
    }

    /// <summary>
    /// A named constraint is declared as ContextType.Key. Primary key, unique key and foreign key
    /// local columns are each linked to the first owner context that MatchesName accepts.
    /// </summary>
    void BindTableConstraint( ContextInfo[] owner, OptionedNode a)
    {
        var constraintName = a.Expression;
        if( constraintName != null)
            Scope.Declare( constraintName.ObjectIdentifier, ContextType.Key, null);

        switch( a.GetConstraintType())
        {
            case TableConstraintType.PrimaryKey:
            case TableConstraintType.UniqueKey:
                foreach( var idx in a.Columns)
                {
                    foreach( var info in owner.Where( o => MatchesName( o, idx.Constraint)))
                    {
                        DefineReference( idx.Constraint, ContextType.TableColumn, a, info);
                        break;
                    }
                }
                break;
            case TableConstraintType.ForeignKey:
                var refInfo = BindNameReference( a.SecondOption.ReferencedTable, a);
                // When the referenced table neither resolves now nor was resolved before, a bare
                // Table reference context is still created, so the name gets a Reference context
                // even with no target.
                if( refInfo == null && a.SecondOption.ReferencedTable != null
                                    && !a.SecondOption.ReferencedTable.IsResolved)
                    new ContextInfo( a.SecondOption.ReferencedTable, ResolvedKind.Reference, ContextType.Table, null);
                foreach( var idx in a.SecondOption.Columns)
                {
                    var colRef = owner.FirstOrDefault( o => MatchesName( o, idx));
                    if( colRef != null)
                        DefineReference( idx, ContextType.TableColumn, a, colRef);
                }
                foreach( var i in a.SecondOption.ReferencedColumns)
                {
                    // If refInfo is null, every referenced column takes the else branch. A column
                    // that is already resolved gets no new context.
                    var r = refInfo?.FindItem( i.Name);
                    if( r != null)
                        DefineReference( i, ContextType.TableColumn, a, r);
                    else if( !i.IsResolved)
                        new ContextInfo( i, ResolvedKind.Reference, ContextType.TableColumn, null);
                }
                break;

            case TableConstraintType.Check:
                BindNode( a.FirstOption.Operand);
                break;
            default:
                throw new ArgumentOutOfRangeException();
        }
        // FourthOption, when present, goes to DeclareAliasPair after the constraint body, whatever
        // the constraint type.
        if( a.FourthOption != null)
            DeclareAliasPair( a.FourthOption);
    }

    /// <summary>
    /// When ResolveDataType does not return a TypeContextInfo, a type is built here. With no data
    /// type node it comes from c.Collation via GetMetaDataType. Otherwise it comes from the
    /// omni type, with precision and scale read from the first and second child. For example,
    /// children holding 10 and 2 yield precision 10 and scale 2.
    /// </summary>
    ContextInfo BindTableDefinition( ContextInfo target, ColumnDefinitionNode2 c)
    {
        // The Sybase parser gives its column types as DataTypeSpec nodes.
        var dataType = c.DataType as DataTypeSpec;
        ContextInfo columnType = BindDataType( dataType);
        if( columnType is not TypeContextInfo)
        {
            MetaDataType metaType;
            if( dataType == null)
                metaType = GetMetaDataType( c.Collation);
            else
            {
                var omniType = AstConverter.ToOmniType( dataType.GetDataType());
                // An absent child yields null precision or scale. The explicit cast to int? drops
                // any fractional part.
                int? precision = (int?)dataType.FirstChild?.AsDecimalValue();
                int? scale = (int?)dataType.SecondChild?.AsDecimalValue();
                metaType = new MetaDataType( omniType, precision, scale, dataType.FirstName?.FullName2);
            }

            // If no meta type results, columnType is null and the member is created untyped. The
            // type name falls back to an empty string only when dataType is null.
            columnType = metaType == null
                ? null
                : new TypeContextInfo( new FullyQualifiedName( dataType?.GetDataType().ToString() ?? string.Empty, false),
                    ResolvedKind.Declaration, TypeType.BaseTypeDerivation, metaType.Type, metaType.Precision, metaType.Scale, null);
        }

        // The member is returned even when target is null, so callers without an owner still get
        // the declaration context.
        var member = new MemberContextInfo( c.Name, ResolvedKind.Declaration,
            columnType as TypeContextInfo,
            ContextType.TableColumn, c, null);

        target?.AddItem( member);
        c.ComputedExpression?.RegisterContext( ResolvedKind.Collation, ContextType.Collation);
        // Only sparse columns register MaskFunction and SequenceName, both as built-in constants.
        if( c.GetIsSparse())
        {
            c.MaskFunction.RegisterContext( ResolvedKind.BuiltInConstant, ContextType.Constant);
            c.SequenceName.RegisterContext( ResolvedKind.BuiltInConstant, ContextType.Constant);
        }

        return member;
    }

    /// <summary>
    /// Computed columns get an untyped Declaration context. DefaultValue is bound as a data type
    /// reference, and Extra, if present, is registered as a collation.
    /// </summary>
    ContextInfo BindComputedColumn( ContextInfo target, ColumnDefinitionNode7 c)
    {
        var member = new ContextInfo( c.Column, ResolvedKind.Declaration,
            ContextType.TableColumn, c);
        target?.AddItem( member);
        BindDataTypeNode( c.DefaultValue);
        c.Extra?.RegisterContext( ResolvedKind.Collation, ContextType.Collation);
        return member;
    }

    void BindTableColumns( ColumnDefinitionNode2 a)
    {
        BindNode( a.Collation);
        a.Options.ForEach( BindColumnConstraintEntry);
    }

    /// <summary>
    /// The cast requires each constraint entry to be a ColumnConstraint3 at runtime; otherwise it
    /// throws InvalidCastException.
    /// </summary>
    void BindColumnConstraintEntry( ColumnConstraintNode a)
        => BindColumnConstraint( (ColumnConstraint3)a);

    /// <summary>
    /// A named constraint is declared as Constraint before its body is bound. Nullability, primary
    /// key and unique key constraints bind nothing else.
    /// </summary>
    void BindColumnConstraint( ColumnConstraint3 a)
    {
        if( a.Expression != null)
            Scope.Declare( a.Expression.ObjectIdentifier, ContextType.Constraint, null);

        switch( a.GetConstraintType())
        {
            case ColumnConstraintType.ForeignKey:
                BindForeignKey( a.CheckExpression);
                break;
            case ColumnConstraintType.Check:
                BindNode( a.ConstraintName.Operand);
                break;
            case ColumnConstraintType.Default:
                BindNode( a.Reference.Option);
                break;
            case ColumnConstraintType.Nullability:
            case ColumnConstraintType.PrimaryKey:
            case ColumnConstraintType.UniqueKey:
                break;
            default:
                throw new ArgumentOutOfRangeException();
        }
    }

    /// <summary>
    /// Uses the same fallback as the foreign key case of BindTableConstraint: an unresolved
    /// referenced table still gets a Table reference context. Referenced columns are linked only
    /// when the table resolves and has an item with that name.
    /// </summary>
    void BindForeignKey( ForeignKeyConstraint a)
    {
        var refInfo = BindNameReference( a.ReferencedTable, a);
        if( refInfo == null && a.ReferencedTable != null
                            && !a.ReferencedTable.IsResolved)
            new ContextInfo( a.ReferencedTable, ResolvedKind.Reference, ContextType.Table, null);
        foreach( var i in a.ReferencedColumns)
        {
            var r = refInfo?.FindItem( i.Name);
            if( r != null)
                DefineReference( i, ContextType.TableColumn, a, r);
            else if( !i.IsResolved)
                new ContextInfo( i, ResolvedKind.Reference, ContextType.TableColumn, null);
        }
    }
    #endregion TABLE BINDING

    #region QUERY BINDING

    /// <summary>
    /// The CTE list is bound first, so its declarations exist in Scope when the main query is
    /// bound. The main query keeps its declarations after its scope is left; CTE bodies do not.
    /// </summary>
    void BindOutputClause( SelectStatement a)
    {
        if( a == null)
            return;
        BindDataSets( a.WithClause);
        BindQueryOptions( a.QueryOption);
        BindQueryBlock( a.SelectClause, true);
    }

    void BindDataSets( ListNode a)
    {
        if( a == null)
            return;
        a.Items.ForEach( BindCteDefinition);
    }

    void BindCteDefinition( KeyValueNode a)
    {
        // The CTE name is declared before its body is bound. Explicit column names become
        // DataSetColumn declarations. Without them, the columns come from
        // BuildQueryContexts over the body.
        var cte = Scope.Declare( a.Key, ContextType.CommonTableExpression, null);
        if( a.Extras.Count != 0)
        {
            foreach( var column in a.Extras)
                cte.AddItem( DefineDeclaration( column, ContextType.DataSetColumn, a));
        }
        else
            cte.AddItems( BuildQueryContexts( a.Value));
        // The body is bound in a child scope whose declarations are discarded on leaving.
        BindQueryBlock( a.Value, false);
    }

    /// <summary>
    /// The body and column list are bound in one child of the outer scope. Each item in a.Items
    /// then gets its own fresh child of the same outer scope, so declarations from one term are not
    /// visible in the next. keepDeclarations applies only to the body's scope.
    /// </summary>
    void BindQueryBlock( QueryExpressionNode a, bool keepDeclarations)
    {
        var outer = Scope;
        Scope = outer.Enter();
        try
        {
            BindQueryBody( a.Body);
            if( a.Clause != null)
                BindSelectItems( a.Clause);
        }
        finally
        {
            Scope = keepDeclarations ? Scope.LeaveWithDeclarations() : Scope.Leave();
        }
        foreach( var term in a.Items)
        {
            Scope = outer.Enter();
            try
            {
                BindQueryTerm( term);
            }
            finally
            {
                Scope = Scope.Leave();
            }
        }
    }

    void BindQueryTerm( JoinClause2 a)
        => BindQueryBlock( a.Source, false);

    /// <summary>
    /// Recurses through Inner4 until a node with Query is found. Clauses are then bound as query
    /// terms on the way back, innermost level first.
    /// </summary>
    void BindQueryBody( QueryExpression2 a)
    {
        if( a.Query != null)
            BindQuerySpecification( a.Query);
        else
            BindQueryBody( a.Inner4);
        a.Clauses.ForEach( BindQueryTerm);
    }

    /// <summary>
    /// The select list is bound after the grouping, filtering and ordering items. The FromClause
    /// expression is bound last, after any target table built from WhereClause has been declared.
    /// </summary>
    void BindQuerySpecification( QuerySpecification a)
    {
        BindJoinList( a.GroupByClause);
        BindWhereClause( a.HavingClause);
        if( a.OrderByClause != null)
        {
            foreach( var item in a.OrderByClause.Items)
            {
                BindNode( item.Expression);
                var order = item.Order;
                if( order != null)
                    BindNodes( order.Items);
                var filter = item.Filter;
                if( filter != null)
                {
                    // Filter items are nested three levels deep, and every expression in every
                    // inner list is bound.
                    foreach( var list in filter.Items)
                        foreach( var expressions in list.Items)
                            BindNodes( expressions.Items);
                }
            }

            var groupingSets = a.OrderByClause.HavingClause;
            if( groupingSets != null)
            {
                foreach( var set in groupingSets.Items)
                {
                    foreach( var i in set.Items)
                    {
                        BindNodes( i.Members);
                        var expression = i.Expression;
                        if( expression != null)
                        {
                            foreach( var column in expression.Items)
                                BindNodes( column.Expressions);
                        }
                        var alias = i.Alias;
                        if( alias != null)
                        {
                            foreach( var column in alias.Names)
                                BindNodes( column.Expressions);
                        }
                    }
                }
            }
        }
        BindNode( a.ComputeClause);
        foreach( var item in a.SelectClause.Nodes)
            BindSelectItem( item, ContextType.ColumnAlias);

        // WhereClause is used here as a target table name. A name with no parent that starts with
        // # counts as a temporary table. An existing symbol with that name is reused; otherwise
        // the name is declared in the target scope. Either way, the symbol receives the query's
        // column contexts.
        var into = a.WhereClause;
        if( into != null)
        {
            var name = into.FullName2;
            var type = IsTemporaryTableName( name) ? ContextType.TemporaryTable : ContextType.Table;
            ( Scope.Find( name) ?? GetDeclarationScope().Declare( into.ObjectIdentifier, type, null)).AddItems( BuildQuerySpecContexts( a));
        }
        BindNode( a.FromClause?.Condition);
    }

    /// <summary>
    /// Falls back to the current Scope when Master or its Scope is null.
    /// </summary>
    Scope GetDeclarationScope()
        => Master?.Scope ?? Scope;

    /// <summary>
    /// The value is bound before the name is resolved and the target alias is declared, so the
    /// alias is not yet in Scope while its own expression is bound.
    /// </summary>
    void BindSelectItem( AssignmentNode2 a, ContextType contextType)
    {
        BindNode( a.Value);
        BindIdentifier( a.Name);
        Scope.DeclareIfNotNull( a.Target, contextType, null);
        if( a.Collation != null)
            BindObjectName( a.Collation);
    }

    /// <summary>
    /// For example, #tmp with no parent counts as temporary, while a name with a parent and the
    /// same last part does not.
    /// </summary>
    static bool IsTemporaryTableName( FullyQualifiedName name)
        => !name.HasParent() && name.Name.StartsWith( '#');
    #endregion QUERY BINDING

    #region DECLARATION BINDING

    /// <summary>
    /// Cursor declarations bind their statement block after declaring the cursor name. Variable
    /// declarations report a duplicate name but still declare the variable again and continue
    /// binding it.
    /// </summary>
    void BindDeclareStatement( DeclareVariableStatement a)
    {
        switch( a.GetDeclareType())
        {
            case DeclareType.Cursor:
                Scope.Declare( a.Target, ContextType.Cursor, null);
                BindStatementBlock( a.Value);
                break;
            case DeclareType.Variables:
                a.Declarations.ForEach( declaration =>
                {
                    // The error text is the resolved string followed directly by the identifier.
                    if( Scope.HasDeclaration( declaration.Identifier))
                        AddError( new SemanticError( $"{StringResolver.GetString( -322668014)}{declaration.Identifier}", declaration.TextRange));

                    var variable = Scope.Declare( declaration.Identifier, ContextType.Variable, declaration);
                    var dataType = (DataTypeSpec)declaration.DataType;
                    // A table-typed variable gets one item per ColumnDefinition argument, resolved
                    // from its DefaultValue. User-defined types add the type's items only when the
                    // name resolves to a Type context. Other data types add no items.
                    switch( dataType.GetDataType())
                    {
                        case DataType.Table:
                            foreach( var column in dataType.Columns
                                         .Where( item => item.GetItemType() == TableItemType.ColumnDefinition)
                                         .Select( item => item.DefaultValue))
                            {
                                variable.AddItem( BindDeclaration( column));
                            }
                            foreach( OptionedNode constraint in dataType.Columns
                                         .Where( item => item.GetItemType() == TableItemType.Constraint)
                                         .Select( item => item.Options))
                            {
                                // The first loop finishes before any constraint is bound, so the
                                // snapshot from ToArray holds every column, and constraint columns
                                // are matched only against those items.
                                BindTableConstraint( variable.Items.ToArray(), constraint);
                            }
                            break;
                        case DataType.UserDefined:
                            var type = FindObjectByName( dataType.FirstName);
                            if( type != null && type.Type == ContextType.Type)
                            {
                                DefineReference( dataType.FirstName, ContextType.Type, declaration, type);
                                variable.AddItems( type.Items);
                            }
                            break;
                    }
                    // The initial value is bound after the variable and its items are declared.
                    BindNode( declaration.Value);
                });
                break;
            default:
                throw new ArgumentOutOfRangeException();
        }
    }

    /// <summary>
    /// A null block is ignored. Scope switches to the scope stored on a.Name only after
    /// BindStatementBody, so the items are bound inside the block's scope. The caller's scope is
    /// restored in finally even if binding throws.
    /// </summary>
    void BindStatementBlock( StatementBlock6 a)
    {
        if( a == null)
            return;
        var outer = Scope;
        try
        {
            BindStatementBody( a.Name);
            Scope = a.Name.Scope;
            BindIdentifiers( a.Items);
        }
        finally
        {
            Scope = outer;
        }
    }
    /// <summary>
    /// A constraint's ON clause: the file group is declared, and the partition column when given.
    /// </summary>
    void DeclareAliasPair( RangePairNode pair)
    {
        Scope.Declare( pair.Upper, ContextType.FileGroup);
        if( pair.Lower != null)
            Scope.Declare( pair.Lower, ContextType.PartitionColumn);
    }

    #endregion DECLARATION BINDING
}
