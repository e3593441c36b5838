/*
 * Represents a CREATE SEQUENCE statement. A sequence node holds a full name, two flags, and an
 * array of CreateSequenceOptions, and each option node in turn holds its own expressions and
 * flags. Linking runs downward: the statement parents each option node, and each option node
 * parents its own expressions. A visitor walking the statement reaches the name, then every option
 * node, and descends into an option's expressions only when it walks that node.
 */
using Parser.Base;
namespace Parser.Omni.Ast;

/// <summary>
/// <c>CREATE SEQUENCE</c> statement.
/// </summary>
/// <remarks><a href="https://docs.oracle.com/en/database/oracle/oracle-database/23/sqlrf/CREATE-SEQUENCE.html">See Oracle Documentation</a></remarks>
public sealed class CreateSequence(TextRange textRange) : Statement(textRange)
{
    [Child]
    public FullName? Name
    {
        get;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// IfNotExists and IsTemporary are plain flags, so they are not part of the child walk.
    /// </summary>
    public bool IfNotExists { get; init; }

    public bool IsTemporary { get; init; }

    /// <summary>
    /// Each non-null option node is linked to this statement, and null slots stay unlinked.
    /// </summary>
    [Child]
    public CreateSequenceOptions[]? Options
    {
        get;
        init
        {
            field = value;
            if (value != null)
            {
                foreach (var item in value)
                {
                    item?.SetParentNode(this);
                }
            }
        }
    }

    public override string NodeName => nameof(CreateSequence);

    public override void AcceptChildren<TVisitor>(scoped ref TVisitor visitor)
    {
        if (Name is not null)
        {
            visitor.Visit(Name);
        }

        // Option nodes are visited in array order after the name. Null entries are skipped and an
        // empty array adds nothing.
        if (Options is not null)
        {
            foreach (var c in Options)
            {
                if (c is not null)
                {
                    visitor.Visit(c);
                }
            }
        }

        base.AcceptChildren(ref visitor);
    }
}

/// <summary>
/// <c>CREATE SEQUENCE</c> options.
/// </summary>
public sealed class CreateSequenceOptions(TextRange textRange) : AstNode(textRange)
{
    [Child]
    public DataTypeDefinition? DataType
    {
        get;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    public Expression? Increment
    {
        get;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    public Expression? SequenceMaxvalue
    {
        get;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    public Expression? SequenceMinvalue
    {
        get;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    public Expression? Start
    {
        get;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    public Expression? Cache
    {
        get;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    public FullName? OwnerName
    {
        get;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// No, By, With, None and Type are plain values stored on the option node. They are not linked
    /// or visited, so visitors must read them directly.
    /// </summary>
    public bool No { get; init; }

    public bool By { get; init; }

    public bool With { get; init; }

    public bool None { get; init; }

    public CreateSequenceType Type { get; set; }

    public override string NodeName => nameof(CreateSequenceOptions);

    /// <summary>
    /// Visits the data type, then the increment, max value, min value, start, cache and owner name,
    /// skipping whichever are null.
    /// </summary>
    public override void AcceptChildren<TVisitor>(scoped ref TVisitor visitor)
    {
        if (DataType is not null)
        {
            visitor.Visit(DataType);
        }

        if (Increment is not null)
        {
            visitor.Visit(Increment);
        }

        if (SequenceMaxvalue is not null)
        {
            visitor.Visit(SequenceMaxvalue);
        }

        if (SequenceMinvalue is not null)
        {
            visitor.Visit(SequenceMinvalue);
        }

        if (Start is not null)
        {
            visitor.Visit(Start);
        }

        if (Cache is not null)
        {
            visitor.Visit(Cache);
        }

        if (OwnerName is not null)
        {
            visitor.Visit(OwnerName);
        }

        base.AcceptChildren(ref visitor);
    }
}
