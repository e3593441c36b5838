namespace Parser.Omni.Ast;

/// <summary>
/// Represent an item declaration clause.
/// </summary>
public abstract class ItemDeclaration : Statement
{
    /// <inheritdoc />
    protected ItemDeclaration(TextRange textRange) : base(textRange)
    {
    }
}
