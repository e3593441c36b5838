/*
 * A continue statement with an optional label and an optional WHEN condition, each linked back to
 * this node and visited label first.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class Continue : Statement
{
    private Identifier   akko;
    private Expression akkp;

    public Continue(TextRange textRange) : base(textRange) { }

    /// <summary>
    /// Internal, so only code in this assembly can set or read the label and condition; visitors
    /// still receive both through AcceptChildren.
    /// </summary>
    [Child]
    internal Identifier Label {
        get => this.akko;
        init {
            this.akko = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal Expression WhenCondition {
        get => this.akkp;
        init {
            this.akkp = value;
            value?.SetParentNode(this);
        }
    }
    public override string NodeName => "Continue";

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor) {
        if (Label != null) visitor.Visit(Label);
        if (WhenCondition != null) visitor.Visit(WhenCondition);
        base.AcceptChildren(ref visitor);
    }
}
