/*
 * Models a constructor declaration with a call spec, a type name, a body block, a self in-out name
 * and a parameter list. Every non-null child, including each parameter, is linked back to this
 * node by its init setter. AcceptChildren visits the single children first and the parameters
 * last.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public class ConstructorDeclaration : AstNode {
    private CallSpec akjt;
    private FullName akju;
    private Block akjv;
    private Identifier akjw;
    private ParameterDeclaration[] akjx;

    public ConstructorDeclaration(TextRange textRange) : base(textRange) { }

    [Child]
    public CallSpec CallSpec {
        get => akjt;
        init {
            akjt = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    public FullName TypeName {
        get => akju;
        init {
            akju = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    public Block Block {
        get => akjv;
        init {
            akjv = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    public Identifier SelfInOutName {
        get => akjw;
        init {
            akjw = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    public ParameterDeclaration[] Parameters {
        get => akjx;
        init {
            akjx = value;
            // A null array leaves the list unset, and AcceptChildren checks for that before
            // looping.
            if (value != null) foreach (var item in value) item?.SetParentNode(this);
        }
    }

    public override string NodeName => "ConstructorDeclaration";

    /// <summary>
    /// Parameters come after Block and SelfInOutName here, so a visitor sees the body before any
    /// parameter declaration; null parameters are skipped.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor) {
        if (CallSpec != null) visitor.Visit(CallSpec);
        if (TypeName != null) visitor.Visit(TypeName);
        if (Block != null) visitor.Visit(Block);
        if (SelfInOutName != null) visitor.Visit(SelfInOutName);
        if (Parameters != null)
            foreach (var child in Parameters)
                if (child != null)
                    visitor.Visit(child);
        base.AcceptChildren(ref visitor);
    }
}
