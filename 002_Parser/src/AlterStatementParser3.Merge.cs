/*
 * MERGE and the DECLARE variable item of the Sybase parser, ported from the SQL Server parser
 * (Semantic.Statements.cs, AlterStatementParser.SelectList.cs) and adapted to this class's own readers:
 * ParseMultipartName for names, ParseBooleanExpression for conditions and values,
 * ParseWithNameList for table hints, ParseIntoTargetList for OUTPUT and TryParseDataType for
 * types. The parts go into the slots the base printer and the binders read.
 */
using System.Collections.Generic;
using Parser.TSQL.Base;
using Parser.TSQL.Base.Ast;

internal sealed partial class AlterStatementParser3
{
    /// <summary>
    /// One DECLARE item: a name, an optional AS, a data type, an optional NOT NULL or NULL and an
    /// optional = value. The item ends at its last part, so the next statement is left to the caller.
    /// </summary>
    private bool ParseMergeUsingClause(out DeclaredTypeNode node)
    {
        node = new DeclaredTypeNode(LookAheadToken.TextRange);
        if (!ParseTextKeyword(out SimpleName name)) return false;
        node.Identifier = name;
        if (GetLookAheadTokenKind() == TokenId.As) Advance();
        if (!TryParseDataType(out DataTypeSpec dataType)) return false;
        node.DataType = dataType;
        switch (GetLookAheadTokenKind())
        {
            case TokenId.Not:
                Advance();
                if (!TryConsumeToken(TokenId.Null)) return false;
                node.SetIsNullable(true);
                break;
            case TokenId.Null:
                Advance();
                node.SetIsNullable(false);
                break;
        }
        if (GetLookAheadTokenKind() == TokenId.Equality)
        {
            Advance();
            if (!ParseBooleanExpression(out SqlExpression value)) return false;
            node.Value = value;
        }
        node.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// MERGE [TOP (n)] [INTO] target [WITH (hints)] [[AS] alias] USING source ON condition
    /// WHEN ... [WHEN ...] [FOR ...] [OUTPUT ...] [OPTION (...)], in the slots of the SQL Server
    /// parser: TOP in WhenMatched, target in Source, hints in WhenNotMatched, alias in Subquery,
    /// source in Predicate, condition in Alias, FOR in Filter, OUTPUT in Ordering.
    /// </summary>
    private bool ParseMergeStatement(out MergeStatement8 node)
    {
        node = new MergeStatement8(LookAheadToken.TextRange);
        Advance();
        if (GetLookAheadTokenKind() == TokenId.Top)
        {
            if (!ParseTopClause(out ToggleOptionNode top)) return false;
            node.WhenMatched = top;
        }
        if (GetLookAheadTokenKind() == TokenId.Into) Advance();
        if (!ParseMultipartName(out FullyQualifiedNameNode target)) return false;
        node.Source = target;
        if (GetLookAheadTokenKind() == TokenId.With)
        {
            if (!ParseWithNameList(out WithOptions hints)) return false;
            node.WhenNotMatched = hints;
        }
        if (!AheadIsTokenSequence(TokenId.Using))
        {
            if (GetLookAheadTokenKind() == TokenId.As) Advance();
            if (AheadIsIdentifier())
            {
                if (!ParseIdentifier2(out SimpleName alias)) return false;
                node.Subquery = alias;
            }
            else if (GetLookAheadTokenKind() == TokenId.TempVar)
            {
                if (!ParseRawTokenText(out SimpleName alias)) return false;
                node.Subquery = alias;
            }
            else
            {
                return false;
            }
        }
        if (!TryConsumeToken(TokenId.Using)) return false;
        if (!ParseTableSource(out TableSourceNode source)) return false;
        node.Predicate = source;
        if (!TryConsumeToken(TokenId.On)) return false;
        if (!ParseBooleanExpression(out SqlExpression condition)) return false;
        node.Alias = condition;
        do
        {
            if (!ParseMergeWhenClause(out MergeWhenClause clause)) return false;
            node.Actions.Add(clause);
        }
        while (GetLookAheadTokenKind() == TokenId.When);
        if (GetLookAheadTokenKind() == TokenId.For)
        {
            if (!ParseForClause(out ForClauseNode forClause)) return false;
            node.Filter = forClause;
        }
        if (GetLookAheadTokenKind() == TokenId.Output)
        {
            if (!ParseIntoTargetList(out MultiListNode output)) return false;
            node.Ordering = output;
        }
        if (GetLookAheadTokenKind() == TokenId.Option)
        {
            if (!ParseOptionClause(out OptionClause option)) return false;
            node.QueryOption = option;
        }
        node.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// WHEN MATCHED [AND condition] THEN actions, or WHEN NOT MATCHED [BY TARGET | BY SOURCE]
    /// [AND condition] THEN an INSERT (by target) or actions (by source). The leading WHEN is
    /// consumed unchecked.
    /// </summary>
    private bool ParseMergeWhenClause(out MergeWhenClause node)
    {
        node = new MergeWhenClause(LookAheadToken.TextRange);
        Advance();
        switch (GetLookAheadTokenKind())
        {
            case TokenId.Matched:
                Advance();
                node.SetMatchType(MergeMatchType.Matched);
                if (GetLookAheadTokenKind() == TokenId.And)
                {
                    Advance();
                    if (!ParseBooleanExpression(out SqlExpression condition)) return false;
                    node.ThenAction = condition;
                }
                if (!TryConsumeToken(TokenId.Then)) return false;
                if (!ParseMergeActions(node.MatchedActions)) return false;
                break;
            case TokenId.Not:
                Advance();
                if (!TryConsumeToken(TokenId.Matched)) return false;
                node.SetMatchType(MergeMatchType.NotMatchedByTarget);
                if (GetLookAheadTokenKind() == TokenId.By)
                {
                    Advance();
                    switch (GetLookAheadTokenKind())
                    {
                        case TokenId.Target:
                            Advance();
                            break;
                        case TokenId.Source:
                            Advance();
                            node.SetMatchType(MergeMatchType.NotMatchedBySource);
                            break;
                        default:
                            return false;
                    }
                }
                if (GetLookAheadTokenKind() == TokenId.And)
                {
                    Advance();
                    if (!ParseBooleanExpression(out SqlExpression condition)) return false;
                    node.ElseAction = condition;
                }
                if (!TryConsumeToken(TokenId.Then)) return false;
                if (node.GetMatchType() == MergeMatchType.NotMatchedByTarget)
                {
                    if (!ParseMergeInsertAction(out MergeNotMatchedClause insert)) return false;
                    node.Condition = insert;
                }
                else if (!ParseMergeActions(node.NotMatchedActions))
                {
                    return false;
                }
                break;
            default:
                return false;
        }
        node.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>One DELETE or UPDATE SET action, then more while DELETE or UPDATE follows.</summary>
    private bool ParseMergeActions(Parser.Base.OwnedList<MergeAction> actions)
    {
        do
        {
            if (!ParseMergeAction(out MergeAction action)) return false;
            actions.Add(action);
        }
        while (GetLookAheadTokenKind() is TokenId.Delete or TokenId.Update);
        return true;
    }

    /// <summary>DELETE, or UPDATE SET assignment [, assignment ...].</summary>
    private bool ParseMergeAction(out MergeAction node)
    {
        node = new MergeAction(LookAheadToken.TextRange);
        switch (GetLookAheadTokenKind())
        {
            case TokenId.Delete:
                Advance();
                node.SetMatchedType(MergeMatchedType.Delete);
                break;
            case TokenId.Update:
                Advance();
                if (!TryConsumeToken(TokenId.Set)) return false;
                do
                {
                    if (!ParseCompoundAssignment(out AssignmentNode5 assignment)) return false;
                    node.Actions.Add(assignment);
                    node.SetMatchedType(MergeMatchedType.Set);
                }
                while (TryConsumeToken(TokenId.Comma));
                break;
            default:
                return false;
        }
        node.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>INSERT [(columns)] { DEFAULT VALUES | VALUES (values) }; INSERT is consumed unchecked.</summary>
    private bool ParseMergeInsertAction(out MergeNotMatchedClause node)
    {
        node = new MergeNotMatchedClause(LookAheadToken.TextRange);
        Advance();
        if (TryConsumeToken(TokenId.OpenParen))
        {
            do
            {
                if (!ParseMultipartName(out FullyQualifiedNameNode column)) return false;
                node.Columns.Add(column);
            }
            while (TryConsumeToken(TokenId.Comma));
            if (!TryConsumeToken(TokenId.CloseParen)) return false;
        }
        switch (GetLookAheadTokenKind())
        {
            case TokenId.Default:
                Advance();
                if (!TryConsumeToken(TokenId.Values)) return false;
                node.SetMergeNotMatchedType(MergeNotMatchedType.DefaultValues);
                break;
            case TokenId.Values:
                Advance();
                node.SetMergeNotMatchedType(MergeNotMatchedType.Values);
                if (!TryConsumeToken(TokenId.OpenParen)) return false;
                if (!ParseBooleanExpressionList(out List<SqlExpression> values)) return false;
                node.Actions.AddRange(values);
                if (!TryConsumeToken(TokenId.CloseParen)) return false;
                break;
            default:
                return false;
        }
        node.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>A multi-part target, one of the nine assignment operators and the assigned value.</summary>
    private bool ParseCompoundAssignment(out AssignmentNode5 node)
    {
        node = new AssignmentNode5(LookAheadToken.TextRange);
        if (!ParseMultipartName(out FullyQualifiedNameNode target)) return false;
        node.Target = target;
        AssignmentOperatorType operatorType;
        switch (GetLookAheadTokenKind())
        {
            case TokenId.Equality: operatorType = AssignmentOperatorType.Assignment; break;
            case TokenId.AdditionAssignment: operatorType = AssignmentOperatorType.AdditionAssignment; break;
            case TokenId.SubtractionAssignment: operatorType = AssignmentOperatorType.SubtractionAssignment; break;
            case TokenId.MultiplicationAssignment: operatorType = AssignmentOperatorType.MultiplicationAssignment; break;
            case TokenId.DivisionAssignment: operatorType = AssignmentOperatorType.DivisionAssignment; break;
            case TokenId.ModuloAssignment: operatorType = AssignmentOperatorType.ModuloAssignment; break;
            case TokenId.AndAssignment: operatorType = AssignmentOperatorType.AndAssignment; break;
            case TokenId.XorAssignment: operatorType = AssignmentOperatorType.XorAssignment; break;
            case TokenId.OrAssignment: operatorType = AssignmentOperatorType.OrAssignment; break;
            default: return false;
        }
        Advance();
        node.SetOperatorType(operatorType);
        if (!ParseBooleanExpression(out SqlExpression value)) return false;
        node.Value = value;
        node.EndOffset = Token.EndOffset;
        return true;
    }
}
