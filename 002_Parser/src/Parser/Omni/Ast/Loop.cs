/*
 * Labelable statement holding a list of body statements and an optional closing label, both linked
 * to the loop when set.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class Loop(TextRange textRange) : LabelableStatement(textRange)
{
    [Child] public Statement[] Statements
    {
        get;
        init
        {
            field = value;
            if (value != null)
                foreach (var i in value)
                    i?.SetParentNode(this);
        }
    }

    [Child] public Identifier EndLabel
    {
        get;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    public override string NodeName => NodeNameProvider.GetString(-322540235);

    /// <summary>
    /// The end label is visited before the body statements, so a visitor meets it ahead of them
    /// even though it is declared after them.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (EndLabel != null)
            visitor.Visit(EndLabel);

        if (Statements != null)
            foreach (var c in Statements)
                if (c != null) visitor.Visit(c);
        base.AcceptChildren(ref visitor);
    }
}
