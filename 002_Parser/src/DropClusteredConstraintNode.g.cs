using System;
using Parser.Base;

internal sealed class DropClusteredConstraintNode : AstNode
{
    private Parser.TSQL.Base.DropClusteredConstraintOptionType _DropClusteredConstraintOptionType;
    private SqlExpression _Constraint;
    private SimpleName _Name;
    private OnOffOptionNode _Index;
    private SimpleName _Target;

    public DropClusteredConstraintNode(TextRange textRange) : base(textRange) { }

    internal Parser.TSQL.Base.DropClusteredConstraintOptionType GetOption() => _DropClusteredConstraintOptionType;
    internal void                                               SetOption(Parser.TSQL.Base.DropClusteredConstraintOptionType dropClusteredConstraintOptionType) { _DropClusteredConstraintOptionType = dropClusteredConstraintOptionType; }

    [Child] internal SqlExpression Constraint { get => _Constraint; set { _Constraint = value; value?.SetParentNode(this); } }
    [Child] internal SimpleName Name          { get => _Name;       set { _Name       = value; value?.SetParentNode(this); } }
    [Child] internal OnOffOptionNode Index    { get => _Index;      set { _Index      = value; value?.SetParentNode(this); } }
    [Child] internal SimpleName Target        { get => _Target;     set { _Target     = value; value?.SetParentNode(this); } }

    public override string NodeName => "TirDropClusteredConstraintOption";

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Constraint != null) visitor.Visit(Constraint);
        if (Name       != null) visitor.Visit(Name);
        if (Index      != null) visitor.Visit(Index);
        if (Target     != null) visitor.Visit(Target);
        base.AcceptChildren(ref visitor);
    }
}
