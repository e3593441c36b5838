internal sealed class ChildQuadNode : TypedNodeBase {
    private SqlExpression firstChild;
    private FourPartNode secondChild;
    private SqlExpression thirdChild;
    private SqlExpression fourthChild;
    public ChildQuadNode(Parser.Base.TextRange range) : base(range) {
    }
    [Parser.Base.Child]
    internal SqlExpression FirstChild {
        get {
            return firstChild;
        }
        set {
            firstChild = value;
            value?.SetParentNode(this);
        }
    }
    [Parser.Base.Child]
    internal FourPartNode SecondChild {
        get {
            return secondChild;
        }
        set {
            secondChild = value;
            value?.SetParentNode(this);
        }
    }
    [Parser.Base.Child]
    internal SqlExpression ThirdChild {
        get {
            return thirdChild;
        }
        set {
            thirdChild = value;
            value?.SetParentNode(this);
        }
    }
    [Parser.Base.Child]
    internal SqlExpression FourthChild {
        get {
            return fourthChild;
        }
        set {
            fourthChild = value;
            value?.SetParentNode(this);
        }
    }
    public override string NodeName {
        get {
            return StringResolver.GetString(-322541329);
        }
    }
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor) {
        if (FirstChild != null) {
            visitor.Visit(FirstChild);
        }
        if (SecondChild != null) {
            visitor.Visit(SecondChild);
        }
        if (ThirdChild != null) {
            visitor.Visit(ThirdChild);
        }
        if (FourthChild != null) {
            visitor.Visit(FourthChild);
        }
        base.AcceptChildren<TVisitor>(ref visitor);
    }
}
