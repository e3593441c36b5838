/*
 * Represents a CREATE SYNONYM statement as an ObjectDeclaration that pairs the synonym's name with
 * the name of the object it stands for. Both names are linked back and visited.
 */
using Parser.Base;
using Meta;
namespace Parser.Omni.Ast;

/// <summary>
/// <c>CREATE [ OR REPLACE ] [ PUBLIC ] SYNONYM [ IF NOT EXISTS ] name FOR object</c> statement.
/// </summary>
/// <remarks><a href="https://docs.oracle.com/database/121/SQLRF/statements_7002.htm#SQLRF01404">See Oracle Documentation</a></remarks>
public class CreateSynonym(Base.TextRange textRange) : ObjectDeclaration(textRange)
{
    [Child]
    public FullName? Name
    {
        get;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    public FullName? OriginalName
    {
        get;
        // This accessor is set rather than init, so the target name can be reassigned later. Each
        // new value is linked to this node again.
        set
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// Throws NullReferenceException when Name is null, so the object name is available only once
    /// Name has been initialized.
    /// </summary>
    public override FullyQualifiedName GetObjectName() => Name!.FullName2;

    public override string NodeName => nameof(CreateSynonym);

    public override void AcceptChildren<TVisitor>(scoped ref TVisitor visitor)
    {
        if (Name is not null)
        {
            visitor.Visit(Name);
        }

        if (OriginalName is not null)
        {
            visitor.Visit(OriginalName);
        }

        base.AcceptChildren(ref visitor);
    }
}
