/*
 * An OPENXML row source of a table reference: the document handle, the row pattern and the flags,
 * the WITH schema declaration (or a table name whose columns serve as the schema), and the alias.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class OpenXmlClause(TextRange textRange) : AstNode(textRange)
{
    [Child] public FullName? TableName { get; init { field = value; value?.SetParentNode(this); } }

    [Child] public Identifier? Alias { get; init { field = value; value?.SetParentNode(this); } }

    [Child] public Expression? IDoc { get; init { field = value; value?.SetParentNode(this); } }

    [Child] public Expression? RowPattern { get; init { field = value; value?.SetParentNode(this); } }

    [Child] public Expression? Flags { get; init { field = value; value?.SetParentNode(this); } }

    [Child] public SchemaDeclarationItem[] SchemaDeclarationItems { get; init { field = value; if (value != null) foreach (var item in value) item?.SetParentNode(this); } } = [];

    public override string NodeName => nameof(OpenXmlClause);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (TableName is not null)
            visitor.Visit(TableName);
        if (Alias is not null)
            visitor.Visit(Alias);
        if (IDoc is not null)
            visitor.Visit(IDoc);
        if (RowPattern is not null)
            visitor.Visit(RowPattern);
        if (Flags is not null)
            visitor.Visit(Flags);
        if (SchemaDeclarationItems is not null)
            foreach (var item in SchemaDeclarationItems)
                if (item is not null)
                    visitor.Visit(item);

        base.AcceptChildren(ref visitor);
    }
}
