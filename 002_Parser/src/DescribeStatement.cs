/*
 * Holds a Db2 DESCRIBE statement's kind and up to two qualified names, each attached to this
 * statement through its property setter. A visitor reaches the first name, then the second, then
 * whatever the base Statement visits, and skips any name left null. The kind is a plain field read
 * and written through the get and set methods. It is not visited, and it stays at the enum's
 * default until SetDescribeKind is called.
 */
using Parser.Base;
using Parser.Db2;
using Parser.Db2.Ast;

/// <summary>
/// Represents a DESCRIBE statement for Db2.
/// </summary>
internal sealed class DescribeStatement(TextRange span) : Statement(span)
{
    private DescribeKind _describeKind;
    private QualifiedName2? _firstChild;
    private QualifiedName2? _secondChild;

    /// <summary>
    /// Gets the describe kind.
    /// </summary>
    /// <returns>The describe kind.</returns>
    internal DescribeKind GetDescribeKind() => _describeKind;

    /// <summary>
    /// Sets the describe kind.
    /// </summary>
    /// <param name="kind">The describe kind.</param>
    internal void SetDescribeKind(DescribeKind kind) => _describeKind = kind;

    /// <summary>
    /// Gets or sets the first name.
    /// </summary>
    [Child]
    internal QualifiedName2? FirstChild
    {
        get => _firstChild;
        set
        {
            _firstChild = value;
            // A null value is stored without any SetParentNode call.
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// Gets or sets the second name.
    /// </summary>
    [Child]
    internal QualifiedName2? SecondChild
    {
        get => _secondChild;
        set
        {
            _secondChild = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// Gets the node name for tree visualization.
    /// </summary>
    public override string NodeName => "Db2Describe";

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        // This order fixes the visit order: the first name comes before the second.
        if (FirstChild is not null)
            visitor.Visit(FirstChild);

        if (SecondChild is not null)
            visitor.Visit(SecondChild);

        base.AcceptChildren(ref visitor);
    }
}
