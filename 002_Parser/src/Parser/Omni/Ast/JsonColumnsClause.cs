/*
 * Holds the list of column definitions for a JSON_TABLE COLUMNS clause; since JsonColumnDefinition
 * can hold one of these again for a nested path, the two classes form a recursive tree.
 */
namespace Parser.Omni.Ast;

/// <summary>
/// Represents the COLUMNS clause in JSON_TABLE.
/// </summary>
public sealed class JsonColumnsClause : AstNode
{
    /// <summary>
    /// Initializes a new instance of the <see cref="JsonColumnsClause"/> class.
    /// </summary>
    /// <param name="textRange">The text range in the source code corresponding to this AST node.</param>
    public JsonColumnsClause(TextRange textRange) : base(textRange)
    {
    }

    /// <summary>
    /// The list of column definitions.
    /// </summary>
    [Child]
    public JsonColumnDefinition[]? Columns
    {
        get => field;
        init
        {
            field = value;
            if (value is not null)
            {
                // Null entries are stored in the array but not linked, and a null array skips the
                // loop entirely.
                foreach (JsonColumnDefinition definition in value)
                {
                    definition?.SetParentNode(this);
                }
            }
        }
    }

    /// <inheritdoc />
    public override string NodeName => nameof(JsonColumnsClause);

    /// <inheritdoc />
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        // Columns are visited in array order with null slots skipped; an empty or null array
        // produces no visits before the base class's children.
        if (Columns is not null)
        {
            foreach (JsonColumnDefinition column in Columns)
            {
                if (column is not null)
                {
                    visitor.Visit(column);
                }
            }
        }
        base.AcceptChildren(ref visitor);
    }
}
