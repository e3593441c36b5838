/*
 * Syntax node for a create-table statement that keeps each clause as an optional child, plus two
 * lazily created lists: one for column and constraint items and one for suffixes.
 * ToOmniCreateTable converts it to the Omni CreateTable model, taking the name from TableName,
 * keeping only column and table-constraint items, and reading distribution from the first
 * distribution suffix. GetColumn, GetColumns and GetConstraints filter the same Items list by item
 * type. Every child setter makes this statement the parent of the assigned node, and
 * AcceptChildren visits the children in a fixed order.
 */
using System;
using System.Linq;
using System.Runtime.CompilerServices;
using Meta;
using Parser.Base;
using Parser.Base.Binding;
using Parser.Base.Interfaces.Ast;
using Parser.Db2;
using Parser.Omni;
using Parser.Omni.Ast;
using Util;

/// <summary>
/// Represents a db2 create table statement.
/// </summary>
internal sealed class CreateTableStatement2 : Parser.Db2.Ast.Statement, ICreateTable, IObjectDeclaration, IStatement
{
    private Parser.Db2.CreateTableType _type;
    private OwnedList<Db2CreateTableItem>? _items;
    private OwnedList<TableDefinitionStatement3>? _suffixes;
    private QualifiedName2? _tableName;
    private FullSelectNode? _schema;
    private QualifiedName2? _alias;
    private CreateTableSelectOptionsNode? _options;
    private CcsidNode? _partition;
    private CompressionNode? _mapping;
    private DistributeByClause? _distribution;
    private IdentifierExpression? _distributionColumns;
    private CompositeNode2? _storage;
    private NamespaceHolderNode? _filegroup;
    private QualifiedName2? _owner;
    private OrganizeByClause? _comment;
    
    public CreateTableStatement2(TextRange textRange)
        : base(textRange)
    {
    }

    /// <summary>
    /// Converts this statement to an Omni create table.
    /// </summary>
    internal CreateTable ToOmniCreateTable()
    {
        // Only the first suffix of distribution type counts, and its Computed clause is what gets
        // used; the Distribution child property is not read here. With no such suffix,
        // HashDistributionColumns is null and Distribution is Invalid.
        var distribution = Suffixes
            .FirstOrDefault(s => s.GetSuffixType() == TableSuffixType.Distribution)?.Computed;
        // Items of any other type are dropped. The query runs lazily and is materialized by
        // ToArray below.
        var columns = Items
            .Where(i => i.GetItemType() is TableItemType.Column or TableItemType.TableConstraint)
            .Select(i => i.ToCreateTableItem());
        // TableName must be set before conversion; nothing here checks it.
        return new CreateTable(TextRange)
        {
            Name = TableName!.ToOmniFullName(),
            Items = columns.ToArray(),
            HashDistributionColumns = distribution?.Items?.Select(c => c.ToOmniIdentifier()).ToArray(),
            Distribution = GetDistributionTypeForSuffix(distribution)
        };
    }

    /// <summary>
    /// A missing clause maps to Invalid, and Hash, Replication and Random map to Hash, Replicate
    /// and Random. Any other DistributeByType throws ArgumentOutOfRangeException carrying that
    /// value.
    /// </summary>
    private static DistributionType GetDistributionTypeForSuffix(DistributeByClause? distribution)
    {
        return distribution?.GetDistributeByType() switch
        {
            null => DistributionType.Invalid,
            DistributeByType.Hash => DistributionType.Hash,
            DistributeByType.Replication => DistributionType.Replicate,
            DistributeByType.Random => DistributionType.Random,
            _ => throw new ArgumentOutOfRangeException(StringResolver.GetString(-322507368), distribution?.GetDistributeByType(), null)
        };
    }

    /// <summary>
    /// The type of the create table statement.
    /// </summary>
    internal Parser.Db2.CreateTableType Type
    {
        get => _type;
        set => _type = value;
    }

    /// <summary>
    /// The name of the table to create
    /// </summary>
    [Child]
    internal QualifiedName2? TableName
    {
        get => _tableName;
        set
        {
            _tableName = value;
            value?.SetParentNode(this);
        }
    }
    
    [Child]
    internal FullSelectNode? Schema
    {
        get => _schema;
        set
        {
            _schema = value;
            value?.SetParentNode(this);
        }
    }
    
    [Child]
    internal QualifiedName2? Alias
    {
        get => _alias;
        set
        {
            _alias = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal CreateTableSelectOptionsNode? Options
    {
        get => _options;
        set
        {
            _options = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal CcsidNode? Partition
    {
        get => _partition;
        set
        {
            _partition = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal CompressionNode? Mapping
    {
        get => _mapping;
        set
        {
            _mapping = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal DistributeByClause? Distribution
    {
        get => _distribution;
        set
        {
            _distribution = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal IdentifierExpression? DistributionColumns
    {
        get => _distributionColumns;
        set
        {
            _distributionColumns = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal CompositeNode2? Storage
    {
        get => _storage;
        set
        {
            _storage = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal NamespaceHolderNode? Filegroup
    {
        get => _filegroup;
        set
        {
            _filegroup = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal QualifiedName2? Owner
    {
        get => _owner;
        set
        {
            _owner = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal OrganizeByClause? Comment
    {
        get => _comment;
        set
        {
            _comment = value;
            value?.SetParentNode(this);
        }
    }
    
    /// <summary>
    /// The table columns and table constraints.
    /// </summary>
    [Child]
    internal OwnedList<Db2CreateTableItem> Items
    {
        // Never returns null: the first read creates an empty list owned by this statement and
        // stores it, so even AcceptChildren allocates the list.
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get => _items ?? (_items = new OwnedList<Db2CreateTableItem>(this));
    }

    /// <summary>
    /// The suffixes for this create table statement.
    /// </summary>
    [Child]
    internal OwnedList<TableDefinitionStatement3> Suffixes
    {
        // Created lazily like Items. ToOmniCreateTable and AcceptChildren both read it, so either
        // call allocates it when no suffix was added.
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get => _suffixes ?? (_suffixes = new OwnedList<TableDefinitionStatement3>(this));
    }
    
    /// <summary>
    /// Assumes TableName is set; Info is read through this name.
    /// </summary>
    public IFullName DeclaredName => TableName!;
    
    public MetadataObjectType ObjectType => MetadataObjectType.Table;

    /// <inheritdoc />
    public ContextInfo? Info => DeclaredName.Info;

    /// <summary>
    /// Returns the column with the given name.
    /// </summary>
    /// <param name="name">
    /// The column name to look for.
    /// </param>
    public ColumnDefinitionNode8 GetColumn(string name)
    {
        // Searches only column items and compares names case-insensitively. Enumerable.First
        // throws InvalidOperationException when no column matches, and with duplicate names the
        // first declared column is returned.
        return Items
            .Where(i => i.GetItemType() == TableItemType.Column)
            .Select(i => i.ColumnItem)
            .First(c => ExtensionsMethods.EqInsensitive(c.ColumnName.Name, name.AsSpan()));
    }

    internal ColumnDefinitionNode8[] GetColumns()
    {
        // Column definitions in declaration order; the array is empty when the table declares no
        // columns.
        return Items
            .Where(i => i.GetItemType() == TableItemType.Column)
            .Select(i => i.ColumnItem)
            .ToArray();
    }

    internal TableConstraintNode2[] GetConstraints()
    {
        // Table-level constraints only, in declaration order.
        return Items
            .Where(i => i.GetItemType() == TableItemType.TableConstraint)
            .Select(i => i.ConstraintItem)
            .ToArray();
    }
    
    public override string NodeName => StringResolver.GetString(-322514811);

    /// <inheritdoc />
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        // Visit order is the table name, then the optional clauses in the order their properties
        // are declared, then every non-null item, then every non-null suffix, and finally the base
        // class children.
        if (TableName is not null)
        {
            visitor.Visit(TableName);
        }

        if (Schema is not null)
        {
            visitor.Visit(Schema);
        }

        if (Alias is not null)
        {
            visitor.Visit(Alias);
        }

        if (Options is not null)
        {
            visitor.Visit(Options);
        }

        if (Partition is not null)
        {
            visitor.Visit(Partition);
        }

        if (Mapping is not null)
        {
            visitor.Visit(Mapping);
        }

        if (Distribution is not null)
        {
            visitor.Visit(Distribution);
        }

        if (DistributionColumns is not null)
        {
            visitor.Visit(DistributionColumns);
        }

        if (Storage is not null)
        {
            visitor.Visit(Storage);
        }

        if (Filegroup is not null)
        {
            visitor.Visit(Filegroup);
        }

        if (Owner is not null)
        {
            visitor.Visit(Owner);
        }

        if (Comment is not null)
        {
            visitor.Visit(Comment);
        }

        if (Items is not null)
        {
            foreach (var item in Items)
            {
                if (item is not null)
                {
                    visitor.Visit(item);
                }
            }
        }

        if (Suffixes is not null)
        {
            foreach (var suffix in Suffixes)
            {
                if (suffix is not null)
                {
                    visitor.Visit(suffix);
                }
            }
        }

        base.AcceptChildren(ref visitor);
    }
}
