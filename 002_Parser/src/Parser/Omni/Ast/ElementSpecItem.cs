using Parser.Base;

namespace Parser.Omni.Ast;

public class ElementSpecItem : AstNode
{
    private readonly ElementSpecItemType _type;
    private ConstructorSpec _constructor;
    private SubprogramSpec _subProgram;
    private DeprecatePragma _deprecatePragma;
    private MapOrderFunctionSpec[] _mapOrderFunction;

    public ElementSpecItem(TextRange textRange) : base(textRange)
    {
    }

    [Child]
    public ConstructorSpec Constructor
    {
        get => _constructor;
        init
        {
            _constructor = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    public SubprogramSpec SubProgram
    {
        get => _subProgram;
        init
        {
            _subProgram = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    public DeprecatePragma DeprecatePragma
    {
        get => _deprecatePragma;
        init
        {
            _deprecatePragma = value;
            value?.SetParentNode(this);
        }
    }


    /// <summary>
    /// Type is a plain value, not a child, so visitors never see it.
    /// </summary>
    public ElementSpecItemType Type
    {
        get => _type;
        init => _type = value;
    }

    [Child]
    public MapOrderFunctionSpec[] MapOrderFunction
    {
        get => _mapOrderFunction;

        // A null array leaves nothing to link. Null elements inside the array are skipped both
        // here and during traversal.
        init
        {
            _mapOrderFunction = value!;
            if (value != null)
                foreach (var item in value)
                    item?.SetParentNode(this);
        }
    }

    public override string NodeName => nameof(ElementSpecItem);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Constructor != null) visitor.Visit(Constructor);
        if (SubProgram != null) visitor.Visit(SubProgram);
        if (DeprecatePragma != null) visitor.Visit(DeprecatePragma);
        if (MapOrderFunction != null)
            foreach (var child in MapOrderFunction)
                if (child != null)
                    visitor.Visit(child);
        base.AcceptChildren(ref visitor);
    }
}
