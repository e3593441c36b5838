/*
 * Node for one PL/SQL declaration, with slots for a function declaration and a procedure
 * declaration, each parented on assignment. Nothing here prevents both being set, and traversal
 * visits the function first, then the procedure.
 */
namespace Parser.Omni.Ast;

/// <summary>
/// Represents PlsqlDeclarationsItem.
/// </summary>
public sealed class PlsqlDeclarationsItem : AstNode
{
    /// <inheritdoc />
    public PlsqlDeclarationsItem(TextRange textRange)
        : base(textRange)
    {
    }

    /// <summary>
    /// function_declaration
    /// </summary>
    [Child]
    public FunctionDeclaration? FunctionDeclaration
    {
        get => field;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// procedure_declaration;
    /// </summary>
    [Child]
    public ProcedureDeclaration? ProcedureDeclaration
    {
        get => field;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    /// <inheritdoc />
    public override string NodeName => nameof(PlsqlDeclarationsItem);

    /// <inheritdoc />
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        // Whichever declaration is null is skipped, so an item with neither set contributes no
        // children.
        if (FunctionDeclaration is not null) visitor.Visit(FunctionDeclaration);
        if (ProcedureDeclaration is not null) visitor.Visit(ProcedureDeclaration);

        base.AcceptChildren(ref visitor);
    }
}
