/*
 * The T-SQL node CreateTableStatement4, moved out of SybaseAstStatement.cs as it stood there: it
 * needs the Sybase printer, while the Teradata and other nodes of that file do not.
 * DeclareVariableStatement, moved out with it, now stands in DeclareVariableStatement.cs.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Parser.Base;
using Parser.Base.Interfaces.Ast;
using Parser.Omni.Ast;
using Parser.TSQL.Base;
using Parser.TSQL.Sybase;
using Util;
using Meta;
using Meta.Model;
using Meta.Seeder;
using StringOutput = Parser.TSQL.Sybase.StringOutput;

/// <summary>
/// Table creation node. Column definitions and table-level constraints share the Columns list and
/// are told apart by GetItemType. A ColumnDefinition item keeps its column in DefaultValue, and a
/// Constraint item keeps its constraint in Options.
/// </summary>
sealed class CreateTableStatement4 : Parser.TSQL.Base.Ast.Statement, ICreateTable, IObjectDeclaration, IStatement, ITableDescriptor
{
    /// <summary>
    /// Set by the parser and independent of IsTempTable, which looks only at the name.
    /// </summary>
    bool isTemporary;

    OwnedList<TableColumnDefinition> columns;

    OwnedList<TableOptionsNode> tableOptions;

    FullyQualifiedNameNode name;

    PairNode schema;

    NameNode options;

    GraphTypeNode fileGroup;

    GraphTypeNode lobFileGroup;

    SimpleName anchor;

    public CreateTableStatement4(TextRange textRange) : base(textRange) { }

    internal bool GetIsTemporary()
    {
        return isTemporary;
    }

    internal void SetIsTemporary(bool isTemporary)
    {
        this.isTemporary = isTemporary;
    }

    [Child]
    internal FullyQualifiedNameNode Name
    {
        get { return name; }
        set { name = value; value?.SetParentNode(this); }
    }

    [Child]
    internal PairNode Schema
    {
        get { return schema; }
        set { schema = value; value?.SetParentNode(this); }
    }

    [Child]
    internal NameNode Options
    {
        get { return options; }
        set { options = value; value?.SetParentNode(this); }
    }

    [Child]
    internal GraphTypeNode FileGroup
    {
        get { return fileGroup; }
        set { fileGroup = value; value?.SetParentNode(this); }
    }

    [Child]
    internal GraphTypeNode LobFileGroup
    {
        get { return lobFileGroup; }
        set { lobFileGroup = value; value?.SetParentNode(this); }
    }

    [Child]
    internal SimpleName Anchor
    {
        get { return anchor; }
        set { anchor = value; value?.SetParentNode(this); }
    }

    [Child]
    internal OwnedList<TableColumnDefinition> Columns => columns ??= new OwnedList<TableColumnDefinition>(this);

    [Child]
    internal OwnedList<TableOptionsNode> TableOptions => tableOptions ??= new OwnedList<TableOptionsNode>(this);

    /// <summary>
    /// Interface members: the declared name is the Name node itself, the object type is always
    /// Table, and Info is read through the name, so reading Info throws when Name was never set.
    /// </summary>
    public IFullName DeclaredName => Name;
    public MetadataObjectType ObjectType => MetadataObjectType.Table;
    public Parser.Base.Binding.ContextInfo Info => DeclaredName.Info;

    /// <summary>
    /// Scans only column-definition items in order and returns the first whose name matches through
    /// EqInsensitive. First throws InvalidOperationException when no column matches, so callers
    /// must pass a name that exists.
    /// </summary>
    internal ColumnDefinitionNode2 FindColumnByName(string name)
    {
        return Columns.Where(t => t.GetItemType() == TableItemType.ColumnDefinition).Select(t => t.DefaultValue).First(c => c.Name.Name.EqInsensitive(name.AsSpan()));
    }

    /// <summary>
    /// Returns the columns in declaration order and skips constraint items; a table with no items
    /// gives an empty array.
    /// </summary>
    internal ColumnDefinitionNode2[] GetColumnDefinitions()
    {
        return Columns.Where(t => t.GetItemType() == TableItemType.ColumnDefinition).Select(t => t.DefaultValue).ToArray();
    }

    /// <summary>
    /// Casts every table-level constraint to ProcedureStatement. The explicit cast throws
    /// InvalidCastException if a constraint item holds another node type, whereas
    /// ConstraintsToAlterTables skips a foreign key of another type.
    /// </summary>
    internal ProcedureStatement[] GetTableConstraints()
    {
        return Columns.Where(t => t.GetItemType() == TableItemType.Constraint).Select(t => (ProcedureStatement)t.Options).ToArray();
    }

    /// <summary>
    /// Checks only the first character of the object name, so a name such as #orders counts as
    /// temporary whatever the isTemporary flag says.
    /// </summary>
    internal bool IsTempTable()
    {
        return Name.GetObjectName4().StartsWith('#');
    }

    /// <summary>
    /// Renders this node into a fresh StringOutput through PrintCreateStatement and returns the
    /// text.
    /// </summary>
    public string ToDdlNoConstraints()
    {
        var output = new StringOutput();
        output.PrintCreateStatement(this);
        return output.ToString();
    }

    /// <summary>
    /// Walks the items in declaration order and returns one scripted statement per key, tagged with
    /// its kind. Column-level primary and unique options are scripted, as are table-level primary,
    /// unique and foreign keys; all other items produce nothing. For example, columns id PRIMARY
    /// KEY and code UNIQUE followed by a table-level FOREIGN KEY give three entries: PrimaryKey,
    /// UniqueKey, ForeignKey.
    /// </summary>
    public IReadOnlyList<(string Ddl, ConstraintType Type)> ConstraintsToAlterTables()
    {
        var cs = Columns;

        // An empty item list returns a shared empty array instead of allocating a list.
        if (cs is null || cs.Count <= 0) return Array.Empty<(string, ConstraintType)>();

        var results = new List<(string Ddl, ConstraintType Kind)>();

        foreach (var node in Columns)
        {
            switch (node.GetItemType())
            {
                case TableItemType.ColumnDefinition:
                    var c = node.DefaultValue;
                    if (c is not null)
                    {
                        // A column can carry several options, so PRIMARY KEY and UNIQUE on the
                        // same column yield two separate statements.
                        foreach (var c2 in c.Options)
                        {
                            var t = c2.GetConstraintType();
                            if (t is ColumnConstraintType.PrimaryKey or ColumnConstraintType.UniqueKey)
                            {
                                // Builds an ALTER TABLE on this table's name with one constraint.
                                // The constraint name comes from the option's expression, or is
                                // null when the option has none; there is no referenced table, and
                                // a single entry names this column. The statement is wrapped in a
                                // one-item list and scripted to text.
                                var ddl = StringOutput.ScriptStatements(new SingleItemList<IStatement>(AlterTableStatement3.Create(Name, new ConstraintNode2[] { ConstraintNode2.CreateConstraint(AlterTableConstraint.CreateForeignKey(c2.GetConstraintType() == ColumnConstraintType.PrimaryKey ? AlterTableConstraintType.PrimaryKey : AlterTableConstraintType.Unique, c2.Expression?.ObjectIdentifier, null, true), new SingleItemList<ConstraintEntry>(ConstraintEntry.Create(FullyQualifiedNameNode.CreateFromObject(c.Name.Name), false)), Array.Empty<SimpleName>(), Array.Empty<SimpleName>()) }, AlterTableType.Constraint)));
                                // The filter above lets only primary and unique options through,
                                // so anything that is not primary is tagged UniqueKey.
                                ConstraintType ct = c2.GetConstraintType() is ColumnConstraintType.PrimaryKey ? ConstraintType.PrimaryKey : ConstraintType.UniqueKey;
                                results.Add((ddl, ct));
                            }
                        }
                    }
                    break;
                case TableItemType.Constraint:
                    var x = node.Options;
                    // The or-pattern applies to the constraint type, so this reads as not null and
                    // one of the three key kinds; any other table constraint falls through to the
                    // break.
                    if (x is not null && x.GetConstraintType() is TableConstraintType.PrimaryKey or TableConstraintType.UniqueKey or TableConstraintType.ForeignKey)
                    {
                        switch (x.GetConstraintType())
                        {
                            case TableConstraintType.ForeignKey:
                                // continue applies to the enclosing foreach, so a foreign key not
                                // held as a ProcedureStatement is skipped and nothing is added for
                                // it.
                                if (x is not ProcedureStatement fk)
                                {
                                    continue;
                                }
                                // A foreign key carries no constraint entries. Its column lists
                                // come from fk.Arguments and are passed as reference columns, then
                                // foreign-key columns, together with the referenced table name.
                                var foreignDdl = StringOutput.ScriptStatements(new SingleItemList<IStatement>(AlterTableStatement3.Create(Name, new ConstraintNode2[] { ConstraintNode2.CreateConstraint(AlterTableConstraint.CreateForeignKey(AlterTableConstraintType.ForeignKey, fk.Expression?.ObjectIdentifier, fk.Arguments.ReferencedTable, true), Array.Empty<ConstraintEntry>(), fk.Arguments.ReferencedColumns, fk.Arguments.Columns) }, AlterTableType.Constraint)));
                                results.Add((foreignDdl, ConstraintType.ForeignKey));
                                break;

                            case TableConstraintType.PrimaryKey:
                                // Table-level keys pass the constraint's own column list rather
                                // than a single entry, so a composite key stays one statement.
                                var primaryDdl = StringOutput.ScriptStatements(new SingleItemList<IStatement>(AlterTableStatement3.Create(Name, new ConstraintNode2[] { ConstraintNode2.CreateConstraint(AlterTableConstraint.CreateForeignKey(AlterTableConstraintType.PrimaryKey, x.Expression?.ObjectIdentifier, null, true), x.Columns, Array.Empty<SimpleName>(), Array.Empty<SimpleName>()) }, AlterTableType.Constraint)));
                                results.Add((primaryDdl, ConstraintType.PrimaryKey));
                                break;

                            case TableConstraintType.UniqueKey:
                                var uniqeDdl = StringOutput.ScriptStatements(new SingleItemList<IStatement>(AlterTableStatement3.Create(Name, new ConstraintNode2[] { ConstraintNode2.CreateConstraint(AlterTableConstraint.CreateForeignKey(AlterTableConstraintType.Unique, x.Expression?.ObjectIdentifier, null, true), x.Columns, Array.Empty<SimpleName>(), Array.Empty<SimpleName>()) }, AlterTableType.Constraint)));
                                results.Add((uniqeDdl, ConstraintType.UniqueKey));
                                break;

                        }
                    }
                    break;
                // Items of any other type are skipped.
                default: continue;
            }
        }

        return results;
    }

    /// <summary>
    /// Produces one TableDescriptor per key in the same order and with the same filtering as
    /// ConstraintsToAlterTables. Both lists built from one node therefore correspond by position,
    /// and an empty item list returns a shared empty array.
    /// </summary>
    public IReadOnlyList<TableDescriptor> GetMetadata()
    {
        var cs = Columns;

        if (cs is null || cs.Count <= 0) return Array.Empty<TableDescriptor>();

        var results = new List<TableDescriptor>();

        foreach (var node in cs)
        {
            switch (node.GetItemType())
            {
                case TableItemType.ColumnDefinition:
                    var c = node.DefaultValue;
                    if (c is not null)
                    {
                        foreach (var c2 in c.Options)
                        {
                            var t = c2.GetConstraintType();
                            if (t is ColumnConstraintType.PrimaryKey or ColumnConstraintType.UniqueKey)
                            {
                                // Exactly one of the two lists receives the column. For id PRIMARY
                                // KEY, PrimaryKeyColumns holds id and UniqueColumns is empty; for
                                // code UNIQUE it is the reverse. Column-level keys have no foreign
                                // side, so the foreign and referenced column lists are empty and the
                                // referenced table keeps its default.
                                var desc = new TableDescriptor
                                {
                                    ForeignKeyColumns = Array.Empty<QualifiedName>(),
                                    ReferencedColumns = Array.Empty<QualifiedName>(),
                                    ReferencedTable = default,
                                    PrimaryKeyColumns = c2.GetConstraintType() == ColumnConstraintType.PrimaryKey ? new SingleItemList<QualifiedName>(c.Name.FullName2.AsQualified()) : Array.Empty<QualifiedName>(),
                                    UniqueColumns = c2.GetConstraintType() == ColumnConstraintType.UniqueKey ? new SingleItemList<QualifiedName>(c.Name.FullName2.AsQualified()) : Array.Empty<QualifiedName>(),
                                    Type = c2.GetConstraintType() switch
                                    {
                                        ColumnConstraintType.ForeignKey => ConstraintType.ForeignKey,
                                        ColumnConstraintType.PrimaryKey => ConstraintType.PrimaryKey,
                                        _ => ConstraintType.UniqueKey
                                    },
                                };
                                results.Add(desc);
                            }
                        }
                    }
                    break;
                case TableItemType.Constraint:
                    var x = node.Options;
                    if (x is not null && x.GetConstraintType() is TableConstraintType.PrimaryKey or TableConstraintType.UniqueKey or TableConstraintType.ForeignKey)
                    {
                        switch (x.GetConstraintType())
                        {
                            case TableConstraintType.ForeignKey:
                                // As in ConstraintsToAlterTables, a foreign key not held as a
                                // ProcedureStatement is skipped for the whole item, which keeps
                                // the two result lists aligned.
                                if (x is not ProcedureStatement fk)
                                {
                                    continue;
                                }
                                // Foreign and referenced columns are converted one to one into
                                // qualified names in their declared order, and the referenced
                                // table is taken from the foreign key's arguments.
                                var fkDesc = new TableDescriptor
                                {
                                    ForeignKeyColumns = fk.Arguments.Columns.Select(a => a.FullName2.AsQualified()).ToArray(),
                                    ReferencedColumns = fk.Arguments.ReferencedColumns.Select(a => a.FullName2.AsQualified()).ToArray(),
                                    ReferencedTable = fk.Arguments.ReferencedTable.FullName2.AsQualified(),
                                    PrimaryKeyColumns = x.Columns.Select(a => a.Constraint.FullName2.AsQualified()).ToArray(),
                                    UniqueColumns = Array.Empty<QualifiedName>(),
                                    Type = ConstraintType.ForeignKey
                                };
                                results.Add(fkDesc);
                                break;
                            case TableConstraintType.PrimaryKey:
                                // Every column of a composite key goes into this one descriptor
                                // rather than one descriptor per column.
                                var pkDesc = new TableDescriptor
                                {
                                    ForeignKeyColumns = Array.Empty<QualifiedName>(),
                                    ReferencedColumns = Array.Empty<QualifiedName>(),
                                    ReferencedTable = default,
                                    PrimaryKeyColumns = x.Columns.Select(a => a.Constraint.FullName2.AsQualified()).ToArray(),
                                    UniqueColumns = Array.Empty<QualifiedName>(),
                                    Type = ConstraintType.PrimaryKey
                                };
                                results.Add(pkDesc);
                                break;
                            case TableConstraintType.UniqueKey:
                                var uqDesc = new TableDescriptor
                                {
                                    ForeignKeyColumns = Array.Empty<QualifiedName>(),
                                    ReferencedColumns = Array.Empty<QualifiedName>(),
                                    ReferencedTable = default,
                                    PrimaryKeyColumns = x.Columns.Select(a => a.Constraint.FullName2.AsQualified()).ToArray(),
                                    UniqueColumns = Array.Empty<QualifiedName>(),
                                    Type = ConstraintType.UniqueKey
                                };
                                results.Add(uqDesc);
                                break;

                        }
                    }
                    break;
                default: continue;
            }
        }

        return results;
    }

    public override string NodeName => StringResolver.GetString(-322514811);
    /// <summary>
    /// Visits the name, schema, options, both file groups and the anchor, then every item and table
    /// option, skipping nulls, before the base children.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {

        if (Name != null)
        {
            visitor.Visit(Name);
        }

        if (Schema != null)
        {
            visitor.Visit(Schema);
        }

        if (Options != null)
        {
            visitor.Visit(Options);
        }

        if (FileGroup != null)
        {
            visitor.Visit(FileGroup);
        }

        if (LobFileGroup != null)
        {
            visitor.Visit(LobFileGroup);
        }

        if (Anchor != null)
        {
            visitor.Visit(Anchor);
        }

        if (Columns != null)
        {
            foreach (var item in Columns)
            {
                if (item != null)
                {
                    visitor.Visit(item);
                }
            }
        }

        if (TableOptions != null)
        {
            foreach (var item in TableOptions)
            {
                if (item != null)
                {
                    visitor.Visit(item);
                }
            }
        }

        base.AcceptChildren(ref visitor);
    }
}
