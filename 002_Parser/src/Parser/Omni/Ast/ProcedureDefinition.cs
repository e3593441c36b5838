/*
 * A full procedure definition item of a declare section (for example inside a package body): its
 * name, parameters, an optional declare section and the body statements.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

/// <summary>
/// Represents a procedure definition inside a declare section. It holds a name, parameter
/// declarations, an optional nested declare section and the body statements. Each init accessor
/// makes this node the parent of its value or of each non-null array element, and AcceptChildren
/// visits them all.
/// </summary>
public sealed class ProcedureDefinition(TextRange textRange) : ItemDeclaration(textRange)
{
    [Child] public Identifier? Name { get; init { field = value; value?.SetParentNode(this); } }

    /// <summary>
    /// The initializer sets the property to an empty array, so a definition built without
    /// parameters reports an empty array rather than null. An explicit null assignment still yields
    /// null, which AcceptChildren then skips.
    /// </summary>
    [Child] public ParameterDeclaration[]? ParameterDeclarations { get; init { field = value; if (value != null) foreach (var item in value) item?.SetParentNode(this); } } = [];

    [Child] public DeclareSection? DeclareSection { get; init { field = value; value?.SetParentNode(this); } }

    [Child] public Statement[]? BodyStatements { get; init { field = value; if (value != null) foreach (var item in value) item?.SetParentNode(this); } }

    public override string NodeName => nameof(ProcedureDefinition);

    /// <summary>
    /// Visits the children in this order: Name, DeclareSection, each parameter, then each body
    /// statement. This differs from the order in which the properties are declared, and the base
    /// AcceptChildren is called last.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Name is not null)
            visitor.Visit(Name);
        if (DeclareSection is not null)
            visitor.Visit(DeclareSection);
        if (ParameterDeclarations is not null)
            foreach (var item in ParameterDeclarations)
                if (item is not null)
                    visitor.Visit(item);
        if (BodyStatements is not null)
            foreach (var item in BodyStatements)
                if (item is not null)
                    visitor.Visit(item);

        base.AcceptChildren(ref visitor);
    }
}
