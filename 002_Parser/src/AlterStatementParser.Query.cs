/*
 * Query-level parsers of the SQL Server parser that its FROM clause and statement dispatch call
 * and no file held, written from those callers and from what the T-SQL printer reads back from
 * their nodes (PrintTableHint: the hint kind, INDEX's items, FORCESEEK's index and columns), and
 * the common table expressions of a WITH list.
 */
using Parser.Base;
using Parser.TSQL.Base;
using Parser.TSQL.Base.Ast;

internal sealed partial class AlterStatementParser
{
    /// <summary>
    /// One table hint of WITH ( ... ): INDEX ( index [ , ... ] ) or INDEX = index, FORCESEEK
    /// [ ( index ( column [ , ... ] ) ) ], SPATIAL_WINDOW_MAX_CELLS = n, or one of the hint words.
    /// </summary>
    private bool ParseTableHint(out TableHintClause hint)
    {
        hint = new TableHintClause(LookAheadToken.TextRange);
        var kind = GetLookAheadTokenKind();
        Advance();
        switch (kind)
        {
            case TokenId.Index:
                hint.SetTableHintType(TableHintType.Index);
                if (TryConsumeToken(TokenId.Equality))
                {
                    if (!ParseIndexHintValue(out SqlExpression single)) return false;
                    hint.FirstItems.Add(single);
                    break;
                }
                if (!TryConsumeToken(TokenId.OpenParen)) return false;
                do
                {
                    if (!ParseIndexHintValue(out SqlExpression index)) return false;
                    hint.FirstItems.Add(index);
                } while (TryConsumeToken(TokenId.Comma));
                if (!TryConsumeToken(TokenId.CloseParen)) return false;
                break;
            case TokenId.Forceseek:
                hint.SetTableHintType(TableHintType.ForceSeek);
                if (TryConsumeToken(TokenId.OpenParen))
                {
                    if (!ParseIdentifier2(out SimpleName index)) return false;
                    hint.Source = index;
                    if (!TryConsumeToken(TokenId.OpenParen)) return false;
                    do
                    {
                        if (!ParseIdentifier2(out SimpleName column)) return false;
                        hint.HintList.Add(column);
                    } while (TryConsumeToken(TokenId.Comma));
                    if (!TryConsumeToken(TokenId.CloseParen)) return false;
                    if (!TryConsumeToken(TokenId.CloseParen)) return false;
                }
                break;
            case TokenId.Spatial_Window_Max_Cells:
                hint.SetTableHintType(TableHintType.SpatialWindowMaxCells);
                if (!TryConsumeToken(TokenId.Equality)) return false;
                if (!ParseOrExpression(out SqlExpression cells)) return false;
                hint.Target = cells;
                break;
            case TokenId.Fastfirstrow: hint.SetTableHintType(TableHintType.FastFirstRow); break;
            case TokenId.Forcescan: hint.SetTableHintType(TableHintType.ForceScan); break;
            case TokenId.Holdlock: hint.SetTableHintType(TableHintType.HoldLock); break;
            case TokenId.Noexpand: hint.SetTableHintType(TableHintType.NoExpand); break;
            case TokenId.Nolock: hint.SetTableHintType(TableHintType.NoLock); break;
            case TokenId.Nowait: hint.SetTableHintType(TableHintType.NoWait); break;
            case TokenId.Paglock: hint.SetTableHintType(TableHintType.PagLock); break;
            case TokenId.Readcommitted: hint.SetTableHintType(TableHintType.ReadCommitted); break;
            case TokenId.Readcommittedlock: hint.SetTableHintType(TableHintType.ReadCommittedLock); break;
            case TokenId.Readpast: hint.SetTableHintType(TableHintType.ReadPast); break;
            case TokenId.Readuncommitted: hint.SetTableHintType(TableHintType.ReadUncommitted); break;
            case TokenId.Repeatableread: hint.SetTableHintType(TableHintType.RepeatableRead); break;
            case TokenId.Rowlock: hint.SetTableHintType(TableHintType.RowLock); break;
            case TokenId.Serializable: hint.SetTableHintType(TableHintType.Serializable); break;
            case TokenId.Snapshot: hint.SetTableHintType(TableHintType.Snapshot); break;
            case TokenId.Tablock: hint.SetTableHintType(TableHintType.TabLock); break;
            case TokenId.Tablockx: hint.SetTableHintType(TableHintType.TabLockX); break;
            case TokenId.Updlock: hint.SetTableHintType(TableHintType.UpdLock); break;
            case TokenId.Xlock: hint.SetTableHintType(TableHintType.XLock); break;
            default:
                return false;
        }

        hint.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>An index named in an INDEX hint: its number or its name.</summary>
    private bool ParseIndexHintValue(out SqlExpression index)
    {
        if (GetLookAheadTokenKind() == TokenId.IntegerLiteral)
            return ParseOrExpression(out index);
        index = null!;
        if (!ParseIdentifier2(out SimpleName name)) return false;
        index = name;
        return true;
    }

    /// <summary>
    /// One common table expression of a WITH list: name [ ( column [ , ... ] ) ] AS ( query ),
    /// the name in Key, the columns in Extras and the query in Value.
    /// </summary>
    private bool ParseWithItem(out KeyValueNode item)
    {
        item = new KeyValueNode(LookAheadToken.TextRange);
        if (!ParseIdentifier2(out SimpleName name)) return false;
        item.Key = name;
        if (TryConsumeToken(TokenId.OpenParen))
        {
            do
            {
                if (!ParseIdentifier2(out SimpleName column)) return false;
                item.Extras.Add(column);
            } while (TryConsumeToken(TokenId.Comma));
            if (!TryConsumeToken(TokenId.CloseParen)) return false;
        }
        if (!TryConsumeToken(TokenId.As)) return false;
        if (!TryConsumeToken(TokenId.OpenParen)) return false;
        if (!ParseQueryTail(out QueryExpressionNode query)) return false;
        item.Value = query;
        if (!TryConsumeToken(TokenId.CloseParen)) return false;
        item.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// WITH common_table_expression [ , ... ] and the statement that uses them (WITH ahead). The
    /// list is kept on a SELECT (its WithClause); the other statements a WITH may lead (INSERT,
    /// UPDATE, DELETE, MERGE) have no slot for it, so only their own node is kept.
    /// </summary>
    private bool ParseCommonTableExpression(out Statement statement)
    {
        statement = null!;
        if (!ParseWithXmlNamespacesClause(out ListNode with)) return false;
        if (AheadIsTokenSequence(TokenId.Select) || AheadIsTokenSequence(TokenId.OpenParen, TokenId.Select))
        {
            if (!ParseSelectStatementBody(out SelectStatement select)) return false;
            select.WithClause = with;
            statement = select;
            return true;
        }
        if (!ParseStatement(out Statement? inner) || inner is null) return false;
        statement = inner;
        return true;
    }
}
