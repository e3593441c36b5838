/*
 * Converts a parsed create-table node into a dialect-neutral Omni CreateTable. Column and
 * table-constraint items are converted first, and their column definitions are kept so that
 * non-key index options can later be typed by table type and by whether every indexed column is
 * NOT NULL. Setting a child property also sets that child's parent to this node, and each child
 * list is created on first access, owned by this node. Any failure other than
 * NotImplementedException during the transform is rethrown as NotImplementedException, so callers
 * only need to catch one exception type.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Meta;
using Parser.Base;
using Parser.Base.Binding;
using Parser.Base.Interfaces.Ast;
using Parser.Omni.Ast;
using Parser.Teradata;
using Omni = Parser.Omni;

internal sealed class CreateTableStatement5 : Parser.Teradata.Ast.Statement, ICreateTable, IObjectDeclaration, IStatement
{
    /// <summary>
    /// Of the scalar settings, only tableType is read by TransformIntoOmni_Internal; the commit,
    /// log, fallback and volatile flags are only stored and returned.
    /// </summary>
    private TableType tableType;

    private OnCommitRowsType onCommitRows;

    private bool? logEnabled;

    private bool fallbackEnabled;

    private bool isVolatile;

    private OwnedList<TableOption>? attributes;

    private OwnedList<ColumnReference2>? items;

    private OwnedList<TableIndexOptions>? indexOptions;

    private OwnedList<IdentifierNode>? indexColumns;

    private OwnedList<ExpressionListNode2>? tableOptions;

    private QualifiedNameExpression? tableName;

    private QualifiedNameExpression? owner;

    private SubqueryExpression? partition;

    public CreateTableStatement5(TextRange textRange) : base(textRange)
    {
    }

    /// <summary>
    /// Only the original message text is carried into the new NotImplementedException. A
    /// NotImplementedException raised inside, such as an unmapped index type, passes through
    /// unchanged.
    /// </summary>
    internal Omni.Ast.CreateTable BuildCreateTable()
    {
        try
        {
            return TransformIntoOmni_Internal();
        }
        catch (Exception e)
            when (e is not NotImplementedException)
        {
            throw new NotImplementedException(
                "Failed to transform AstNode into TSql : " + e.Message
            );
        }
    }

    private Omni.Ast.CreateTable TransformIntoOmni_Internal()
    {
        // Items of any other type are dropped here. The resulting definitions also serve as the
        // lookup table for ColumnsHaveNotNullConstraint below.
        var columns = Items
            .Where(p => p.GetItemType() is TableItemType.Column or TableItemType.TableConstraint)
            .Select(p => p.ToOmniCreateTableItem())
            .ToArray();
        // NO PRIMARY INDEX and PARTITION BY options are skipped, because TransformIndexType would
        // throw on them. Each remaining option becomes a TableIndex wrapped in an Index-typed
        // CreateTableItem, and its Name is null when the option has no Column.
        var indexes = IndexOptions
            .Where(p => p.GetOptionType() is not (TableIndexOptionType.NoPrimaryIndex or TableIndexOptionType.PartitionBy or TableIndexOptionType.Invalid))
            .Select(i => new TableIndex(i.TextRange)
            {
                Type = TransformIndexType(i.GetOptionType(), GetTableType(), ColumnsHaveNotNullConstraint(i.Columns.Select(n => n.Name).ToArray(), columns.Select(c => c.Column).ToArray())),
                Name = i.Column?.ToOmniIdentifier()?.AsFullName(),
                Columns = i.Columns.Select(name => new DescendableExpression(name.TextRange)
                {
                    Expressions = new Omni.Ast.Expression[] { name.ToOmniIdentifier() },
                }).ToArray(),
            })
            .Select(p => new CreateTableItem(p.TextRange)
            {
                Type = Omni.CreateTableItemType.Index,
                TableIndex = p,
            })
            .ToArray();
        // In the result, the column and constraint items keep their source order and come before
        // all index items.
        List<CreateTableItem> result = new List<CreateTableItem>(columns);
        result.AddRange(indexes);
        // TableName must be set before building. The output Type is Standard whatever the table
        // type or volatile flag.
        return new Omni.Ast.CreateTable(TextRange)
        {
            Type = Omni.CreateTableType.Standard,
            Name = TableName!.ToOmniFullName(),
            Items = result.ToArray()
        };
    }

    /// <summary>
    /// Counts the listed names whose matching column has a NotNull nullability constraint, and
    /// returns true only if the count equals the number of names. For example, [a, b] with only a
    /// NOT NULL gives 1 != 2, so false. An empty list gives 0 == 0, so true. A name with no
    /// matching column makes First throw, and BuildCreateTable rewraps that error.
    /// </summary>
    private static bool ColumnsHaveNotNullConstraint(string[] names, Omni.Ast.ColumnDefinition[] columns)
    {
        var notNullColumns = names
            .Select(n => columns.First(p => string.Equals(p.Name.Name, n, StringComparison.OrdinalIgnoreCase)))
            .Count(p => p.Constraints.Any(p => p.Type == Omni.ColumnConstraintType.Nullability && p.NotNull));
        return names.Length == notNullColumns;
    }

    /// <summary>
    /// Any option type not listed here throws NotImplementedException.
    /// </summary>
    private static Omni.IndexType TransformIndexType(
        TableIndexOptionType optionType,
        TableType tableType,
        bool notNull)
    {
        return optionType switch
        {
            TableIndexOptionType.UniqueIndex
                => Omni.IndexType.Unique,
            TableIndexOptionType.PrimaryAmpIndex
                => TransformPrimaryOrPrimaryAmp(tableType, notNull),
            TableIndexOptionType.PrimaryIndex
                => TransformPrimaryOrPrimaryAmp(tableType, notNull),
            TableIndexOptionType.Index
                => Omni.IndexType.Standard,
            _ => throw new NotImplementedException()
        };
    }

    /// <summary>
    /// Only Set tables can yield a unique kind. A Set table whose index columns are all NOT NULL
    /// gets Primary, a Set table with a nullable column gets Unique, and any other table type gets
    /// PrimaryNonUnique whatever notNull is.
    /// </summary>
    private static Omni.IndexType TransformPrimaryOrPrimaryAmp(
        TableType tableType,
        bool notNull)
    {
        var type = Omni.IndexType.PrimaryNonUnique;
        if (tableType == TableType.Set)
        {
            if (notNull)
            {
                type = Omni.IndexType.Primary;
            }
            else
            {
                type = Omni.IndexType.Unique;
            }
        }

        return type;
    }

    internal TableType GetTableType()
    {
        return tableType;
    }

    internal void SetTableType(TableType value)
    {
        tableType = value;
    }

    internal OnCommitRowsType GetOnCommitRows()
    {
        return onCommitRows;
    }

    internal void SetOnCommitRows(OnCommitRowsType value)
    {
        onCommitRows = value;
    }

    internal bool? GetLogEnabled()
    {
        return logEnabled;
    }

    internal void SetLogEnabled(bool? value)
    {
        logEnabled = value;
    }

    internal bool GetFallbackEnabled()
    {
        return fallbackEnabled;
    }

    internal void SetFallbackEnabled(bool value)
    {
        fallbackEnabled = value;
    }

    internal bool GetIsVolatile()
    {
        return isVolatile;
    }

    internal void SetIsVolatile(bool value)
    {
        isVolatile = value;
    }

    /// <summary>
    /// Assigning a new node attaches it to this statement. A node that is replaced is not detached
    /// here.
    /// </summary>
    [Child]
    internal QualifiedNameExpression? TableName
    {
        get => tableName;
        set
        {
            tableName = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal QualifiedNameExpression? Owner
    {
        get => owner;
        set
        {
            owner = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal SubqueryExpression? Partition
    {
        get => partition;
        set
        {
            partition = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// Reading any of these list properties allocates an empty owned list if none exists yet.
    /// </summary>
    [Child]
    internal OwnedList<TableOption> Attributes => attributes ??= new OwnedList<TableOption>(this);

    [Child]
    internal OwnedList<ColumnReference2> Items => items ??= new OwnedList<ColumnReference2>(this);

    [Child]
    internal OwnedList<TableIndexOptions> IndexOptions => indexOptions ??= new OwnedList<TableIndexOptions>(this);

    [Child]
    internal OwnedList<IdentifierNode> IndexColumns => indexColumns ??= new OwnedList<IdentifierNode>(this);

    [Child]
    internal OwnedList<ExpressionListNode2> TableOptions => tableOptions ??= new OwnedList<ExpressionListNode2>(this);

    /// <summary>
    /// DeclaredName returns null when TableName is unset, and Info then throws a
    /// NullReferenceException.
    /// </summary>
    public IFullName DeclaredName => TableName!;

    public MetadataObjectType ObjectType => MetadataObjectType.Table;

    public ContextInfo Info => DeclaredName.Info;

    public override string NodeName => StringResolver.GetString(-322514811);

    /// <summary>
    /// Children are visited as table name, owner, partition, then each list in declaration order,
    /// with null entries skipped, and base children last.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (TableName != null)
        {
            visitor.Visit(TableName);
        }

        if (Owner != null)
        {
            visitor.Visit(Owner);
        }

        if (Partition != null)
        {
            visitor.Visit(Partition);
        }

        foreach (var attribute in Attributes)
        {
            if (attribute != null)
            {
                visitor.Visit(attribute);
            }
        }

        foreach (var item in Items)
        {
            if (item != null)
            {
                visitor.Visit(item);
            }
        }

        foreach (var indexOption in IndexOptions)
        {
            if (indexOption != null)
            {
                visitor.Visit(indexOption);
            }
        }

        foreach (var indexColumn in IndexColumns)
        {
            if (indexColumn != null)
            {
                visitor.Visit(indexColumn);
            }
        }

        foreach (var tableOption in TableOptions)
        {
            if (tableOption != null)
            {
                visitor.Visit(tableOption);
            }
        }

        base.AcceptChildren(ref visitor);
    }
}
