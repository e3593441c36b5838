/*
 * Represents a conditional insert subclause: a list of WHEN/THEN branches, a list of ELSE insert
 * items and a prefix value. When set, both arrays link their non-null entries back to this clause,
 * and AcceptChildren visits every branch before any ELSE item.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class ConditionalInsertClause : Subclause {
    private ConditionalInsertClausePrefixType akjc;
    private ConditionalInsertWhenThen[] akjd;
    private MultiTableInsertItem[] akje;

    public ConditionalInsertClause(TextRange textRange) : base(textRange) { }

    /// <summary>
    /// Unlike the other members this has a public set, so it can change after construction; it is a
    /// plain value and is never visited.
    /// </summary>
    public ConditionalInsertClausePrefixType Prefix {
        get => akjc;
        set => akjc = value;
    }

    [Child]
    public ConditionalInsertWhenThen[] WhenThens {
        get => akjd;
        init {
            akjd = value;
            if (value != null) foreach (var item in value) item?.SetParentNode(this);
        }
    }

    [Child]
    public MultiTableInsertItem[] ElseItems {
        get => akje;
        init {
            akje = value;
            if (value != null) foreach (var item in value) item?.SetParentNode(this);
        }
    }

    public override string NodeName => "ConditionalInsertClause";

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor) {
        if (WhenThens != null)
            foreach (var child in WhenThens)
                if (child != null)
                    visitor.Visit(child);

        if (ElseItems != null)
            foreach (var child in ElseItems)
                if (child != null)
                    visitor.Visit(child);
        base.AcceptChildren(ref visitor);
    }
}
