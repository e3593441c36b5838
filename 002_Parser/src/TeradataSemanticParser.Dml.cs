/*
 * The data-changing statements of TeradataSemanticParser, written from their callers and the
 * nodes they fill: INSERT (INS) with an optional column list and either VALUES, a bare value list
 * or a query; UPDATE (UPD) with a target, an optional alias, a SET list and an optional WHERE; and
 * DELETE (DEL) with a target, an optional alias, [ALL] and an optional WHERE. Each statement's
 * range runs from its keyword to the last token read.
 */
using Parser.Base;
using Parser.Teradata;
using Parser.Teradata.Ast;

internal sealed partial class TeradataSemanticParser : BaseSemantic
{
    private bool ParseInsertStatement(out TeradataInsertStatement statement)
    {
        statement = new TeradataInsertStatement(LookAheadToken.TextRange);
        Advance(); // INSERT or INS
        if (PeekTokenKind() == TokenId.Into)
            Advance();
        if (!ParseObjectName(out QualifiedNameExpression table)) return false;
        statement.TableSource = table;

        // (column, ...) followed by SELECT, VALUES or WITH
        if (IsInsertSelectStart() && !ParseNameList(statement.InsertColumnList)) return false;

        if (PeekTokenKind() == TokenId.Values)
        {
            Advance();
            if (!ParseInsertValues(statement.ValueExpressionList)) return false;
        }
        else if (IsCurrentTokenPair(TokenId.Default, TokenId.Values))
        {
            Advance();
            Advance();
        }
        else if (IsCurrentToken(TokenId.Select) || IsCurrentToken(TokenId.Sel) || IsCurrentToken(TokenId.With) || IsSubqueryStart())
        {
            var parenthesized = IsSubqueryStart();
            if (parenthesized)
                Advance();
            if (!ParseSelectStatement(out SubqueryExpression query)) return false;
            statement.QuerySourceNode = query;
            if (parenthesized && !ExpectToken(TokenId.CloseParen)) return false;
        }
        else if (IsCurrentToken(TokenId.OpenParen))
        {
            // Teradata takes the value list without VALUES: INSERT INTO t (1, 'a').
            if (!ParseInsertValues(statement.ValueExpressionList)) return false;
        }
        else
        {
            return false;
        }

        statement.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>( expression, ... ) into values (an INSERT's ValueExpressionList or a MERGE's).</summary>
    private bool ParseInsertValues(OwnedList<Expression> values)
    {
        if (!ExpectToken(TokenId.OpenParen)) return false;
        if (PeekTokenKind() != TokenId.CloseParen)
        {
            do
            {
                if (values.Count > 0)
                    Advance(); // the comma
                if (!ParseOrExpression(out Expression value)) return false;
                values.Add(value);
            }
            while (PeekTokenKind() == TokenId.Comma);
        }
        return ExpectToken(TokenId.CloseParen);
    }

    private bool ParseUpdateStatement(out TeradataUpdateStatement statement)
    {
        statement = new TeradataUpdateStatement(LookAheadToken.TextRange);
        Advance(); // UPDATE or UPD
        if (!ParseTargetTable(out AliasDeclaration target)) return false;
        statement.Table = target;
        if (!ExpectToken(TokenId.Set)) return false;
        do
        {
            if (statement.Assignments.Count > 0)
                Advance(); // the comma
            var assignment = new TeradataAssignment(LookAheadToken.TextRange);
            if (!ParseObjectName(out IdentifierNode column)) return false;
            assignment.Target = column;
            if (!ExpectToken(TokenId.Equality)) return false;
            if (!ParseOrExpression(out Expression value)) return false;
            assignment.Value = value;
            assignment.EndOffset = Token.EndOffset;
            statement.Assignments.Add(assignment);
        }
        while (PeekTokenKind() == TokenId.Comma);

        if (PeekTokenKind() == TokenId.Where)
        {
            if (!ParseExpressionClause(out WrappedExpression2 where)) return false;
            statement.Where = where;
        }
        statement.EndOffset = Token.EndOffset;
        return true;
    }

    private bool ParseDeleteStatement(out DeleteStatement3 statement)
    {
        statement = new DeleteStatement3(LookAheadToken.TextRange);
        Advance(); // DELETE or DEL
        if (PeekTokenKind() == TokenId.From)
            Advance();
        if (!ParseTargetTable(out AliasDeclaration target)) return false;
        statement.Table = target;
        if (PeekTokenKind() == TokenId.All)
        {
            // DELETE FROM t ALL removes every row, as a DELETE without WHERE does.
            Advance();
        }
        else if (PeekTokenKind() == TokenId.Where)
        {
            if (!ParseExpressionClause(out WrappedExpression2 where)) return false;
            statement.Where = where;
        }
        statement.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>A table name with an optional [AS] alias.</summary>
    private bool ParseTargetTable(out AliasDeclaration target)
    {
        target = new AliasDeclaration(LookAheadToken.TextRange);
        if (!ParseObjectName(out QualifiedNameExpression table)) return false;
        target.AliasName = table;
        if (PeekTokenKind() != TokenId.Set && TryParseAlias(out IdentifierNode alias))
            target.AliasValue = alias;
        target.EndOffset = Token.EndOffset;
        return true;
    }
}

internal sealed partial class TeradataSemanticParser
{
    /// <summary>
    /// DROP [TEMPORARY] TABLE | VIEW | MACRO | PROCEDURE | TRIGGER | FUNCTION | TYPE | DATABASE |
    /// USER | PROFILE | ROLE | [JOIN | HASH] INDEX | STATISTICS ... name. The object kind goes to
    /// the node and the name to Name; what follows the name (an index's ON table, a type's
    /// options) stays in the source up to the end of the statement.
    /// </summary>
    private bool ParseDropStatement(out DropStatementNode statement)
    {
        statement = new DropStatementNode(LookAheadToken.TextRange);
        if (!ExpectToken(TokenId.Drop)) return false;
        DropObjectKind kind;
        switch (PeekTokenKind())
        {
            case TokenId.Temporary:
                Advance();
                if (!ExpectToken(TokenId.Table)) return false;
                kind = DropObjectKind.TemporaryTable;
                break;
            case TokenId.Table: Advance(); kind = DropObjectKind.Table; break;
            case TokenId.View: Advance(); kind = DropObjectKind.View; break;
            case TokenId.Macro: Advance(); kind = DropObjectKind.Macro; break;
            case TokenId.Procedure: Advance(); kind = DropObjectKind.Procedure; break;
            case TokenId.Trigger: Advance(); kind = DropObjectKind.Trigger; break;
            case TokenId.Function: Advance(); kind = DropObjectKind.Function; break;
            case TokenId.Type: Advance(); kind = DropObjectKind.Type; break;
            case TokenId.Database: Advance(); kind = DropObjectKind.Database; break;
            case TokenId.User: Advance(); kind = DropObjectKind.User; break;
            case TokenId.Profile: Advance(); kind = DropObjectKind.Profile; break;
            case TokenId.Role: Advance(); kind = DropObjectKind.Role; break;
            case TokenId.Index: Advance(); kind = DropObjectKind.Index; break;
            case TokenId.Join:
                Advance();
                if (!ExpectToken(TokenId.Index)) return false;
                kind = DropObjectKind.JoinIndex;
                break;
            case TokenId.Hash:
                Advance();
                if (!ExpectToken(TokenId.Index)) return false;
                kind = DropObjectKind.HashIndex;
                break;
            case TokenId.Statistics:
            case TokenId.Stats:
                Advance();
                kind = DropObjectKind.Statistics;
                break;
            case TokenId.Schema: Advance(); kind = DropObjectKind.Schema; break;
            case TokenId.Zone: Advance(); kind = DropObjectKind.Zone; break;
            case TokenId.Map: Advance(); kind = DropObjectKind.Map; break;
            case TokenId.Cast: Advance(); kind = DropObjectKind.Cast; break;
            case TokenId.Ordering: Advance(); kind = DropObjectKind.Ordering; break;
            case TokenId.Transform: Advance(); kind = DropObjectKind.Transform; break;
            case TokenId.Authorization: Advance(); kind = DropObjectKind.Authorization; break;
            case TokenId.Constraint: Advance(); kind = DropObjectKind.Constraint; break;
            default: return false;
        }
        statement.SetObjectKind(kind);

        if (kind != DropObjectKind.Statistics)
        {
            if (!ParseObjectName(out QualifiedNameExpression name)) return false;
            statement.Name = name;
        }
        while (!IsAtEnd && !IsCurrentToken(TokenId.Semicolon))
            Advance();
        statement.EndOffset = Token.EndOffset;
        return true;
    }
}
