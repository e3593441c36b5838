/*
 * Members of the SQL Server parser that its own files call but hold no body for, taken from the
 * sibling T-SQL parser classes (AlterStatementParser2, AlterStatementParser3, TSqlClauseParser)
 * and adapted to this class (node types renamed to the ones this class's callers use), and the
 * one-token leaf parsers its literal and value dispatch calls (DEFAULT, a system value word).
 */
using System;
using System.Collections.Generic;
using Parser.Base;
using Parser.Base.Interfaces.Ast;
using Parser.TSQL.Base;
using Parser.TSQL.Base.Ast;

internal sealed partial class AlterStatementParser
{
    /// <summary>
    /// Adapts the concrete Statement from ParseStatement to the IStatement interface; the out value
    /// is whatever ParseStatement produced, assigned even when the result is false.
    /// </summary>
    public override bool MatchStatement(out IStatement statement)
    {
        bool result = ParseStatement(out Statement parsedStatement);

        statement = parsedStatement;

        return result;
    }

    /// <summary>
    /// Same adaptation for expressions: ParseOrExpression's SqlExpression is handed back as
    /// IExpression, whether or not parsing succeeded.
    /// </summary>
    public override bool MatchExpression(out IExpression expression)
    {
        bool result = ParseOrExpression(out SqlExpression parsedExpression);

        expression = parsedExpression;

        return result;
    }

	// from AlterStatementParser3 (TSQLParser.Statements.cs)
    /// <summary>
    /// Skips one leading keyword and stores one identifier as Name.
    /// </summary>
    private bool ParseReconfigureStatement(out SingleNameStatement2 statement)
    {
        statement = new SingleNameStatement2(LookAheadToken.TextRange);

        Advance();

        if (!ParseIdentifier2(out SimpleName name))
            return false;

        statement.Name = name;
        statement.EndOffset = Token.EndOffset;

        return true;
    }

	// from AlterStatementParser2 (AlterStatementParser2.QueryHints.cs)
	/// <summary>
	/// COMPRESS_ALL_ROW_GROUPS = ON|OFF fills PrimaryValue and LOB_COMPACTION = ON|OFF fills
	/// SecondaryValue, so one option node only ever has one of them set.
	/// </summary>
	private bool ParseReorganizeOption(out ReorganizeIndexOptionNode option)
	{
		option = new ReorganizeIndexOptionNode(this.LookAheadToken.TextRange);

		switch (this.GetLookAheadTokenKind())
		{
			case TokenId.Compress_All_Row_Groups:
				{
					this.Advance();
					option.SetOptionType(ReorganizeIndexOptionType.CompressAllRowGroups);
					if (!this.TryConsumeToken(TokenId.Equality))
						return false;

					OnOffOptionNode value;
					if (!this.ParseOnOffOption(out value))
						return false;
					option.PrimaryValue = value;
					break;
				}

			case TokenId.Lob_Compaction:
				{
					this.Advance();
					option.SetOptionType(ReorganizeIndexOptionType.LobCompaction);

					if (!this.TryConsumeToken(TokenId.Equality))
						return false;

					OnOffOptionNode value;
					if (!this.ParseOnOffOption(out value))
						return false;
					option.SecondaryValue = value;
					break;
				}

			default:
				{
					return false;
				}
		}

		option.EndOffset = this.Token.EndOffset;
		return true;
	}

	// from AlterStatementParser2 (AlterStatementParser2.bea.cs)
    /// <summary>
    /// Consumes the leading token, then reads an optional expression into Expression. The
    /// expression is skipped at end of input, before a reserved token, a semicolon or END, and when
    /// a label (a name followed by a colon) comes next. In those cases Expression stays unset and
    /// the node covers only the leading token.
    /// </summary>
    bool ParseReturnStatement(out SingleExpressionStatement output)
    {
        output = new SingleExpressionStatement(LookAheadToken.TextRange);
        // The leading token is consumed without checking its kind, so the caller must already have
        // matched it.
        Advance();
        if (!IsAtEnd && !IsReservedTokenAhead())
        {
            // A semicolon or END closes the statement, so neither is taken as the start of a
            // return value.
            if (GetLookAheadTokenKind() != TokenId.Semicolon && GetLookAheadTokenKind() != TokenId.End)
            {
                // A name followed by a colon begins a label for a following statement, so it is
                // left for the caller rather than read as the value.
                if (!AheadIsNameAndColon())
                {
                    if (!ParseOrExpression(out var execute_statement_args))
                    {
                        return false;
                    }
                    output.Expression = execute_statement_args;
                }
            }
        }
        // Token is the last consumed token, so with no expression the node ends at the leading
        // keyword itself.
        output.EndOffset = Token.EndOffset;
        return true;
    }

	// from AlterStatementParser3 (ParseTextToken, under the name this class's literal dispatch uses)
    /// <summary>
    /// Consumes the real-literal token the caller matched; the node takes its text and range.
    /// </summary>
    private bool ParseRealLiteral(out RealLiteral2 node)
    {
        Advance();
        node = new RealLiteral2(TokenText, Token.TextRange);
        node.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>DEFAULT as a value: consumes the keyword; the node spans it.</summary>
    private bool ParseDefaultKeyword(out SimpleNode node)
    {
        node = new SimpleNode(LookAheadToken.TextRange);
        if (!TryConsumeToken(TokenId.Default)) return false;
        node.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// A niladic system value written as a keyword (CURRENT_USER, SESSION_USER, ...): consumes the
    /// word the caller matched and keeps it as a name in Inner9.
    /// </summary>
    private bool ParseSystemValue(out WrappedExpressionNode node)
    {
        node = new WrappedExpressionNode(LookAheadToken.TextRange);
        Advance();
        node.Inner9 = new SimpleName(TokenText, Token.TextRange);
        node.EndOffset = Token.EndOffset;
        return true;
    }

	// from AlterStatementParser2 (AlterStatementParser2.Private.cs); the column-level form starts at
	// [FOREIGN KEY] REFERENCES
    /// <summary>
    /// Parses FOREIGN KEY (cols) REFERENCES table [(cols)], then any number of ON DELETE or ON
    /// UPDATE actions and an optional NOT FOR REPLICATION. For FOREIGN KEY (a, b) REFERENCES dbo.T
    /// (x, y) ON DELETE CASCADE NOT FOR REPLICATION the node gets Columns [a, b], ReferencedTable
    /// dbo.T, ReferencedColumns [x, y], delete action Cascade and the replication flag set. The two
    /// column lists are not compared in length here. A column constraint may start at REFERENCES or
    /// FOREIGN KEY REFERENCES, with no (cols) before it; Columns then stays empty.
    /// </summary>
    private bool ParseForeignKeyConstraint(out ForeignKeyConstraint a)
    {
        Parser.TSQL.Base.TokenId id;

        // The node is created before any token is checked, so the caller always receives a node,
        // only partly filled when false is returned, starting at the FOREIGN token's range.
        var lt = LookAheadToken;
        a = new ForeignKeyConstraint(lt.TextRange);
        // No ON DELETE / ON UPDATE written is Undefined, the value the printer and the converters
        // test for (the node's zero value is Invalid).
        a.SetDeleteAction(Parser.TSQL.Base.ForeignKeyAction.Undefined);
        a.SetUpdateAction(Parser.TSQL.Base.ForeignKeyAction.Undefined);

        if (AheadIsTokenSequence(Parser.TSQL.Base.TokenId.Foreign, Parser.TSQL.Base.TokenId.Key, Parser.TSQL.Base.TokenId.References))
            Advance(2);
        if (GetLookAheadTokenKind() != Parser.TSQL.Base.TokenId.References)
        {
            if (!TryConsumeToken(Parser.TSQL.Base.TokenId.Foreign)) { return false; }
            if (!TryConsumeToken(Parser.TSQL.Base.TokenId.Key)) { return false; }
            if (!TryConsumeToken(Parser.TSQL.Base.TokenId.OpenParen)) { return false; }
            SimpleName first;
            if (!ParseIdentifier2(out first)) { return false; }
            a.Columns.Add(first);
            // Each comma must be followed by another column; a trailing comma before the close
            // paren makes ParseIdentifier2 fail.
            while (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Comma)
            {
                if (!TryConsumeToken(Parser.TSQL.Base.TokenId.Comma)) { return false; }
                SimpleName temp;
                if (!ParseIdentifier2(out temp)) { return false; }
                a.Columns.Add(temp);
            }
            if (!TryConsumeToken(Parser.TSQL.Base.TokenId.CloseParen)) { return false; }
        }
        if (!TryConsumeToken(Parser.TSQL.Base.TokenId.References)) { return false; }
        FullyQualifiedNameNode table;
        if (!ParseMultiPartIdentifier(out table)) { return false; }
        a.ReferencedTable = table;
        // The referenced column list is optional; when it is absent ReferencedColumns stays empty.
        if (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.OpenParen)
        {
            if (!TryConsumeToken(Parser.TSQL.Base.TokenId.OpenParen)) { return false; }
            SimpleName referenced;
            if (!ParseIdentifier2(out referenced)) { return false; }
            a.ReferencedColumns.Add(referenced);
            while (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Comma)
            {
                if (!TryConsumeToken(Parser.TSQL.Base.TokenId.Comma)) { return false; }
                SimpleName temp;
                if (!ParseIdentifier2(out temp)) { return false; }
                a.ReferencedColumns.Add(temp);
            }
            if (!TryConsumeToken(Parser.TSQL.Base.TokenId.CloseParen)) { return false; }
        }
        // ON clauses repeat until a non-ON token, so ON DELETE and ON UPDATE may both appear in
        // either order, and repeating one calls its setter again. An ON followed by anything other
        // than DELETE or UPDATE fails the whole constraint.
        while (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.On)
        {
            if (!TryConsumeToken(Parser.TSQL.Base.TokenId.On)) { return false; }
            id = GetLookAheadTokenKind();
            if (id == Parser.TSQL.Base.TokenId.Delete)
            {
                Advance();
                // After DELETE exactly one action must follow: CASCADE, SET DEFAULT, SET NULL or
                // NO ACTION; SET and NO each need their second word or the parse fails.
                id = GetLookAheadTokenKind();
                if (id == Parser.TSQL.Base.TokenId.Cascade)
                {
                    Advance();
                    a.SetDeleteAction(Parser.TSQL.Base.ForeignKeyAction.Cascade);
                }
                else if (id == Parser.TSQL.Base.TokenId.Set)
                {
                    Advance();
                    id = GetLookAheadTokenKind();
                    if (id == Parser.TSQL.Base.TokenId.Default)
                    {
                        Advance();
                        a.SetDeleteAction(Parser.TSQL.Base.ForeignKeyAction.SetDefault);
                    }
                    else if (id == Parser.TSQL.Base.TokenId.Null)
                    {
                        Advance();
                        a.SetDeleteAction(Parser.TSQL.Base.ForeignKeyAction.SetNull);
                    }
                    else
                    {
                        return false;
                    }
                }
                else if (id == Parser.TSQL.Base.TokenId.No)
                {
                    Advance();
                    if (!TryConsumeToken(Parser.TSQL.Base.TokenId.Action)) { return false; }
                    a.SetDeleteAction(Parser.TSQL.Base.ForeignKeyAction.NoAction);
                }
                else
                {
                    return false;
                }
            }
            else if (id == Parser.TSQL.Base.TokenId.Update)
            {
                Advance();
                // Accepts the same four actions as the DELETE branch, recorded through
                // SetUpdateAction instead.
                id = GetLookAheadTokenKind();
                if (id == Parser.TSQL.Base.TokenId.Cascade)
                {
                    Advance();
                    a.SetUpdateAction(Parser.TSQL.Base.ForeignKeyAction.Cascade);
                }
                else if (id == Parser.TSQL.Base.TokenId.Set)
                {
                    Advance();
                    id = GetLookAheadTokenKind();
                    if (id == Parser.TSQL.Base.TokenId.Default)
                    {
                        Advance();
                        a.SetUpdateAction(Parser.TSQL.Base.ForeignKeyAction.SetDefault);
                    }
                    else if (id == Parser.TSQL.Base.TokenId.Null)
                    {
                        Advance();
                        a.SetUpdateAction(Parser.TSQL.Base.ForeignKeyAction.SetNull);
                    }
                    else
                    {
                        return false;
                    }
                }
                else if (id == Parser.TSQL.Base.TokenId.No)
                {
                    Advance();
                    if (!TryConsumeToken(Parser.TSQL.Base.TokenId.Action)) { return false; }
                    a.SetUpdateAction(Parser.TSQL.Base.ForeignKeyAction.NoAction);
                }
                else
                {
                    return false;
                }
            }
            else
            {
                return false;
            }
        }
        // NOT must be followed by FOR REPLICATION; tokens are consumed one at a time, so a failure
        // after NOT leaves the earlier ones consumed.
        if (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Not)
        {
            if (!TryConsumeToken(Parser.TSQL.Base.TokenId.Not)) { return false; }
            if (!TryConsumeToken(Parser.TSQL.Base.TokenId.For)) { return false; }
            if (!TryConsumeToken(Parser.TSQL.Base.TokenId.Replication)) { return false; }
            a.SetNotForReplication(true);
        }
        // Token is the last consumed token, so the node ends at the final keyword or close paren
        // actually read.
        a.EndOffset = Token.EndOffset;
        return true;
    }
}
