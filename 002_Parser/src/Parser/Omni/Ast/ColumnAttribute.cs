/*
 * Holds one attribute from a column definition, such as a check, default or generated expression,
 * a collation, a reference, engine attributes, a comment, an SRID or a character set; Type says
 * which kind it is. Most of the expression and literal slots can be set after construction, and
 * each new value is linked back to this node. The visitor walks the node children that are present
 * in a fixed order.
 */
using System;
using Parser.Base;
namespace Parser.Omni.Ast;

public sealed class ColumnAttribute(TextRange textRange) : AstNode(textRange)
{
    [Child]
    public Expression? CheckExpression { get; set {field = value; value?.SetParentNode(this); } }

    [Child]
    public Expression? DefaultExpression { get; set {field = value; value?.SetParentNode(this); } }

    [Child]
    public Expression? GeneratedExpression { get; set {field = value; value?.SetParentNode(this); } }

    [Child]
    public Identifier? CollationName { get; set {field = value; value?.SetParentNode(this); } }

    [Child]
    public ReferencesClause? Reference { get; set {field = value; value?.SetParentNode(this); } }

    [Child]
    public StringLiteral? EngineAttribute { get; set {field = value; value?.SetParentNode(this); } }

    [Child]
    public StringLiteral? SecondaryEngineAttribute { get; set {field = value; value?.SetParentNode(this); } }

    [Child]
    public StringLiteral? Comment { get; set {field = value; value?.SetParentNode(this); } }

    [Child]
    public IntegerLiteral? Srid { get; set {field = value; value?.SetParentNode(this); } }

    public IdentityFunction? Identity { get; init; }

    public SequenceDefinition? Sequence { get; init; }

    /// <summary>
    /// Nullable, so null stays distinct from an explicit false.
    /// </summary>
    public bool? CaseSpecific { get; init; }

    [Child]
    public Identifier? CharacterSet { get; init {field = value; value?.SetParentNode(this); } }

    public ColumnAttributeType Type { get; set; }

    /// <summary>
    /// Shows only the kind, for example "Type: Default", so two attributes of the same kind print
    /// alike whatever their values.
    /// </summary>
    public override string ToString()
    {
        return $"Type: {Type}";
    }

    public override string NodeName => "ColumnAttribute";

    /// <summary>
    /// Null slots are skipped, so an attribute with only DefaultExpression set makes one Visit call
    /// before the base walk.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (CheckExpression is not null)
            visitor.Visit(CheckExpression);
        if (DefaultExpression is not null)
            visitor.Visit(DefaultExpression);
        if (GeneratedExpression is not null)
            visitor.Visit(GeneratedExpression);
        if (CollationName is not null)
            visitor.Visit(CollationName);
        if (Reference is not null)
            visitor.Visit(Reference);
        if (EngineAttribute is not null)
            visitor.Visit(EngineAttribute);
        if (SecondaryEngineAttribute is not null)
            visitor.Visit(SecondaryEngineAttribute);
        if (Comment is not null)
            visitor.Visit(Comment);
        if (Srid is not null)
            visitor.Visit(Srid);
        if (CharacterSet is not null)
            visitor.Visit(CharacterSet);

        base.AcceptChildren(ref visitor);
    }
}
