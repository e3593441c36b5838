/*
 * Represents a parsed CREATE TABLE statement as a tree node that owns its name, storage clauses,
 * table items and table options, and becomes the parent of each child when it is assigned. Table
 * items are one list that holds both column definitions and table-level constraints, told apart by
 * GetItemType. FindColumn, GetColumns and GetConstraints filter that list.
 * ConstraintsToAlterTables and GetMetadata walk it in source order and turn constraints into
 * scripted statements or seeding descriptors. ToDdlNoConstraints renders the statement through
 * StringOutput, and AcceptChildren passes the children to a visitor in a fixed order.
 */
using Parser.Base;
using Parser.Base.Interfaces.Ast;
using Parser.TSQL.Base.Ast;
using Parser.TSQL.SqlServer;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.CompilerServices;
using Parser.TSQL.Base;
using Meta;
using Meta.Seeder;
using Parser.Base.Binding;
using Util;

#nullable enable
/// <summary>
/// DeclaredName, ObjectType and Info all come from TableName or a constant, so TableName must be
/// set before this node is read as a declared object.
/// </summary>
internal sealed class CreateTableStatement7 : Statement, ICreateTable, IObjectDeclaration, ITableDescriptor
{
    private bool persisted;
    /// <summary>
    /// Both list fields stay null until their property is first read; the property then creates an
    /// OwnedList whose owner is this node.
    /// </summary>
    private OwnedList<ColumnDefinitionNode4>? tableItems;
    private OwnedList<TableOptionsNode4>? tableOptions;
    private FullyQualifiedNameNode? tableName;
    private RangePairNode? properties;
    private WrappedNode4? location;
    private GraphTypeNode2? fileGroup;
    private GraphTypeNode2? textImageFileGroup;
    private SimpleName? partition;

    public CreateTableStatement7(TextRange range) : base(range)
    {
    }
    ///< summary>Stores internal state.</summary>
    internal bool GetPersisted()
    {
        return persisted;
    }

    ///< summary>Updates internal state.</summary>
    internal void SetPersisted(bool value)
    {
        persisted = value;
    }

    ///< summary>Gets or sets the corresponding internal component.</summary>
    [Child] internal FullyQualifiedNameNode? TableName
    {
        get => tableName;
        set
        {
            tableName = value;
            // Assigning a node makes this statement its parent; a null value is stored with no
            // parent call, and the node held before is not changed.
            value?.SetParentNode(this);
        }
    }

    ///< summary>Gets or sets the corresponding internal component.</summary>
    [Child] internal RangePairNode? Properties
    {
        get => properties;
        set
        {
            properties = value;
            value?.SetParentNode(this);
        }
    }

    ///< summary>Gets or sets the corresponding internal component.</summary>
    [Child] internal WrappedNode4? Location
    {
        get => location;
        set
        {
            location = value;
            value?.SetParentNode(this);
        }
    }

    ///< summary>Gets or sets the corresponding internal component.</summary>
    [Child] internal GraphTypeNode2? FileGroup
    {
        get => fileGroup;
        set
        {
            fileGroup = value;
            value?.SetParentNode(this);
        }
    }

    ///< summary>Gets or sets the corresponding internal component.</summary>
    [Child] internal GraphTypeNode2? TextImageFileGroup
    {
        get => textImageFileGroup;
        set
        {
            textImageFileGroup = value;
            value?.SetParentNode(this);
        }
    }

    ///< summary>Gets or sets the corresponding internal component.</summary>
    [Child] internal SimpleName? Partition
    {
        get => partition;
        set
        {
            partition = value;
            value?.SetParentNode(this);
        }
    }

    ///< summary>Stores or accesses the owned child nodes.</summary>
    [Child] internal OwnedList<ColumnDefinitionNode4> TableItems
    {
        // The list is created on the first read, so reading an empty statement allocates it; later
        // reads return the same instance.
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get => tableItems ?? (tableItems = new OwnedList<ColumnDefinitionNode4>(this));
    }

    ///< summary>Stores or accesses the owned child nodes.</summary>
    [Child] internal OwnedList<TableOptionsNode4> TableOptions
    {
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get => tableOptions ?? (tableOptions = new OwnedList<TableOptionsNode4>(this));
    }

    /// <summary>
    /// The null-forgiving operator only silences the compiler: with TableName unset, DeclaredName
    /// returns null and Info throws NullReferenceException when it dereferences it.
    /// </summary>
    public IFullName DeclaredName => TableName!;
    public MetadataObjectType ObjectType => MetadataObjectType.Table;
    public ContextInfo Info => DeclaredName.Info;

    /// <summary>Column definition by name (first match).</summary>
    internal ColumnDefinitionNode2 FindColumn(string columnName)
    {
        // Keeps only column-definition items, takes each one's DefaultValue and returns the first
        // whose Name.Name matches columnName under EqInsensitive; First throws
        // InvalidOperationException when nothing matches, so callers must know the column exists.
        ColumnDefinitionNode2 found = TableItems.Where(c => c.GetItemType() == TableItemType.ColumnDefinition)
            .Select(c => c.DefaultValue)
            .First(c => c.Name.Name.EqInsensitive(columnName.AsSpan()));

        return found;
    }

    internal ColumnDefinitionNode2[] GetColumns()
    {
        // Same filter as FindColumn, copied into a new array in table-item order; a table with no
        // columns gives an empty array.
        return TableItems.Where(c => c.GetItemType() == TableItemType.ColumnDefinition).Select(c => c.DefaultValue).ToArray();
    }

    internal OptionedNode[] GetConstraints()
    {
        // Constraint items only, in source order; the explicit cast throws InvalidCastException
        // when an item's Options is not an OptionedNode, and a null Options becomes a null
        // element.
        return TableItems.Where(c => c.GetItemType() == TableItemType.Constraint).Select(c => (OptionedNode)c.Options!).ToArray();
    }

    /// <summary>
    /// True when GetObjectName4 of the table name starts with '#', so #orders gives true and orders
    /// gives false; throws NullReferenceException if TableName is unset.
    /// </summary>
    internal bool IsTempTable() => this.TableName!.GetObjectName4().StartsWith('#');

    public string ToDdlNoConstraints()
    {
        // A new StringOutput on each call keeps results independent; PrintCreateTable (table constraints left out) writes
        // this statement into it and ToString returns the collected text.
        Parser.TSQL.SqlServer.StringOutput p = new Parser.TSQL.SqlServer.StringOutput();
        p.PrintCreateTable(this);

        return p.ToString();
    }

    /// <summary>
    /// Primary, unique and foreign keys scripted as separate <c>ALTER TABLE</c> statements, each with its constraint kind.
    /// </summary>
    public IReadOnlyList<(string, Meta.Model.ConstraintType)> ConstraintsToAlterTables()
    {
        // A table with no items yields an empty list, never null.
        if (TableItems == null || TableItems.Count <= 0)
        {
            return [];
        }

        List<(string, Meta.Model.ConstraintType)> list = [];
        // Items are visited in source order, so the returned statements follow the order in which
        // the constraints were written; check constraints and other item kinds add nothing.
        foreach (ColumnDefinitionNode4 item in this.TableItems)
        {
            switch (item.GetItemType())
            {
                case TableItemType.ColumnDefinition:
                    ColumnDefinitionNode2? col = item.DefaultValue;
                    if (col != null)
                    {
                        // A column can carry several constraints, and each primary or unique one
                        // becomes its own entry, so a column declared PRIMARY KEY UNIQUE yields
                        // two statements.
                        foreach (ColumnConstraintNode cd in col.Options)
                        {
                            ColumnConstraintType cct = cd.GetConstraintType();
                            if (cct is ColumnConstraintType.UniqueKey or ColumnConstraintType.PrimaryKey)
                            {
                                // Rebuilds the column-level constraint as a table-level one. It
                                // keeps the constraint's own name from Expression if there is one,
                                // uses a single ConstraintEntry that names this column, and has no
                                // referenced or foreign-key columns. The statement targets this
                                // table and is scripted to text by itself.
                                string single = Parser.TSQL.SqlServer.StringOutput.ScriptStatements(new SingleItemList<IStatement>(AlterTableStatement3.Create(this.TableName!, [ConstraintNode2.CreateConstraint(AlterTableConstraint.CreateForeignKey(cd.GetConstraintType() == ColumnConstraintType.PrimaryKey ? AlterTableConstraintType.PrimaryKey : AlterTableConstraintType.Unique, cd.Expression?.ObjectIdentifier, null, true), new SingleItemList<ConstraintEntry>(ConstraintEntry.Create(FullyQualifiedNameNode.CreateFromObject(col.Name.Name), false)), Array.Empty<SimpleName>(), Array.Empty<SimpleName>())], AlterTableType.Constraint)));
                                var kind = cd.GetConstraintType() == ColumnConstraintType.PrimaryKey
    ? Meta.Model.ConstraintType.PrimaryKey
    : Meta.Model.ConstraintType.Unique;
                                list.Add((single, kind));
                            }
                        }
                    }
                    break;
                case TableItemType.Constraint:
                    TableConstraintNode? ctcA = item.Options;
                    // Only primary, unique and foreign keys are scripted; a check or other
                    // table-level constraint goes straight to the break.
                    if (ctcA != null && ctcA.GetConstraintType() is TableConstraintType.PrimaryKey or TableConstraintType.UniqueKey or TableConstraintType.ForeignKey)
                    {
                        switch (ctcA.GetConstraintType())
                        {
                            case TableConstraintType.ForeignKey:
                                var fk = ctcA as OptionedNode;
                                if (fk == null)
                                {
                                    // continue applies to the outer foreach, so this item is
                                    // skipped and the remaining items are still processed.
                                    continue;
                                }

                                // The foreign-key statement has no ConstraintEntry list; the
                                // referenced table, ReferencedColumns and ForeignKeyColumns all
                                // come from SecondOption and are passed in that order.
                                string tor = Parser.TSQL.SqlServer.StringOutput.ScriptStatements(new SingleItemList<IStatement>(AlterTableStatement3.Create(this.TableName!, [ConstraintNode2.CreateConstraint(AlterTableConstraint.CreateForeignKey(AlterTableConstraintType.ForeignKey, fk.Expression?.ObjectIdentifier, fk.SecondOption.ReferencedTable, true), Array.Empty<ConstraintEntry>(), fk.SecondOption.ReferencedColumns, fk.SecondOption.Columns)], AlterTableType.Constraint)));
                                list.Add((tor, Meta.Model.ConstraintType.ForeignKey));
                                break;
                            case TableConstraintType.PrimaryKey:
                                // The table-level key keeps its own Columns list, so a composite
                                // key on (a, b) stays one statement over both columns.
                                string stor = Parser.TSQL.SqlServer.StringOutput.ScriptStatements(new SingleItemList<IStatement>(AlterTableStatement3.Create(this.TableName!, [ConstraintNode2.CreateConstraint(AlterTableConstraint.CreateForeignKey(AlterTableConstraintType.PrimaryKey, ctcA.Expression?.ObjectIdentifier, null, true), ctcA.Columns, Array.Empty<SimpleName>(), Array.Empty<SimpleName>())], AlterTableType.Constraint)));
                                list.Add((stor, Meta.Model.ConstraintType.PrimaryKey));
                                break;
                            case TableConstraintType.UniqueKey:
                                // Built the same way as the primary key, with only the constraint
                                // type and the returned kind changed.
                                string ttor = Parser.TSQL.SqlServer.StringOutput.ScriptStatements(new SingleItemList<IStatement>(AlterTableStatement3.Create(this.TableName!, [ConstraintNode2.CreateConstraint(AlterTableConstraint.CreateForeignKey(AlterTableConstraintType.Unique, ctcA.Expression?.ObjectIdentifier, null, true), ctcA.Columns, Array.Empty<SimpleName>(), Array.Empty<SimpleName>())], AlterTableType.Constraint)));
                                list.Add((ttor, Meta.Model.ConstraintType.Unique));
                                break;
                        }
                    }
                    break;
            }
        }

        return list;
    }

    /// <summary>
    /// Descriptors of the table's primary, unique, foreign key and check constraints.
    /// Check constraints are included only when they resolve to a structured form.
    /// </summary>
    public IReadOnlyList<Meta.Seeder.TableDescriptor> GetMetadata()
    {
        if (TableItems == null || TableItems.Count <= 0)
        {
            return [];
        }

        var result = new List<Meta.Seeder.TableDescriptor>();
        // Walks the items in source order like ConstraintsToAlterTables, but also collects check
        // constraints; every descriptor fills its unused column arrays with empty arrays instead
        // of null, and only foreign keys set ReferencedTable.
        foreach (ColumnDefinitionNode4 item in TableItems)
        {
            switch (item.GetItemType())
            {
                case TableItemType.ColumnDefinition:
                    ColumnDefinitionNode2? col = item.DefaultValue;
                    if (col != null)
                    {
                        foreach (ColumnConstraintNode cd in col.Options)
                        {
                            // A column check is used only when it is a ColumnConstraint3 whose
                            // ConstraintName has a non-null Operand; that expression is resolved
                            // against the column's qualified name, and a null result or one
                            // without HasConstraint is dropped.
                            if (cd.GetConstraintType() == ColumnConstraintType.Check
                                && cd is ColumnConstraint3 { ConstraintName.Operand: { } be })
                            {
                                var chk = Parser.Omni.CheckConstraintResolver.Resolve(Api.TranslateExpression(be), col.Name.FullName2.AsQualified());
                                if (chk is { HasConstraint: true })
                                {
                                    result.Add(new Meta.Seeder.TableDescriptor { Type = Meta.Model.ConstraintType.Check, CheckConstraint = chk, ForeignKeyColumns = [], ReferencedColumns = [], PrimaryKeyColumns = [], UniqueColumns = [] } );
                                }
                            }
                            
                            // This test runs apart from the check branch; a constraint has only
                            // one type, so each column constraint adds at most one descriptor.
                            ColumnConstraintType cct = cd.GetConstraintType();
                            if (cct is ColumnConstraintType.UniqueKey or ColumnConstraintType.PrimaryKey)
                            {
                                // Puts the single column into PrimaryKeyColumns or UniqueColumns
                                // by constraint type; for example, a column Id declared PRIMARY
                                // KEY gives PrimaryKeyColumns [Id], UniqueColumns [] and Type
                                // PrimaryKey.
                                Meta.Seeder.TableDescriptor table = new()
                                {
                                    ForeignKeyColumns = [],
                                    ReferencedColumns = [],
                                    ReferencedTable = null,
                                    PrimaryKeyColumns = cd.GetConstraintType() == ColumnConstraintType.PrimaryKey ? [col.Name.FullName2.AsQualified()] : [],
                                    UniqueColumns = cd.GetConstraintType() == ColumnConstraintType.UniqueKey ? [col.Name.FullName2.AsQualified()] : [],
                                    Type = cd.GetConstraintType() switch
                                    {
                                        ColumnConstraintType.ForeignKey => Meta.Model.ConstraintType.ForeignKey,
                                        ColumnConstraintType.PrimaryKey => Meta.Model.ConstraintType.PrimaryKey,
                                        _ => Meta.Model.ConstraintType.Unique
                                    }
                                };
                                result.Add(table);
                            }
                        }
                    }
                    break;
                case TableItemType.Constraint:
                    // A table-level check needs an OptionedNode whose FirstOption has a non-null
                    // Operand; it is resolved with no column name and kept only if the resolver
                    // returns a result with HasConstraint.
                    if (item.Options != null && item.Options.GetConstraintType() == TableConstraintType.Check && item.Options is OptionedNode ccd && ccd.FirstOption is { Operand: { } expr })
                    {
                        var chk = Parser.Omni.CheckConstraintResolver.ResolveTableLevel(Api.TranslateExpression(expr));
                        if (chk != null && chk.HasConstraint)
                        {
                            result.Add(new Meta.Seeder.TableDescriptor { Type = Meta.Model.ConstraintType.Check, CheckConstraint = chk, ForeignKeyColumns = [], ReferencedColumns = [], PrimaryKeyColumns = [], UniqueColumns = [] });
                        }
                    }else if (item.Options != null && item.Options.GetConstraintType() is TableConstraintType.PrimaryKey or TableConstraintType.UniqueKey or TableConstraintType.ForeignKey)
                    {
                        switch (item.Options.GetConstraintType())
                        {
                            case TableConstraintType.ForeignKey:
                                var fk = item.Options as OptionedNode;
                                if (fk == null)
                                {
                                    // As in ConstraintsToAlterTables, this skips only this item
                                    // and lets the outer loop go on.
                                    continue;
                                }

                                // Each name is turned into its qualified form: ForeignKeyColumns
                                // and ReferencedColumns come from SecondOption, ReferencedTable
                                // comes from its table name, and PrimaryKeyColumns comes from the
                                // constraint's own Columns entries.
                                TableDescriptor dc = new TableDescriptor { ForeignKeyColumns = fk.SecondOption.Columns.Select(a => a.FullName2.AsQualified()).ToArray(), ReferencedColumns = fk.SecondOption.ReferencedColumns.Select(a => a.FullName2.AsQualified()).ToArray(), ReferencedTable = fk.SecondOption.ReferencedTable.FullName2.AsQualified(), PrimaryKeyColumns = item.Options.Columns.Select(a => a.Constraint.FullName2.AsQualified()).ToArray(), UniqueColumns = [], Type = Meta.Model.ConstraintType.ForeignKey };
                                result.Add(dc);
                                break;
                            case TableConstraintType.PrimaryKey:
                                // Column order is kept, so a key declared on (a, b) gives
                                // PrimaryKeyColumns [a, b].
                                TableDescriptor c = new TableDescriptor { ForeignKeyColumns = [], ReferencedColumns = [], ReferencedTable = null, PrimaryKeyColumns = item.Options.Columns.Select(a => a.Constraint.FullName2.AsQualified()).ToArray(), UniqueColumns = [], Type = Meta.Model.ConstraintType.PrimaryKey };
                                result.Add(c);
                                break;
                            case TableConstraintType.UniqueKey:
                                var dd = new TableDescriptor { ForeignKeyColumns = [], ReferencedColumns = [], ReferencedTable = null, UniqueColumns = item.Options.Columns.Select(a => a.Constraint.FullName2.AsQualified()).ToArray(), PrimaryKeyColumns = [], Type = Meta.Model.ConstraintType.Unique };
                                result.Add(dd);
                                break;
                        }
                    }
                    break;
            }
        }

        return result;
    }

    /// <summary>
    /// Looked up through StringResolver with a fixed key on every read; the value is not cached
    /// here.
    /// </summary>
    public override string NodeName => 
StringResolver.GetString(-322514811);

    /// <summary>
    /// Child nodes in order: table name, properties, location, file groups,
    /// partition, table items, then table options.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (TableName != null)
            visitor.Visit(TableName);
        if (Properties != null) { visitor.Visit(Properties); }
        if (Location != null) { visitor.Visit(Location); }
        if (FileGroup != null)
        {
            visitor.Visit(FileGroup);
        }

        if (TextImageFileGroup != null)
        {
            visitor.Visit(TextImageFileGroup);
        }

        if (Partition != null)
        {
            visitor.Visit(Partition);
        }

        // Reading TableItems and TableOptions here creates their lists if they are absent; null
        // entries inside a list are skipped.
        if (this.TableItems != null)
        {
            foreach (ColumnDefinitionNode4 child in this.TableItems)
            {
                if (child != null) { visitor.Visit(child); }
            }
        }

        if (this.TableOptions != null)
        {
            foreach (TableOptionsNode4 child in this.TableOptions)
            {
                if (child != null) { visitor.Visit(child); }
            }
        }
        // The base class visits its own children after all of this node's children.
        base.AcceptChildren(ref visitor);
    }
}
