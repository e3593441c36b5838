/*
 * A DB2 node for one sequence option: it records which option kind it is in a plain field and
 * holds up to five optional expressions as children. The kind is read and written only through the
 * accessor pair and is not visited. The expression slots link back to this node and are walked
 * from Option1 to Option5, then the base node's children.
 */
using Parser.Base;

internal sealed class SequenceOptions3(TextRange range) : AstNode(range)
{
    /// <summary>
    /// Holds the enum's default until SetOptionType is called; nothing here checks that the filled
    /// slots match the kind.
    /// </summary>
    private Parser.Db2.SequenceOptionType optionType;

    internal Parser.Db2.SequenceOptionType GetOptionType() => optionType;
    internal void SetOptionType(Parser.Db2.SequenceOptionType value) => optionType = value;

    [Child] internal Parser.Db2.Ast.Expression? Option1 { get => field; set { field = value; value?.SetParentNode(this); } }
    [Child] internal Parser.Db2.Ast.Expression? Option2 { get => field; set { field = value; value?.SetParentNode(this); } }
    [Child] internal Parser.Db2.Ast.Expression? Option3 { get => field; set { field = value; value?.SetParentNode(this); } }
    [Child] internal Parser.Db2.Ast.Expression? Option4 { get => field; set { field = value; value?.SetParentNode(this); } }
    [Child] internal Parser.Db2.Ast.Expression? Option5 { get => field; set { field = value; value?.SetParentNode(this); } }

    public override string NodeName => StringResolver.GetString(-322515104);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Option1 != null) visitor.Visit(Option1);
        if (Option2 != null) visitor.Visit(Option2);
        if (Option3 != null) visitor.Visit(Option3);
        if (Option4 != null) visitor.Visit(Option4);
        if (Option5 != null) visitor.Visit(Option5);
        base.AcceptChildren(ref visitor);
    }
}
