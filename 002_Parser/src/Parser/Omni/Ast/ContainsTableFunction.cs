/*
 * Models a contains-table function call with a table name, a search condition, a language, an
 * optional top-N expression and a select list. Each init setter links its non-null value back to
 * this node, and AcceptChildren visits them in that order, skipping nulls, then calls the base
 * implementation.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class ContainsTableFunction : SpecificFunction {
    private FullName akkj;
    private Expression akkk;
    private Expression akkl;
    private SelectListItem[] akkn;
    /// <summary>
    /// This field is declared after the select-list field, but field order has no effect: the visit
    /// order is fixed by AcceptChildren, where TopN comes before SelectList.
    /// </summary>
    private Expression akkm;

    public ContainsTableFunction(TextRange textRange) : base(textRange) { }

    [Child]
    public FullName TableName {
        get => akkj;
        init {
            akkj = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    public Expression SearchCondition {
        get => akkk;
        init {
            akkk = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    public Expression Language {
        get => akkl;
        init {
            akkl = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    public Expression? TopN {
        get => akkm;
        init {
            akkm = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    public SelectListItem[] SelectList {
        get => akkn;
        init {
            akkn = value;
            // Each non-null entry is linked; null entries stay unlinked and are skipped when
            // visiting.
            if (value != null) foreach (var item in value) item?.SetParentNode(this);
        }
    }

    public override string NodeName => "ContainsTableFunction";

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor) {
        if (TableName != null) visitor.Visit(TableName);
        if (SearchCondition != null) visitor.Visit(SearchCondition);
        if (Language != null) visitor.Visit(Language);
        if (TopN != null) visitor.Visit(TopN);
        if (SelectList != null)
            foreach (var child in SelectList)
                if (child != null)
                    visitor.Visit(child);
        base.AcceptChildren(ref visitor);
    }
}
