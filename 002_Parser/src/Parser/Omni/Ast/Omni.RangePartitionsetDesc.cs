/*
 * Represents one PARTITIONSET entry of a range partition-set clause as a tree node. It holds the
 * set's name, its values clause, a single tablespace set, a LOB storage clause and an array of
 * tablespace sets. All children are linked to this node on assignment and visited in declaration
 * order, skipping nulls.
 */
using Parser.Base;
namespace Parser.Omni.Ast;

/// <summary>
/// <c>PARTITIONSET p_name VALUES (...) STORE IN (ts_list)</c>
/// </summary>
public sealed class RangePartitionsetDesc(TextRange textRange) : AstNode(textRange)
{
    [Child]
    public Identifier? PartitionSet
    {
        get;
        init { field = value; value?.SetParentNode(this); }
    }

    [Child]
    public RangeValuesClause? ValuesClause
    {
        get;
        init { field = value; value?.SetParentNode(this); }
    }

    /// <summary>
    /// This single identifier and the TablespaceSets array below are set independently, and both
    /// are visited when present.
    /// </summary>
    [Child]
    public Identifier? TablespaceSet
    {
        get;
        init { field = value; value?.SetParentNode(this); }
    }

    [Child]
    public LobStorageClause? LobStorage
    {
        get;
        init { field = value; value?.SetParentNode(this); }
    }

    [Child]
    public Identifier[]? TablespaceSets
    {
        get;
        init
        {
            field = value;
            if (value is not null)
                foreach (var i in value)
                    i?.SetParentNode(this);
        }
    }

    public override string NodeName => nameof(RangePartitionsetDesc);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (PartitionSet != null) visitor.Visit(PartitionSet);
        if (ValuesClause != null) visitor.Visit(ValuesClause);
        if (TablespaceSet != null) visitor.Visit(TablespaceSet);
        if (LobStorage != null) visitor.Visit(LobStorage);
        // The array is visited last, after the four single children. Null elements are skipped.
        if (TablespaceSets is not null)
            foreach (var c in TablespaceSets)
                if (c is not null)
                    visitor.Visit(c);

        base.AcceptChildren(ref visitor);
    }
}
