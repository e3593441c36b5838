/*
 * Models a FOR XML or FOR JSON clause. Type picks the format, XmlType or JsonType its mode, and
 * the directive arrays and elements modifier shape the output. Optional string literals give the
 * element name, root name and target namespace URI.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class SqlServerForClause(TextRange textRange) : AstNode(textRange)
{
    public ForClauseType Type { get; set; }

    public ForClauseXmlType XmlType { get; set; }

    public ForClauseJsonType JsonType { get; set; }

    public ForXmlDirective[]? XmlDirectives { get; set; }

    public JsonDirective[]? JsonDirectives { get; set; }

    public ForClauseElementsModifierType ElementsModifier { get; set; }

    [Child] public StringLiteral? ElementName { get; init { field = value; SetParent(value); } }

    [Child] public StringLiteral? RootName { get; init { field = value; SetParent(value); } }

    [Child] public StringLiteral? TargetNameSpaceUri { get; init { field = value; SetParent(value); } }

    public override string NodeName => nameof(SqlServerForClause);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (ElementName != null)
            visitor.Visit(ElementName);

        if (RootName != null)
            visitor.Visit(RootName);

        if (TargetNameSpaceUri != null)
            visitor.Visit(TargetNameSpaceUri);

        if (JsonDirectives != null)
            foreach (var child in JsonDirectives)
                if (child != null)
                    visitor.Visit(child);

        base.AcceptChildren(ref visitor);
    }

}
