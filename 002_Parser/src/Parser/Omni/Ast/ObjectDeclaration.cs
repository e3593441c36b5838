/*
 * Base for statements that declare a named object. Each subclass supplies GetObjectName, and
 * CanReplace is a flag fixed at construction.
 */
using Parser.Base;
using Meta;
namespace Parser.Omni.Ast;

public abstract class ObjectDeclaration : Statement
{
    private readonly bool canReplace;

    protected ObjectDeclaration(TextRange textRange) : base(textRange) { }

    public abstract FullyQualifiedName GetObjectName();

    public bool CanReplace
    {
        get => canReplace;
        init => canReplace = value;
    }
}
