/*
 * One column of a RETURNS TABLE list. The column name and data type are parented to this node on
 * assignment and visited name first, then type. Each is skipped when null.
 */
using Parser.Base;
namespace Parser.Omni.Ast;

/// <summary>
/// <c>column_name type</c> within <c>RETURNS TABLE (...)</c>
/// </summary>
public sealed class ReturnsTableItem(TextRange textRange) : AstNode(textRange)
{
    [Child]
    public FullName? ColumnName
    {
        get;
        init { field = value; value?.SetParentNode(this); }
    }

    [Child]
    public DataTypeDefinition? ColumnType
    {
        get;
        init { field = value; value?.SetParentNode(this); }
    }

    public override string NodeName => nameof(ReturnsTableItem);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (ColumnName != null) visitor.Visit(ColumnName);
        if (ColumnType != null) visitor.Visit(ColumnType);

        base.AcceptChildren(ref visitor);
    }
}
