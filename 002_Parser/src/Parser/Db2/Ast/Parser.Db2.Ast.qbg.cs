/*
 * Holds a parsed MERGE statement and turns it into the common Merge model. AsOmniStatement2 copies
 * the target name and alias, the source and the join condition, then maps each WHEN clause through
 * ToMergeMatchItem by its action type. Clauses with no mapping come back as null and are dropped,
 * so the result's Matches can be shorter than MatchClauses. Child nodes assigned through the
 * properties take this node as their parent, and AcceptChildren walks them in a fixed order for
 * visitors.
 */
using System;
using System.Linq;
using System.Runtime.CompilerServices;
using Parser.Base;
using Parser.Omni;
using Parser.Omni.Ast;

#nullable disable

namespace Parser.Db2.Ast;

internal sealed class MergeStatement4 : Statement
{
    public MergeStatement4(TextRange TextRange) : base(TextRange)
    {
    }

    /// <summary>
    /// Read and written only through IsOutputRequested and SetOutputRequested; false until set.
    /// </summary>
    private bool outputRequested;

    /// <summary>
    /// TargetTable, its TableName, SourceTable and MergeCondition must be set before calling, since
    /// each is dereferenced without a null check. Alias may be null, and then stays null in the
    /// result. Clause order is kept.
    /// </summary>
    internal Merge AsOmniStatement2()
    {
        return new Merge(TextRange)
        {
            TableName = TargetTable.TableName.ToOmniFullName(),
            Alias = TargetTable.Alias?.ToOmniIdentifier(),
            TableSource = SourceTable.ToOmniTableReference(),
            MergeCondition = MergeCondition.AsOmniExpression(),
            Matches = MatchClauses.Select(clause => ToMergeMatchItem(clause))
                .Where(static item => item != null)
                .ToArray(),
        };
    }

    /// <summary>
    /// Update and Delete become matched items holding one MergeMatched entry, and Insert becomes a
    /// not-matched-by-target item. Any other action type gives null, which the caller filters out.
    /// </summary>
    private static MergeMatchItem ToMergeMatchItem(MergeWhenNode clause)
    {
        switch (clause.GetActionType())
        {
            case MergeActionType.Update:
                {
                    // The clause's update items become the SET list of the single matched action,
                    // and its condition goes to MatchedCondition.
                    return new MergeMatchItem(clause.TextRange)
                    {
                        Type = MergeMatchType.Matched,
                        MatchedCondition = clause.Condition?.AsOmniExpression(),
                        NotMatchedCondition = null,
                        MatchedList = new[]{
                            new MergeMatched(clause.TextRange)
                        {
                            Type = MergeMatchedType.Set,
                            SetItems = clause.UpdateItems.Select(static s => s.ToOmniSetClauseItem())
                                .ToArray(),
                        },
                        },
                        TargetNotMatched = null,
                        SourceNotMatchedList = null,
                    };
                }

            case MergeActionType.Delete:
                {
                    return new MergeMatchItem(clause.TextRange)
                    {
                        Type = MergeMatchType.Matched,
                        MatchedCondition = clause.Condition?.AsOmniExpression(),
                        NotMatchedCondition = null,
                        MatchedList = new[]{
                            new MergeMatched(clause.TextRange)
                        {
                            // Delete has no assignments, so SetItems is an empty array rather than
                            // null.
                            Type = MergeMatchedType.Delete,
                            SetItems = Array.Empty<SetClauseItem>(),
                        },
                        },
                        TargetNotMatched = null,
                        SourceNotMatchedList = null,
                    };
                }

            case MergeActionType.Insert:
                {
                    // Each insert column becomes a FullName with only Obj set. Only the first
                    // VALUES row is used: with rows (1, 2) and (3, 4), Values holds the converted
                    // 1 and 2, and the second row is dropped. A missing VALUES list, or one with
                    // no rows, gives an empty Values array.
                    return new MergeMatchItem(clause.TextRange)
                    {
                        Type = MergeMatchType.NotMatchedByTarget,
                        MatchedCondition = null,
                        NotMatchedCondition = clause.Condition?.AsOmniExpression(),
                        MatchedList = Array.Empty<MergeMatched>(),
                        TargetNotMatched = new MergeNotMatched(clause.TextRange)
                        {
                            Type = MergeNotMatchedType.Values,
                            Columns = clause.InsertItems.Select(item => new FullName(item.TextRange)
                            {
                                Obj = item.ToOmniIdentifier(),
                            })
                            .ToArray(),
                            Values = clause.Values is null || clause.Values.Rows is null || clause.Values.Rows.Count <= 0
                                ? Array.Empty<Omni.Ast.Expression>()
                                : clause.Values.Rows[0].Expressions.Select(s => s.AsOmniExpression())
                                .ToArray(),
                        },
                        SourceNotMatchedList = null,
                    };
                }
        }

        return null;
    }

    internal bool IsOutputRequested()
    {
        return outputRequested;
    }

    internal void SetOutputRequested(bool requested)
    {
        outputRequested = requested;
    }

    private WithClauseNode2 withClause;

    /// <summary>
    /// Assigning a node makes this statement its parent; assigning null just stores null.
    /// </summary>
    [Child]
    internal WithClauseNode2 WithClause { get => withClause; set { withClause = value; value?.SetParentNode(this); } }

    private TableNameAliasNode targetTable;

    [Child]
    internal TableNameAliasNode TargetTable { get => targetTable; set { targetTable = value; value?.SetParentNode(this); } }

    private TableReferenceNode3 sourceTable;

    [Child]
    internal TableReferenceNode3 SourceTable { get => sourceTable; set { sourceTable = value; value?.SetParentNode(this); } }

    private Expression mergeCondition;

    [Child]
    internal Expression MergeCondition { get => mergeCondition; set { mergeCondition = value; value?.SetParentNode(this); } }

    private OwnedList<MergeWhenNode> matchClauses;

    /// <summary>
    /// Created on first read with this node as owner, so the getter never returns null.
    /// </summary>
    [Child]
    internal OwnedList<MergeWhenNode> MatchClauses { [MethodImpl(MethodImplOptions.AggressiveInlining)] get => matchClauses ??= new OwnedList<MergeWhenNode>(this); }

    public override string NodeName => StringResolver.GetString(-322516788);

    /// <summary>
    /// Visits the WITH clause, target, source and condition, then each non-null WHEN clause in list
    /// order, and last the base class's children.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (this.WithClause is not null) visitor.Visit(WithClause);
        if (this.TargetTable is not null) visitor.Visit(TargetTable);
        if (this.SourceTable is not null) visitor.Visit(SourceTable);
        if (this.MergeCondition is not null) visitor.Visit(MergeCondition);
        if (this.MatchClauses is not null)
        {
            foreach (var item in MatchClauses)
            {
                if (item is not null) visitor.Visit(item);
            }
        }

        base.AcceptChildren(ref visitor);
    }
}
