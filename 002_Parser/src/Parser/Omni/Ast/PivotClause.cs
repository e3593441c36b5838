/*
 * Node for a PIVOT clause. Two flags record whether XML and an AS identifier appeared. The
 * children hold the aggregate function, a pivot column, an identifier list, the FOR and IN
 * sub-clauses and a list of aliased function expressions. All children are init-only and parented
 * when assigned; the flags are plain values and never visited.
 */
namespace Parser.Omni.Ast;

/// <summary>
/// Represents PivotClause.
/// </summary>
public sealed class PivotClause : Subclause
{
    /// <summary>
    /// xml
    /// </summary>
    public bool Xml { get; init; }

    /// <summary>
    /// "AS"identifier
    /// </summary>
    public bool AsIdent { get; init; }

    /// <inheritdoc />
    public PivotClause(TextRange textRange)
        : base(textRange)
    {
    }
    /// <summary>
    /// aggregate_function'('expr')'
    /// </summary>
    [Child]
    public Expression? Function
    {
        // Function holds a single aggregate call while Functions holds the aliased list. The code
        // does not tie one to the other, so both may be set.
        get => field;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// identifier | expr
    /// </summary>
    [Child]
    public FullName? PivotColumn
    {
        get => field;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// identifier
    /// </summary>
    [Child]
    public Identifier[]? Columns
    {
        get => field;
        init
        {
            field = value;
            if (value is not null)
                foreach (var item in value)
                    item?.SetParentNode(this);
        }
    }

    /// <summary>
    /// PivotForClause
    /// </summary>
    [Child]
    public PivotForClause? PivotFor
    {
        get => field;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// PivotInClause
    /// </summary>
    [Child]
    public PivotInClause? PivotIn
    {
        get => field;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// expr [["AS"] "Alias"] [','] expr [["AS"] "Alias"]...
    /// </summary>
    [Child]
    public AliasedExpression[]? Functions
    {
        get => field;
        init
        {
            field = value;
            if (value is not null)
                foreach (var item in value)
                    item?.SetParentNode(this);
        }
    }

    /// <inheritdoc />
    public override string NodeName => nameof(PivotClause);

    /// <inheritdoc />
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        // Single children are visited first, in the order Function, PivotColumn, PivotFor,
        // PivotIn. Columns is visited only after PivotIn even though it is declared before
        // PivotFor, so visitors see both arrays after the sub-clauses.
        if (Function is not null) visitor.Visit(Function);
        if (PivotColumn is not null) visitor.Visit(PivotColumn);
        if (PivotFor is not null) visitor.Visit(PivotFor);
        if (PivotIn is not null) visitor.Visit(PivotIn);

        if (Columns is not null)
        {
            foreach (var child in Columns)
                if (child is not null)
                    visitor.Visit(child);
        }

        // Aliased functions come last, after the column identifiers, in array order with null
        // slots skipped.
        if (Functions is not null)
        {
            foreach (var child in Functions)
                if (child is not null)
                    visitor.Visit(child);
        }

        base.AcceptChildren(ref visitor);
    }
}
