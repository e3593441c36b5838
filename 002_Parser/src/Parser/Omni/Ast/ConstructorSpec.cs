/*
 * Models a constructor specification: a type name, an optional call spec and a parameter list as
 * children, plus two flags. Children are linked back to this node when set and are visited as type
 * name, call spec, then parameters.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public class ConstructorSpec : AstNode {
    private readonly bool akjy;
    private readonly bool akjz;
    private FullName akka;
    private CallSpec akkb;
    private ParameterDeclaration[] akkc;

    public ConstructorSpec(TextRange textRange) : base(textRange) { }

    [Child]
    public FullName TypeName {
        get => akka;
        init {
            akka = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    public CallSpec? CallSpec {
        get => akkb;
        init {
            akkb = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// Final and Instantiable are plain flags in readonly fields, set only through object
    /// initializers; they get no parent link and are never visited.
    /// </summary>
    public bool Final {
        get => akjy;
        init => akjy = value;
    }

    public bool Instantiable {
        get => akjz;
        init => akjz = value;
    }

    [Child]
    public ParameterDeclaration[] Parameters {
        get => akkc;
        init {
            akkc = value;
            if (value != null) foreach (var item in value) item?.SetParentNode(this);
        }
    }

    public override string NodeName => "ConstructorSpec";

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor) {
        if (TypeName != null) visitor.Visit(TypeName);
        // CallSpec is declared nullable and may be absent; the null check skips it.
        if (CallSpec != null) visitor.Visit(CallSpec);
        if (Parameters != null)
            foreach (var child in Parameters)
                if (child != null)
                    visitor.Visit(child);
        base.AcceptChildren(ref visitor);
    }
}
