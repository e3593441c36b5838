/*
 * Holds a call specification whose only child, Lang, is itself a Subclause, the same base type as
 * CallSpec, so any subclause node can be nested here. The class is not sealed, and AcceptChildren
 * visits Lang before base processing.
 */
using System.Diagnostics.CodeAnalysis;
using Parser.Base;

namespace Parser.Omni.Ast;

/// <summary>
/// Класс узла спецификации вызова внешней процедуры.
/// </summary>
public class CallSpec : Subclause
{
    private Subclause _lang;

    [Child]
    public required Subclause Lang
    {
        get => _lang;
        init
        {
            _lang = value;
            value?.SetParentNode(this);
        }
    }
    [SetsRequiredMembers]
    public CallSpec(TextRange textRange)
        : base(textRange)
    {
    }

    public override string NodeName => "спецификация_вызова_внешней_процедуры";

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Lang != null)
        {
            visitor.Visit(Lang);
        }
        base.AcceptChildren<TVisitor>(ref visitor);
    }
}
