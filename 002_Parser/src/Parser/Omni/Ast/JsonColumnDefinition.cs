/*
 * Describes one column in a JSON_TABLE COLUMNS clause: its name, an extraction path, an optional
 * data type and query wrapper, FORMAT JSON and TRUNCATE flags, and lists of ON EMPTY or ON ERROR
 * clauses of the value and query kinds. A column can instead carry a nested path with its own
 * JsonColumnsClause, which lets column definitions nest to any depth. Type is stored with the
 * rest, but nothing in this class checks that the children present match it. Every child,
 * including each non-null entry of both clause arrays, is linked to this node on initialization.
 */
namespace Parser.Omni.Ast;

/// <summary>
/// Represents a column definition in JSON_TABLE COLUMNS clause.
/// </summary>
public sealed class JsonColumnDefinition : AstNode
{
    /// <summary>
    /// Initializes a new instance of the <see cref="JsonColumnDefinition"/> class.
    /// </summary>
    /// <param name="textRange">The text range in the source code corresponding to this AST node.</param>
    public JsonColumnDefinition(TextRange textRange) : base(textRange)
    {
    }

    /// <summary>
    /// The name of the column.
    /// </summary>
    [Child]
    public Identifier? ColumnName
    {
        get => field;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// The path used to extract data, if applicable.
    /// </summary>
    [Child]
    public StringLiteral? Path
    {
        get => field;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// The columns of the nested path, if applicable.
    /// </summary>
    [Child]
    public JsonColumnsClause? NestedPathColumns
    {
        get => field;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// The nested path, if applicable.
    /// </summary>
    [Child]
    public StringLiteral? NestedPath
    {
        get => field;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// The query wrapper, if applicable.
    /// </summary>
    [Child]
    public JsonQueryWrapperClause? QueryWrapper
    {
        get => field;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// The data type of the column, if applicable.
    /// </summary>
    [Child]
    public DataTypeDefinition? DataType
    {
        get => field;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// The type of column.
    /// </summary>
    public JsonColumnDefinitionType Type { get; init; }

    /// <summary>
    /// The FORMAT JSON option, if applicable.
    /// </summary>
    public bool FormatJson { get; init; }

    /// <summary>
    /// TRUNCATE option, if applicable.
    /// </summary>
    public bool Truncate { get; init; }

    /// <summary>
    /// Holds the ON EMPTY and ON ERROR handlers of the value kind; a null array is stored as null
    /// with linking skipped, and null entries in the array are stored but not linked.
    /// </summary>
    [Child] public JsonValueOnErrorOrEmptyClause[]? ValueOnEmptyOrErrorClauses
    {
        get => field;
        init
        {
            field = value;
            if (value is not null)
            {
                foreach (JsonValueOnErrorOrEmptyClause clauses in value)
                {
                    clauses?.SetParentNode(this);
                }
            }
        }
    }
    /// <summary>
    /// Handled the same way as ValueOnEmptyOrErrorClauses, but for handlers of the query kind;
    /// nothing here limits a column to one kind or the other.
    /// </summary>
    [Child] public JsonQueryOnErrorOrEmptyClause[]? QueryOnEmptyOrErrorClauses
    {
        get => field;
        init
        {
            field = value;
            if (value is not null)
            {
                foreach (JsonQueryOnErrorOrEmptyClause clauses in value)
                {
                    clauses?.SetParentNode(this);
                }
            }
        }
    }

    /// <inheritdoc />
    public override string NodeName => nameof(JsonColumnDefinition);

    /// <inheritdoc />
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        // Single children are visited first in this order: ColumnName, Path, NestedPathColumns,
        // NestedPath, QueryWrapper, DataType, so the nested columns come before the NestedPath
        // string.
        if (ColumnName is not null)
        {
            visitor.Visit(ColumnName);
        }
        if (Path is not null)
        {
            visitor.Visit(Path);
        }
        if (NestedPathColumns is not null)
        {
            visitor.Visit(NestedPathColumns);
        }
        if (NestedPath is not null)
        {
            visitor.Visit(NestedPath);
        }
        if (QueryWrapper is not null)
        {
            visitor.Visit(QueryWrapper);
        }
        if (DataType is not null)
        {
            visitor.Visit(DataType);
        }

        // Then every non-null value-kind clause in array order, then every non-null query-kind
        // clause, and last the base class's children; a column with two value clauses and a null
        // query array yields two clause visits here.
        if (ValueOnEmptyOrErrorClauses is not null)
        {
            foreach (JsonValueOnErrorOrEmptyClause valueOnEmptyOrErrorClause in ValueOnEmptyOrErrorClauses)
            {
                if (valueOnEmptyOrErrorClause is null)
                {
                    continue;
                }
                visitor.Visit(valueOnEmptyOrErrorClause);
            }
        }
        if (QueryOnEmptyOrErrorClauses is not null)
        {
            foreach (JsonQueryOnErrorOrEmptyClause queryOnEmptyOrErrorClause in QueryOnEmptyOrErrorClauses)
            {
                if (queryOnEmptyOrErrorClause is null)
                {
                    continue;
                }
                visitor.Visit(queryOnEmptyOrErrorClause);
            }
        }
        base.AcceptChildren(ref visitor);
    }
}
