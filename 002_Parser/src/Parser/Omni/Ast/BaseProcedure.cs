/*
 * Abstract base for procedure-like declarations: a qualified name, an optional parameter list and
 * an optional body of statements, each parented to this node on init. GetObjectName reports the
 * declaration's identity by reading FullName2 from Name. AcceptChildren walks the name, the
 * parameters and then the body statements, skipping null entries, before the ObjectDeclaration
 * base's children. SecurityDefiner is a settable flag and is not visited.
 */
using Parser.Base;
using Meta;
namespace Parser.Omni.Ast;

public abstract class BaseProcedure : ObjectDeclaration
{
    private bool _securityDefiner;

    protected BaseProcedure(
        TextRange textRange) : base(textRange)
    {
    }

    [Child]
    public FullName Name
    {
        get;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    public ParameterDeclaration[]? Parameters
    {
        get;
        init
        {
            field = value;
            if (value != null)
            {
                foreach (var i in value)
                {
                    i?.SetParentNode(this);
                }
            }
        }
    }

    [Child]
    public Statement[]? BodyStatements
    {
        get;
        init
        {
            field = value;
            if (value != null)
            {
                foreach (var i in value)
                {
                    i?.SetParentNode(this);
                }
            }
        }
    }

    public bool SecurityDefiner
    {
        get => _securityDefiner;
        set => _securityDefiner = value;
    }

    /// <summary>
    /// Precondition: Name must be set in the initializer. There is no null check here, so a null
    /// Name makes this read throw NullReferenceException.
    /// </summary>
    public override FullyQualifiedName GetObjectName() => Name.FullName2;

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Name != null)
        {
            visitor.Visit(Name);
        }

        if (Parameters != null)
        {
            foreach (var c in Parameters)
            {
                if (c != null)
                {
                    visitor.Visit(c);
                }
            }
        }

        if (BodyStatements != null)
        {
            foreach (var c in BodyStatements)
            {
                if (c != null)
                {
                    visitor.Visit(c);
                }
            }
        }

        base.AcceptChildren(ref visitor);
    }
}
