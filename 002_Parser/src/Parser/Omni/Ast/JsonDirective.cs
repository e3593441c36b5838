/*
 * Pairs a JsonDirectiveType with an optional root name string; both use ordinary setters, so they
 * can be assigned after the node is built, and every assignment to RootName links the new literal
 * to this node.
 */
namespace Parser.Omni.Ast;

/// <summary>
/// Represents the root directive.
/// </summary>
public sealed class JsonDirective : AstNode
{
    /// <summary>
    /// Initializes a new instance of the <see cref="JsonDirective"/> class.
    /// </summary>
    /// <param name="textRange">The text range in the source code corresponding to this AST node.</param>
    public JsonDirective(TextRange textRange) : base(textRange)
    {
    }

    /// <summary>
    /// The root name expression that specifies the root element name.
    /// </summary>
    [Child]
    public StringLiteral? RootName
    {
        get => field;
        set
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// The type of directive.
    /// </summary>
    public JsonDirectiveType Type { get; set; }

    /// <inheritdoc />
    public override string NodeName => nameof(JsonDirective);

    /// <inheritdoc />
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        // Type is not a node, so RootName is the only child visited before the base class's
        // children.
        if (RootName is not null)
        {
            visitor.Visit(RootName);
        }
        base.AcceptChildren(ref visitor);
    }
}
