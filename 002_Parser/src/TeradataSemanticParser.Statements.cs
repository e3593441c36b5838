/*
 * Statement rules of TeradataSemanticParser written from ParseStatement2's dispatch and the nodes
 * they fill: SHOW, SET, CALL, and the statements that ParseStatement2 hands to the general
 * other-statement rule (COMMENT, GRANT, REVOKE, ROLLBACK, COMMIT, DATABASE, RENAME, EXEC, ...).
 * Each reads what the node keeps and leaves the rest of the statement in its source range, which
 * runs from the first keyword to the end of the statement.
 */
using Parser.Base;
using Parser.Teradata;
using Parser.Teradata.Ast;

internal sealed partial class TeradataSemanticParser : BaseSemantic
{
    /// <summary>
    /// SHOW [TABLE | VIEW | MACRO | PROCEDURE | ...] name, or SHOW followed by a query (SHOW
    /// SELECT ..., kept as Statement2).
    /// </summary>
    private bool ParseShowStatement(out HelpStatement statement)
    {
        statement = new HelpStatement(LookAheadToken.TextRange);
        if (!ExpectToken(TokenId.Show)) return false;
        var kind = PeekTokenKind() switch
        {
            TokenId.Table => HelpKind.Table,
            TokenId.View => HelpKind.View,
            TokenId.Macro => HelpKind.Macro,
            TokenId.Procedure => HelpKind.Procedure,
            TokenId.Trigger => HelpKind.Trigger,
            TokenId.Function => HelpKind.Function,
            TokenId.Type => HelpKind.Type,
            TokenId.Database => HelpKind.Database,
            TokenId.User => HelpKind.User,
            TokenId.Cast => HelpKind.Cast,
            TokenId.Method => HelpKind.Method,
            TokenId.Schema => HelpKind.Schema,
            TokenId.Index => HelpKind.Index,
            TokenId.Statistics or TokenId.Stats => HelpKind.Statistics,
            _ => HelpKind.Other,
        };
        statement.SetKind(kind);
        if (kind == HelpKind.Other)
        {
            if (!ParseStatement2(out Statement inner)) return false;
            statement.Statement2 = inner;
        }
        else
        {
            Advance();
            if (!ParseObjectName(out QualifiedNameExpression name)) return false;
            statement.Target = name;
            SkipToStatementEnd();
        }
        statement.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// SET QUERY_BAND = ..., SET SESSION ..., SET TIME ZONE ..., SET ROLE ..., SET TRANSFORM GROUP
    /// ..., or SET name = expression inside a routine.
    /// </summary>
    private bool ParseSetStatement(out SetStatement4 statement)
    {
        statement = new SetStatement4(LookAheadToken.TextRange);
        if (!ExpectToken(TokenId.Set)) return false;
        switch (PeekTokenKind())
        {
            case TokenId.Query_Band:
                statement.SetKind(SetStatementKind.QueryBand);
                SkipToStatementEnd();
                break;
            case TokenId.Session:
                statement.SetKind(SetStatementKind.Session);
                SkipToStatementEnd();
                break;
            case TokenId.Time:
                statement.SetKind(SetStatementKind.TimeZone);
                SkipToStatementEnd();
                break;
            case TokenId.Role:
                statement.SetKind(SetStatementKind.Role);
                SkipToStatementEnd();
                break;
            case TokenId.Transform:
                statement.SetKind(SetStatementKind.TransformGroup);
                SkipToStatementEnd();
                break;
            default:
                statement.SetKind(SetStatementKind.Variable);
                if (!ParseObjectName(out QualifiedNameExpression target)) return false;
                statement.SecondaryValue = target;
                if (!ExpectToken(TokenId.Equality)) return false;
                if (!ParseOrExpression(out Expression value)) return false;
                statement.PrimaryValue = value;
                break;
        }
        statement.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>CALL name [(arguments)]: the procedure name goes to Header.</summary>
    private bool TryParseDefinitionClause(out TeradataBlockStatement2 statement)
    {
        statement = new TeradataBlockStatement2(LookAheadToken.TextRange);
        if (!ExpectToken(TokenId.Call)) return false;
        if (!ParseObjectName(out QualifiedNameExpression name)) return false;
        statement.Header = name;
        if (IsCurrentToken(TokenId.OpenParen) && !SkipParenthesizedGroup()) return false;
        statement.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// The statements ParseStatement2 has no rule of their own for; the first keyword tells which
    /// one it is, and the statement runs to its end.
    /// </summary>
    private bool ParseOtherStatement(out AlterObjectStatement statement)
    {
        statement = new AlterObjectStatement(LookAheadToken.TextRange);
        statement.SetOtherKind(PeekTokenKind() switch
        {
            TokenId.Comment => OtherStatementKind.Comment,
            TokenId.Grant => OtherStatementKind.Grant,
            TokenId.Revoke => OtherStatementKind.Revoke,
            TokenId.Lock => OtherStatementKind.Lock,
            TokenId.Locking => OtherStatementKind.Locking,
            TokenId.Abort => OtherStatementKind.Abort,
            TokenId.Rollback => OtherStatementKind.Rollback,
            TokenId.Commit => OtherStatementKind.Commit,
            TokenId.Checkpoint => OtherStatementKind.Checkpoint,
            TokenId.Give => OtherStatementKind.Give,
            TokenId.Diagnostic => OtherStatementKind.Diagnostic,
            TokenId.Flush => OtherStatementKind.Flush,
            TokenId.Rename => OtherStatementKind.Rename,
            TokenId.Database => OtherStatementKind.Database,
            TokenId.Logging => OtherStatementKind.Logging,
            TokenId.Exec or TokenId.Execute => OtherStatementKind.Execute,
            TokenId.Prepare => OtherStatementKind.Prepare,
            TokenId.Using => OtherStatementKind.Using,
            TokenId.Restart => OtherStatementKind.Restart,
            _ => OtherStatementKind.Other,
        });
        Advance();
        if (statement.GetOtherKind() is OtherStatementKind.Grant or OtherStatementKind.Revoke)
            ReadGrantParts(statement);
        SkipToStatementEnd();
        statement.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// privilege [(columns)] [, ...] [ON object] TO|FROM grantee [, ...]: the privileges go to
    /// ColumnNames, the object to Target and the grantees to Names, where the binder and the
    /// assessment read them. Where the words stop fitting (REVOKE GRANT OPTION FOR, WITH GRANT
    /// OPTION) the rest is left to SkipToStatementEnd.
    /// </summary>
    private void ReadGrantParts(AlterObjectStatement statement)
    {
        do
        {
            if (!ParsePrivilegeSpec(out PrivilegeStatement privilege)) return;
            statement.ColumnNames.Add(privilege);
            if (IsCurrentToken(TokenId.OpenParen) && !SkipParenthesizedGroup()) return;
        } while (ExpectToken(TokenId.Comma));
        if (ExpectToken(TokenId.On))
        {
            if (!ParseObjectName(out QualifiedNameExpression target)) return;
            statement.Target = target;
        }
        if (!ExpectToken(TokenId.To) && !ExpectToken(TokenId.From)) return;
        do
        {
            if (!ParseObjectName(out QualifiedNameExpression grantee)) return;
            statement.Names.Add(grantee);
        } while (ExpectToken(TokenId.Comma));
    }

    /// <summary>
    /// Consumes the rest of the statement: everything up to the semicolon that ends it (outside
    /// parentheses) or the end of the script.
    /// </summary>
    private void SkipToStatementEnd()
    {
        var depth = 0;
        while (!IsAtEnd)
        {
            var kind = PeekTokenKind();
            if (kind == TokenId.Semicolon && depth == 0)
                break;
            if (kind == TokenId.OpenParen) depth++;
            else if (kind == TokenId.CloseParen)
            {
                if (depth == 0) break;
                depth--;
            }
            Advance();
        }
    }
}

internal sealed partial class TeradataSemanticParser
{
    /// <summary>
    /// BEGIN or END followed by TRANSACTION, QUERY LOGGING, LOGGING, ISOLATED LOADING or
    /// REQUEST, or BT or ET (BEGIN and END TRANSACTION); the kind goes to the node and the
    /// options after it stay in the source.
    /// </summary>
    private bool TryParseBeginOrEndStatement(out BlockNode3 statement)
    {
        statement = new BlockNode3(LookAheadToken.TextRange);
        statement.SetIsEnd(IsCurrentToken(TokenId.End) || IsCurrentToken(TokenId.Et));
        if (IsCurrentToken(TokenId.Bt) || IsCurrentToken(TokenId.Et))
        {
            Advance();
            statement.SetBeginEndKind(BeginEndKind.Transaction);
            statement.EndOffset = Token.EndOffset;
            return true;
        }
        if (!IsCurrentToken(TokenId.Begin) && !IsCurrentToken(TokenId.End)) return false;
        Advance();
        switch (PeekTokenKind())
        {
            case TokenId.Transaction:
                Advance();
                statement.SetBeginEndKind(BeginEndKind.Transaction);
                break;
            case TokenId.Query:
                Advance();
                if (!ExpectToken(TokenId.Logging)) return false;
                statement.SetBeginEndKind(BeginEndKind.QueryLogging);
                break;
            case TokenId.Logging:
                Advance();
                statement.SetBeginEndKind(BeginEndKind.Logging);
                break;
            case TokenId.Isolated:
                Advance();
                if (!ExpectToken(TokenId.Loading)) return false;
                statement.SetBeginEndKind(BeginEndKind.IsolatedLoading);
                break;
            case TokenId.Request:
                Advance();
                statement.SetBeginEndKind(BeginEndKind.Request);
                break;
            default:
                return false;
        }
        SkipToStatementEnd();
        statement.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// MERGE [INTO] target [[AS] alias] USING source [[AS] alias] ON condition, then WHEN MATCHED
    /// and WHEN NOT MATCHED clauses, whose presence is recorded. THEN UPDATE SET (matched) and THEN
    /// INSERT [(columns)] [VALUES] (values) (not matched) go to WhenClauses; any other action stays
    /// in the source.
    /// </summary>
    private bool ParseMergeStatement(out MergeStatement5 statement)
    {
        statement = new MergeStatement5(LookAheadToken.TextRange);
        if (!ExpectToken(TokenId.Merge)) return false;
        if (PeekTokenKind() == TokenId.Into)
            Advance();
        if (!ParseTableReference(out TableReferenceNode2 target)) return false;
        statement.Target = target;
        if (!ExpectToken(TokenId.Using)) return false;
        if (!ParseTableReference(out TableReferenceNode2 source)) return false;
        statement.Source = source;
        if (!ExpectToken(TokenId.On)) return false;
        if (!ParseOrExpression(out Expression condition)) return false;
        statement.Condition = condition;
        while (PeekTokenKind() == TokenId.When)
        {
            Advance();
            var matched = PeekTokenKind() != TokenId.Not;
            if (!matched)
            {
                Advance();
                statement.SetHasNotMatched(true);
            }
            else
            {
                statement.SetHasMatched(true);
            }
            if (!ExpectToken(TokenId.Matched)) return false;
            if (IsCurrentTokenPair(TokenId.Then, matched ? TokenId.Update : TokenId.Insert))
            {
                if (!ParseMergeAction(out QueryExpression clause)) return false;
                statement.WhenClauses.Add(clause);
                continue;
            }
            // Any other action (DELETE, ...) runs up to the next WHEN or the end of the statement.
            var depth = 0;
            while (!IsAtEnd && !(depth == 0 && (IsCurrentToken(TokenId.When) || IsCurrentToken(TokenId.Semicolon))))
            {
                if (IsCurrentToken(TokenId.OpenParen)) depth++;
                else if (IsCurrentToken(TokenId.CloseParen)) depth--;
                Advance();
            }
        }
        statement.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// THEN UPDATE SET column = value, ... into Columns, or THEN INSERT [(column, ...)] [VALUES]
    /// (value, ...) into Joins and Expressions.
    /// </summary>
    private bool ParseMergeAction(out QueryExpression clause)
    {
        clause = new QueryExpression(LookAheadToken.TextRange);
        Advance(); // THEN
        if (IsCurrentToken(TokenId.Update))
        {
            Advance();
            if (!ExpectToken(TokenId.Set)) return false;
            do
            {
                if (clause.Columns.Count > 0)
                    Advance(); // the comma
                if (!ParseAssignment(out AssignmentValueNode assignment)) return false;
                clause.Columns.Add(assignment);
            }
            while (PeekTokenKind() == TokenId.Comma);
        }
        else
        {
            Advance(); // INSERT
            if (IsInsertSelectStart() && !ParseNameList(clause.Joins)) return false;
            if (PeekTokenKind() == TokenId.Values)
                Advance();
            if (!ParseInsertValues(clause.Expressions)) return false;
        }
        clause.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>( name, ... ) into names.</summary>
    private bool ParseNameList(OwnedList<IdentifierNode> names)
    {
        do
        {
            Advance(); // ( or the comma
            if (!ParseObjectName(out IdentifierNode name)) return false;
            names.Add(name);
        }
        while (PeekTokenKind() == TokenId.Comma);
        return ExpectToken(TokenId.CloseParen);
    }
}

internal sealed partial class TeradataSemanticParser
{
    /// <summary>
    /// COLLECT STATISTICS | STATS | STAT [USING ...] [COLUMN ...] ON [TEMPORARY] name ...: the name
    /// after ON goes to Target, and the names of a COLUMN (name, ...) right after it to Columns.
    /// </summary>
    private bool TryParseCollectStatistics(out CollectStatisticsStatement statement)
    {
        statement = new CollectStatisticsStatement(LookAheadToken.TextRange);
        if (!ExpectToken(TokenId.Collect)) return false;
        var depth = 0;
        while (!IsAtEnd && !(depth == 0 && IsCurrentToken(TokenId.Semicolon)))
        {
            if (depth == 0 && IsCurrentToken(TokenId.On) && statement.Target is null)
            {
                Advance();
                if (IsCurrentToken(TokenId.Temporary))
                    Advance();
                if (!ParseObjectName(out QualifiedNameExpression target)) return false;
                statement.Target = target;
                if (IsCurrentTokenPair(TokenId.Column, TokenId.OpenParen))
                {
                    Advance();
                    if (!ParseNameList(statement.Columns)) return false;
                }
                continue;
            }
            if (IsCurrentToken(TokenId.OpenParen)) depth++;
            else if (IsCurrentToken(TokenId.CloseParen)) depth--;
            Advance();
        }
        statement.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>INITIATE INDEX | PARTITION ANALYSIS ... ON name ...</summary>
    private bool ParseInitiateStatement(out InitiateAnalysisStatement statement)
    {
        statement = new InitiateAnalysisStatement(LookAheadToken.TextRange);
        if (!ExpectToken(TokenId.Initiate)) return false;
        if (IsCurrentToken(TokenId.Index))
            statement.SetKind(InitiateAnalysisKind.Index);
        else if (IsCurrentToken(TokenId.Partition))
            statement.SetKind(InitiateAnalysisKind.Partition);
        else
            return false;
        Advance();
        if (!ExpectToken(TokenId.Analysis)) return false;
        while (!IsAtEnd && !IsCurrentToken(TokenId.Semicolon))
        {
            if (IsCurrentToken(TokenId.On) && statement.Target is null)
            {
                Advance();
                if (!ParseObjectName(out QualifiedNameExpression target)) return false;
                statement.Target = target;
                continue;
            }
            Advance();
        }
        statement.EndOffset = Token.EndOffset;
        return true;
    }
}

internal sealed partial class TeradataSemanticParser
{
    /// <summary>
    /// ALTER TABLE name, then comma-separated actions: ADD column or constraint, DROP [COLUMN |
    /// CONSTRAINT] name, RENAME name TO name, MODIFY ..., or a table option (FALLBACK, JOURNAL,
    /// ...). The table goes to Primary and each action to Options. ALTER of other objects keeps
    /// the object's name and leaves the rest in the source.
    /// </summary>
    private bool ParseAlterStatement(out Parser.TSQL.Base.AlterTableStatement statement)
    {
        statement = new Parser.TSQL.Base.AlterTableStatement(LookAheadToken.TextRange);
        if (!ExpectToken(TokenId.Alter)) return false;
        if (!IsCurrentToken(TokenId.Table))
        {
            statement.SetAlterKind(PeekTokenKind() switch
            {
                TokenId.Constraint => AlterTableKind.Constraint,
                TokenId.Function => AlterTableKind.Function,
                TokenId.Method => AlterTableKind.Method,
                TokenId.Procedure => AlterTableKind.Procedure,
                TokenId.Type => AlterTableKind.Type,
                TokenId.Zone => AlterTableKind.Zone,
                _ => AlterTableKind.Invalid,
            });
            Advance();
            if (!IsAtEnd && !IsCurrentToken(TokenId.Semicolon))
            {
                if (!ParseObjectName(out QualifiedNameExpression objectName)) return false;
                statement.Primary = objectName;
            }
            SkipToStatementEnd();
            statement.EndOffset = Token.EndOffset;
            return true;
        }
        Advance();
        if (!ParseObjectName(out QualifiedNameExpression table)) return false;
        statement.Primary = table;
        do
        {
            if (PeekTokenKind() == TokenId.Comma)
                Advance();
            if (!ParseAlterTableAction(out AlterTableActionNode action)) return false;
            statement.Options.Add(action);
        }
        while (PeekTokenKind() == TokenId.Comma);
        statement.EndOffset = Token.EndOffset;
        return true;
    }

    private bool ParseAlterTableAction(out AlterTableActionNode action)
    {
        action = new AlterTableActionNode(LookAheadToken.TextRange);
        switch (PeekTokenKind())
        {
            case TokenId.Add:
                Advance();
                action.SetActionKind(AlterTableActionKind.Add);
                if (PeekTokenKind() == TokenId.Column)
                    Advance();
                if (!ParseTableItem(out ColumnReference2 item)) return false;
                action.Constraints.Add(item);
                break;
            case TokenId.Drop:
                Advance();
                action.SetActionKind(AlterTableActionKind.Drop);
                if (PeekTokenKind() is TokenId.Column or TokenId.Constraint)
                    Advance();
                if (!ParseObjectName(out IdentifierNode dropped)) return false;
                action.Values.Add(dropped);
                break;
            case TokenId.Rename:
                Advance();
                action.SetActionKind(AlterTableActionKind.Rename);
                if (PeekTokenKind() == TokenId.Column)
                    Advance();
                if (!ParseObjectName(out IdentifierNode from)) return false;
                action.Source = from;
                if (!IsCurrentToken(TokenId.To) && !IsCurrentToken(TokenId.As)) return false;
                Advance();
                if (!ParseObjectName(out IdentifierNode to)) return false;
                action.Target = to;
                break;
            case TokenId.Modify:
                Advance();
                action.SetActionKind(AlterTableActionKind.Modify);
                action.SetActionVerb(AlterTableActionVerb.Modify);
                SkipAlterActionRest();
                break;
            default:
                action.SetActionKind(AlterTableActionKind.Option);
                if (!ParseTableOption(out TableOption option)) return false;
                action.Constraint = option;
                break;
        }
        action.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>Consumes an action up to the comma that ends it or the end of the statement.</summary>
    private void SkipAlterActionRest()
    {
        var depth = 0;
        while (!IsAtEnd && !(depth == 0 && (IsCurrentToken(TokenId.Comma) || IsCurrentToken(TokenId.Semicolon))))
        {
            if (IsCurrentToken(TokenId.OpenParen)) depth++;
            else if (IsCurrentToken(TokenId.CloseParen)) depth--;
            Advance();
        }
    }
}
