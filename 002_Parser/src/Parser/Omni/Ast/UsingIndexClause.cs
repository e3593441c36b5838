/*
 * Clause node that can hold an index name, index properties and a nested statement, each attached
 * to this node as parent when assigned.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class UsingIndexClause(TextRange textRange) : AstNode(textRange)
{
    [Child] public FullName Name { get=>field; init{field = value; value?.SetParentNode(this);} }
    [Child] public IndexProperties Properties { get=>field; init{field = value; value?.SetParentNode(this);} }
    /// <summary>
    /// Typed as a general Statement, so any statement node can sit here and is walked by the
    /// visitor below.
    /// </summary>
    [Child] public Statement CreateIndex { get=>field; init{field = value; value?.SetParentNode(this);} }
    public override string NodeName { get; } = nameof(UsingIndexClause).ToUpper();

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Name is not null)
            visitor.Visit(Name);

        if (Properties is not null)
            visitor.Visit(Properties);

        if (CreateIndex is not null)
            visitor.Visit(CreateIndex);

        base.AcceptChildren(ref visitor);
    }
}
