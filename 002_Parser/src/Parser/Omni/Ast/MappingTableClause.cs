/*
 * Records two flags, Table and Nomapping, both false unless set, and has no children to link or
 * visit.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class MappingTableClause(TextRange textRange) : AstNode(textRange)
{
    public bool Table { get; init; }
    public bool Nomapping { get; init; }
    public override string NodeName => NodeNameProvider.GetString(-322540175);
}
