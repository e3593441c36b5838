/*
 * Query rules of TeradataSemanticParser, written from their callers: one query specification
 * (SELECT or SEL, the quantifier, TOP, the select list, FROM, WHERE, GROUP BY, HAVING and QUALIFY)
 * into a QuerySpecification2, one common table expression of a WITH list, an expression with an
 * optional alias, and one table reference of a FROM list (a table name or a derived table, with an
 * optional alias and column aliases).
 */
using Parser.Base;
using Parser.Teradata;
using Parser.Teradata.Ast;

internal sealed partial class TeradataSemanticParser : BaseSemantic
{
    private bool ParseQuerySpecification(out QuerySpecification2 query)
    {
        query = new QuerySpecification2(LookAheadToken.TextRange);
        if (!IsCurrentToken(TokenId.Select) && !IsCurrentToken(TokenId.Sel))
            return false;
        Advance();

        if (PeekTokenKind() == TokenId.Distinct)
        {
            Advance();
            query.SetQuantifier(SelectQuantifierType.Distinct);
        }
        else if (PeekTokenKind() == TokenId.All)
        {
            Advance();
            query.SetQuantifier(SelectQuantifierType.All);
        }

        if (PeekTokenKind() == TokenId.Top)
        {
            // TOP n [PERCENT] [WITH TIES]
            Advance();
            if (!ParsePrimaryExpression(out Expression top)) return false;
            query.TopExpression = top;
            if (PeekTokenKind() == TokenId.Percent)
                Advance();
            if (IsCurrentToken(TokenId.With) && IsNextToken(TokenId.Ties))
            {
                Advance();
                Advance();
                query.SetWithTies(true);
            }
        }

        if (!ParseQuerySelectItem(out SelectItemNode first)) return false;
        query.SelectItems.Add(first);
        while (PeekTokenKind() == TokenId.Comma)
        {
            Advance();
            if (!ParseQuerySelectItem(out SelectItemNode next)) return false;
            query.SelectItems.Add(next);
        }

        if (PeekTokenKind() == TokenId.From)
        {
            Advance();
            if (!ParseIndexSpec(out FromItem source)) return false;
            query.FromItems.Add(source);
            while (PeekTokenKind() == TokenId.Comma)
            {
                Advance();
                if (!ParseIndexSpec(out FromItem nextSource)) return false;
                query.FromItems.Add(nextSource);
            }
        }

        if (PeekTokenKind() == TokenId.Where)
        {
            if (!ParseExpressionClause(out WrappedExpression2 where)) return false;
            query.Where = where;
        }

        if (IsCurrentTokenPair(TokenId.Group, TokenId.By))
        {
            Advance();
            var groupBy = new ColumnList2(Token.TextRange);
            Advance();
            do
            {
                if (groupBy.Columns.Count > 0)
                    Advance(); // the comma
                var item = new GroupByClauseNode(LookAheadToken.TextRange);
                if (!ParseOrExpression(out Expression grouping)) return false;
                item.SetGroupByKind(GroupByClauseItemKind.Expression);
                item.PrimaryExpression = grouping;
                item.EndOffset = Token.EndOffset;
                groupBy.Columns.Add(item);
            }
            while (PeekTokenKind() == TokenId.Comma);
            groupBy.EndOffset = Token.EndOffset;
            query.GroupBy = groupBy;
        }

        if (PeekTokenKind() == TokenId.Having)
        {
            Advance();
            if (!ParseOrExpression(out Expression having)) return false;
            query.HavingExpression = having;
        }

        if (PeekTokenKind() == TokenId.Qualify)
        {
            Advance();
            if (!ParseOrExpression(out Expression qualify)) return false;
            query.Qualify = qualify;
        }

        query.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// One item of a select list: * (kept as the name the select-list converter turns into a
    /// star), or an expression with an optional alias.
    /// </summary>
    private bool ParseQuerySelectItem(out SelectItemNode item)
    {
        item = new SelectItemNode(LookAheadToken.TextRange);
        if (!ParseSelectItem(out Expression expression)) return false;
        item.SelectExpression = expression;
        if (TryParseAlias(out IdentifierNode alias))
            item.Alias = alias;
        item.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// An expression, with the parenthesized phrase ParseExpressionWithAlias reads after it (a
    /// data type, FORMAT, TITLE, NAMED); an alias after it is left for the caller.
    /// </summary>
    private bool ParseAliasedExpression(out Expression result)
    {
        return ParseExpressionWithAlias(out result);
    }

    /// <summary>
    /// [AS] alias. Without AS only a plain or quoted identifier, or a non-reserved keyword, can
    /// be an alias, so the keywords that start the next clause (FROM, WHERE, JOIN, ...) stay.
    /// </summary>
    private bool TryParseAlias(out IdentifierNode alias)
    {
        alias = null;
        if (PeekTokenKind() == TokenId.As)
        {
            Advance();
            return ParseObjectName(out alias);
        }
        var kind = PeekTokenKind();
        if (kind == TokenId.Identifier || kind == TokenId.QuotedIdentifier
            || (kind > TokenId.NonReservedKeywordStart && kind < TokenId.NonReservedKeywordEnd))
        {
            return ParseObjectName(out alias);
        }
        return false;
    }

    /// <summary>name [(column, ...)] AS (query)</summary>
    private bool ParseCommonTableExpression(out ItemListNode cte)
    {
        cte = new ItemListNode(LookAheadToken.TextRange);
        if (!ParseObjectName(out IdentifierNode name)) return false;
        cte.Head = name;
        if (PeekTokenKind() == TokenId.OpenParen)
        {
            Advance();
            do
            {
                if (cte.Items.Count > 0)
                    Advance(); // the comma
                if (!ParseObjectName(out IdentifierNode column)) return false;
                cte.Items.Add(column);
            }
            while (PeekTokenKind() == TokenId.Comma);
            if (!ExpectToken(TokenId.CloseParen)) return false;
        }
        if (!ExpectToken(TokenId.As) || !ExpectToken(TokenId.OpenParen)) return false;
        if (!ParseSelectStatement(out SubqueryExpression body)) return false;
        cte.Tail = body;
        if (!ExpectToken(TokenId.CloseParen)) return false;
        cte.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// A table name or a parenthesized query, then an optional alias and, after an alias, an
    /// optional column alias list.
    /// </summary>
    private bool ParseTableReference(out TableReferenceNode2 table)
    {
        table = new TableReferenceNode2(LookAheadToken.TextRange);
        if (IsSubqueryStart())
        {
            Advance();
            if (!ParseSelectStatement(out SubqueryExpression derived)) return false;
            table.DerivedTable = derived;
            if (!ExpectToken(TokenId.CloseParen)) return false;
        }
        else
        {
            if (!ParseObjectName(out QualifiedNameExpression name)) return false;
            table.TableName = name;
        }

        if (TryParseAlias(out IdentifierNode alias))
        {
            table.Alias = alias;
            if (PeekTokenKind() == TokenId.OpenParen)
            {
                Advance();
                do
                {
                    if (table.ColumnAliases.Count > 0)
                        Advance(); // the comma
                    if (!ParseObjectName(out IdentifierNode column)) return false;
                    table.ColumnAliases.Add(column);
                }
                while (PeekTokenKind() == TokenId.Comma);
                if (!ExpectToken(TokenId.CloseParen)) return false;
            }
        }

        table.EndOffset = Token.EndOffset;
        return true;
    }
}

internal sealed partial class TeradataSemanticParser
{
    /// <summary>
    /// [RECURSIVE] VIEW name [(column, ...)] AS [LOCKING ...] query, after CREATE or REPLACE; the
    /// replace flag comes from IsReplacing, which the CREATE and REPLACE routines set.
    /// </summary>
    private bool ParseCreateViewStatement(out CreateViewStatement4 view)
    {
        view = new CreateViewStatement4(LookAheadToken.TextRange);
        view.SetIsReplace(IsReplacing);
        if (PeekTokenKind() == TokenId.Recursive)
            Advance();
        if (!ExpectToken(TokenId.View)) return false;
        if (!ParseObjectName(out QualifiedNameExpression name)) return false;
        view.Name = name;
        if (PeekTokenKind() == TokenId.OpenParen)
        {
            Advance();
            do
            {
                if (view.Aliases.Count > 0)
                    Advance(); // the comma
                if (!ParseObjectName(out IdentifierNode column)) return false;
                view.Aliases.Add(column);
            }
            while (PeekTokenKind() == TokenId.Comma);
            if (!ExpectToken(TokenId.CloseParen)) return false;
        }
        if (!ExpectToken(TokenId.As)) return false;
        if (IsCurrentToken(TokenId.Locking) || IsCurrentToken(TokenId.Lock))
        {
            // LOCKING [ROW|TABLE|...] name FOR ACCESS is a request modifier; it stays in the source.
            while (!IsAtEnd && !IsCurrentToken(TokenId.Select) && !IsCurrentToken(TokenId.Sel) && !IsCurrentToken(TokenId.With))
                Advance();
        }
        var parenthesized = IsSubqueryStart();
        if (parenthesized)
            Advance();
        if (!ParseSelectStatement(out SubqueryExpression query)) return false;
        view.Select = query;
        if (parenthesized && !ExpectToken(TokenId.CloseParen)) return false;
        view.EndOffset = Token.EndOffset;
        return true;
    }
}
