/*
 * Represents one joined table, with Type choosing which of the Apply, Cross, Qualified or Natural
 * join children is meant, plus children for USING-style joins: left and right tables, a condition
 * and a column list. All children are linked to this node when initialized, including each
 * non-null identifier in UsingColumns. GetContextInfos uses Type to pick the join child and
 * gathers the context information of its two sides, while AcceptChildren visits every child that
 * is set regardless of Type.
 */
using Parser.Base.Binding;

namespace Parser.Omni.Ast;

/// <summary>
/// Represents a joined table.
/// </summary>
public class JoinedTable : AstNode
{
    /// <inheritdoc />
    public JoinedTable(TextRange textRange) : base(textRange)
    {
    }

    /// <summary>
    /// Represents the condition for cross or outer APPLY join.
    /// </summary>
    [Child]
    public CrossOuterApply? Apply
    {
        get => field;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// Represents a CROSS JOIN.
    /// </summary>
    [Child]
    public CrossJoin? Cross
    {
        get => field;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// Represents the condition for a qualified join.
    /// </summary>
    [Child]
    public QualifiedJoin? Qualified
    {
        get => field;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// Represents the natural join.
    /// </summary>
    [Child]
    public NaturalJoin? Natural
    {
        get => field;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// Represents the type of the joined table.
    /// </summary>
    public JoinedTableType Type { get; init; }

    /// <summary>
    /// Represents whether the join is parenthesized.
    /// </summary>
    public bool Parenthesized { get; init; }

    /// <summary>
    /// Represents the columns that are used in the USING condition.
    /// </summary>
    [Child]
    public Identifier[]? UsingColumns
    {
        get => field;
        init
        {
            field = value;
            // A null column array is stored as is and the loop is skipped; null entries inside a
            // non-null array are stored but left unlinked.
            if (value is null)
            {
                return;
            }
            foreach (Identifier identifier in value)
            {
                identifier?.SetParentNode(this);
            }
        }
    }

    /// <summary>
    /// Represents the left using table.
    /// </summary>
    [Child]
    public TableReference? UsingLeft
    {
        get => field;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// Represents the right using table.
    /// </summary>
    [Child]
    public TableReference? UsingRight
    {
        get => field;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// Represents the condition used in a USING join.
    /// </summary>
    [Child]
    public Expression? UsingCondition
    {
        get => field;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    /// <inheritdoc />
    public override string ToString()
    {
        // Uses the enum's name, so a Type of CrossJoin yields the text "CrossJoin Join".
        return $"{Type} Join";
    }

    /// <summary>
    /// Returns the left side's context infos followed by the right side's, copied into an array.
    /// The join child matching Type must be set, since its Left and Right are read without a null
    /// check; for a qualified join whose left side yields two infos and right side one, the result
    /// has three entries with the left's two first.
    /// </summary>
    internal IEnumerable<ContextInfo> GetContextInfos()
    {
        List<ContextInfo> result = [];
        switch (Type)
        {
            case JoinedTableType.CrossJoin:
                {
                    result.AddRange(Cross.Left.GetContextInfos());
                    result.AddRange(Cross.Right.GetContextInfos());
                    break;
                }
            case JoinedTableType.QualifiedJoin:
                {
                    result.AddRange(Qualified.Left.GetContextInfos());
                    result.AddRange(Qualified.Right.GetContextInfos());
                    break;
                }
            case JoinedTableType.NaturalJoin:
                {
                    result.AddRange(Natural.Left.GetContextInfos());
                    result.AddRange(Natural.Right.GetContextInfos());
                    break;
                }
            // Every other Type value throws, so this method supports only cross, qualified and
            // natural joins; the Apply and USING children are never read here.
            default:
                throw new ArgumentOutOfRangeException();
        }
        return result.ToArray();
    }

    /// <inheritdoc />
    public override string NodeName => nameof(JoinedTable);

    /// <inheritdoc />
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        // Visits in a fixed order: Apply, Cross, Qualified, Natural, UsingLeft, UsingRight,
        // UsingCondition, then each non-null entry of UsingColumns, and finally the base class's
        // children; the columns come last even though they are declared before the USING tables.
        if (Apply is not null)
        {
            visitor.Visit(Apply);
        }
        if (Cross is not null)
        {
            visitor.Visit(Cross);
        }
        if (Qualified is not null)
        {
            visitor.Visit(Qualified);
        }
        if (Natural is not null)
        {
            visitor.Visit(Natural);
        }
        if (UsingLeft is not null)
        {
            visitor.Visit(UsingLeft);
        }
        if (UsingRight is not null)
        {
            visitor.Visit(UsingRight);
        }
        if (UsingCondition is not null)
        {
            visitor.Visit(UsingCondition);
        }
        if (UsingColumns is not null)
        {
            foreach (Identifier c in UsingColumns)
            {
                if (c is null)
                {
                    continue;
                }
                visitor.Visit(c);
            }
        }
        base.AcceptChildren(ref visitor);
    }
}
