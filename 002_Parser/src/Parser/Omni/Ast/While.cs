/*
 * Labelable loop statement with a condition, a body of statements and an optional end label, all
 * attached to this node as parent on init.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class While(TextRange textRange) : LabelableStatement(textRange)
{
    [Child] public Expression Expression { get=>field; init{field = value; value?.SetParentNode(this);} }
    [Child] public Statement[] Statements { get=>field; init{field = value; if (value is not null) foreach (var i in value) i?.SetParentNode(this);} }
    [Child] public Identifier EndLabel { get=>field; init{field = value; value?.SetParentNode(this);} }
    public override string NodeName { get; } = nameof(While).ToUpper();

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Expression is not null)
            visitor.Visit(Expression);

        // The end label is visited before the body statements, though it is declared after them.
        // Null statements in the body are skipped.
        if (EndLabel is not null)
            visitor.Visit(EndLabel);

        if (Statements is not null)
            foreach (var c in Statements)
                if (c is not null)
                    visitor.Visit(c);

        base.AcceptChildren(ref visitor);
    }
}
