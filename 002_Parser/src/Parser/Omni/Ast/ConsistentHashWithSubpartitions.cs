/*
 * Holds a subpartition clause and a list of column identifiers, links each non-null one back to
 * this node and visits the clause before the columns.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class ConsistentHashWithSubpartitions : AstNode
{
    private SubpartitionBy akjn;
    private Identifier[] akjo;

    public ConsistentHashWithSubpartitions(TextRange textRange) : base(textRange)
    {
    }

    [Child]
    public SubpartitionBy SubpartitionBy
    {
        get => akjn;
        init
        {
            akjn = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    public Identifier[] Columns {
        get => this.akjo;
        init {
            akjo = value;
            if (value != null) foreach (var item in value) item?.SetParentNode(this);
        }
    }
    
    /// <summary>
    /// Reports "ConsistentHash", not the class name, so code that matches on NodeName must use this
    /// string.
    /// </summary>
    public override string NodeName => "ConsistentHash";

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (this.SubpartitionBy != null) visitor.Visit(this.SubpartitionBy);
        // Null entries in Columns are skipped.
        if (Columns != null)
            foreach (var child in Columns)
                if (child != null)
                    visitor.Visit(child);
        base.AcceptChildren(ref visitor);
    }
}
