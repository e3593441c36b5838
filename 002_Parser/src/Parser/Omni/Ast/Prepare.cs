/*
 * Represents a PREPARE statement: the name given to the prepared statement and the string that
 * holds its text (the Db2 PrepareStatement converts to it).
 */
using Parser.Base;
namespace Parser.Omni.Ast;

public sealed class Prepare(TextRange textRange) : Statement(textRange)
{
    [Child]
    public Identifier StatementName { get; init { field = value; value?.SetParentNode(this); } }

    [Child]
    public StringLiteral FromString { get; init { field = value; value?.SetParentNode(this); } }

    public override string NodeName => "Prepare";

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (StatementName is not null)
            visitor.Visit(StatementName);
        if (FromString is not null)
            visitor.Visit(FromString);

        base.AcceptChildren(ref visitor);
    }
}
