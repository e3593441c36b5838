/*
 * Holds a compound trigger block: an optional declare section, an optional end name and an array
 * of timing-point sections. The setters link every non-null child, including each array entry,
 * back to this block, and AcceptChildren visits them in that order.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public class CompoundTriggerBlock : AstNode {
    private DeclareSection akiz;
    private FullName akja;
    private TimingPointSection[] akjb;

    public CompoundTriggerBlock(TextRange textRange) : base(textRange) { }

    [Child]
    public DeclareSection DeclareSection {
        get => akiz;
        init {
            akiz = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    public FullName EndTriggerName {
        get => akja;
        init {
            akja = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    public TimingPointSection[] Sections {
        get => akjb;
        init {
            akjb = value;
            // A null array links nothing, and null entries inside the array are skipped.
            if (value != null) foreach (var item in value) item?.SetParentNode(this);
        }
    }

    public override string NodeName => "CompoundTriggerBlock";

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor) {
        if (DeclareSection != null) visitor.Visit(DeclareSection);
        if (EndTriggerName != null) visitor.Visit(EndTriggerName);
        // EndTriggerName is visited before the sections, not after them.
        if (Sections != null)
            foreach (var child in Sections)
                if (child != null)
                    visitor.Visit(child);
        base.AcceptChildren(ref visitor);
    }
}
