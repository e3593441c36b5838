/*
 * Turns runs of SQL tokens into syntax-tree nodes: single operands, the argument lists of
 * full-text and typed calls, a name-then-type pair, and the whole CREATE statement family with
 * several of its sub-forms. Each routine reads the current lookahead and consumes tokens with
 * Advance or TryConsumeToken. It fills an out node and returns false at the first token it cannot
 * accept, leaving a partly built node, or null, for the caller. Nodes mostly start at the first
 * lookahead token and end by copying Token.EndOffset, the end of the last consumed token.
 * TryParseCreateStatement consumes CREATE and any leading keywords it needs to pick a branch, then
 * calls the matching routine, so those routines begin after the keywords already taken.
 */
using Parser.Base;
using Parser.TSQL.Base;
using Parser.TSQL.Base.Ast;
using Parser.TSQL.Synapse;
using System;
using System.Collections.Generic;

internal sealed partial class TSqlClauseParser : TSqlSemanticLookahead
{
    /// <summary>
    /// Parses an operand: NULL, a variable, a string, a literal, a function call, a column or a parenthesized expression.
    /// </summary>
    private bool TryParseOperand(out SqlExpression operand)
    {
        // operand starts null and is only replaced once a sub-parser succeeds, so an early failure
        // leaves it null; a later failure, such as a bad collation name or a missing closing
        // parenthesis, leaves the inner node in it, so callers must test the return value first.
        operand = default;
        Token token = LookAheadToken;
        TokenId tokenId;
        bool b;
        // The start is captured before anything is consumed so the parenthesized form can later
        // span from its opening parenthesis.
        int startOffset = token.StartOffset;
        // NULL is tested ahead of every lookup table and predicate, so it always yields an
        // EmptyTypedNode and never reaches the later branches.
        if (GetLookAheadTokenKind() == TokenId.Null)
        {
            Advance();

            // Token, read after Advance, is the NULL keyword just consumed, so the node covers
            // exactly that keyword.
            token   = Token;
            operand = new EmptyTypedNode(token.TextRange);
        }
        else if (_expressionStartSymbols[(int) LookAheadToken.Id] != 0)
        {
            // Reached when the lookahead's entry in _expressionStartSymbols, a table indexed by
            // the numeric token id, is nonzero; this route is taken before any of the specific
            // token checks below.
            if (!ParseSignedPrimary(out SqlExpression signedPrimary))
            {
                return false;
            }
            operand = signedPrimary;
        }
        else
        {
            // Variables and string literals are switched on directly; every other kind falls into
            // the default arm's ordered chain of tests.
            tokenId = GetLookAheadTokenKind();
            switch (tokenId)
            {
                case TokenId.LocalVar:
                    // A local variable is parsed as a name node through ParseStringIdentifier, the
                    // same routine TryParseTypedNameClause uses for its leading name.
                    if (!ParseStringIdentifier(out SimpleName variable))
                    {
                        return false;
                    }
                    operand = variable;
                    break;

                case TokenId.StringLiteral:
                    if (!ParseStringOperand(out QuotedStringLiteral stringLiteral))
                    {
                        return false;
                    }
                    operand = stringLiteral;

                    // Only a string literal may carry a trailing COLLATE here; the collation name
                    // is stored in the literal's Inner, and the end-offset update at the bottom
                    // stretches the literal's range over it. Example: 'abc' COLLATE c yields one
                    // literal node whose range ends after c.
                    if (GetLookAheadTokenKind() == TokenId.Collate)
                    {
                        Advance();
                        if (!ParseObjectNameToken(out SimpleName collation))
                        {
                            return false;
                        }
                        operand.Inner = collation;
                    }
                    break;
                default:
                    // b is true only for TRUE or FALSE, which go to ParseBooleanLiteral; every
                    // other kind continues to the chain below.
                    tokenId = GetLookAheadTokenKind();
                    if (tokenId == TokenId.False || tokenId == TokenId.True)
                    {
                        b = true;
                    }
                    else
                    {
                        b = false;
                    }
                    if (b)
                    {
                        if (!ParseBooleanLiteral(out GenericNode booleanLiteral))
                        {
                            return false;
                        }
                        operand = booleanLiteral;
                    }
                    else
                    {
                        // The tests run in a fixed order and the first match wins: open brace,
                        // DEFAULT, ranking function call, simple-expression start or statement
                        // keyword, expression start, then an opening parenthesis. A token accepted
                        // by more than one test is routed by the earlier one, so reordering these
                        // branches changes how operands are parsed.
                        tokenId = GetLookAheadTokenKind();
                        if (tokenId == TokenId.OpenBrace)
                        {
                            // An opening brace starts an ODBC escape, which is parsed as one
                            // operand.
                            if (!ParseOdbcEscape(out OdbcExpressionNode odbcEscape))
                            {
                                return false;
                            }
                            operand = odbcEscape;
                        }
                        else if (tokenId == TokenId.Default)
                        {
                            // DEFAULT in operand position becomes the node returned by
                            // ParseEmptyStatement.
                            if (!ParseEmptyStatement(out SimpleNode defaultNode))
                            {
                                return false;
                            }
                            operand = defaultNode;
                        }
                        else if (AheadIsRankingFunctionCall())
                        {
                            // Ranking function calls are checked before the generic start tests,
                            // so they always come back as function expressions.
                            if (!ParseFunctionExpression(out TypedNodeBase functionExpression))
                            {
                                return false;
                            }
                            operand = functionExpression;
                        }
                        else if (_simpleExpressionStartSymbols[(int) LookAheadToken.Id] != 0 || AheadIsStatementKeyword())
                        {
                            // ParseSessionValue takes both tokens flagged in
                            // _simpleExpressionStartSymbols and statement keywords appearing where
                            // an operand is expected.
                            if (!ParseSessionValue(out WrappedExpressionNode sessionValue))
                            {
                                return false;
                            }
                            operand = sessionValue;
                        }
                        else if (FunctionExpressionTokens[(int) LookAheadToken.Id] != 0 && AheadTwoIs(TokenId.OpenParen))
                        {
                            // Built-in calls whose argument list is not a plain expression list
                            // (CAST ... AS, CONVERT, TRIM ... FROM, EXISTS (query), ...) go to
                            // their own parsers.
                            if (!ParseFunctionExpression(out TypedNodeBase specialCall))
                            {
                                return false;
                            }
                            operand = specialCall;
                        }
                        else if (AheadIsIdentifier() || GetLookAheadTokenKind() is TokenId.Dot or TokenId.Left or TokenId.Right or TokenId.Coalesce or TokenId.Nullif or TokenId.Multiplication)
                        {
                            // A column reference (a, t.a, s.t.a) or a call (f(x), dbo.f(x), COUNT(*),
                            // LEFT(s, 1)), with its OVER clause when one follows.
                            if (!ParseNameOperand(out SqlExpression nameOperand))
                            {
                                return false;
                            }
                            operand = nameOperand;
                        }
                        else if (tokenId == TokenId.Case)
                        {
                            if (AheadTwoIs(TokenId.When))
                            {
                                if (!ParseSearchedCaseExpression(out ClauseListNode4 searchedCase))
                                {
                                    return false;
                                }
                                operand = searchedCase;
                            }
                            else
                            {
                                if (!ParseCaseExpression(out CaseExpression2 simpleCase))
                                {
                                    return false;
                                }
                                operand = simpleCase;
                            }
                        }
                        else if (AheadIsExpressionStart())
                        {
                            // Reached only after the simple-expression test fails; an
                            // expression-start lookahead here produces a QueryOptionsNode.
                            if (!ParseQueryOptions(out QueryOptionsNode queryOptions))
                            {
                                return false;
                            }
                            operand = queryOptions;
                        }
                        else if (GetLookAheadTokenKind() == TokenId.OpenParen)
                        {
                            // The opening parenthesis is consumed here, so ParseComplexExpr starts
                            // on the first token of the inner expression.
                            Advance();
                            if (GetLookAheadTokenKind() == TokenId.Select)
                            {
                                // A subquery: (SELECT ...), kept as the query node inside the
                                // parenthesized wrapper below.
                                if (!ParseSelectQueryBody(out QueryExpressionNode subquery))
                                {
                                    return false;
                                }
                                operand = subquery;
                            }
                            else
                            {
                                if (!ParseComplexExpr(out SqlExpression innerExpression))
                                {
                                    return false;
                                }
                                operand = innerExpression;
                            }

                            // A missing closing parenthesis fails the whole operand even though
                            // the inner expression parsed.
                            if (!TryConsumeToken(TokenId.CloseParen))
                            {
                                return false;
                            }

                            // The inner expression is wrapped in a DelegatingExpression whose
                            // range runs from the opening parenthesis to the closing one, so the
                            // parentheses count in source positions. Example: if '(' starts at
                            // offset 10 and ')' ends at 17, the wrapper spans 10 to 17 while
                            // Inner6 keeps the inner expression's own narrower range.
                            int sos = startOffset;
                            token   = Token;
                            var r3  = new DelegatingExpression(new TextRange(sos, token.EndOffset));
                            r3.Inner6 = operand;
                            operand = r3;
                        }
                        else
                        {
                            return false;
                        }
                    }
                    break;
            }
        }

        // Every successful path ends here: the chosen node's end is moved to the last consumed
        // token. Its start is left as the sub-parser set it, so only the end of each range is
        // adjusted.
        SqlExpression tmp = operand;
        token = Token;
        tmp.EndOffset   = token.EndOffset;

        return true;
    }

    /// <summary>
    /// Parses a full-text search call with a column list, a PROPERTY clause, a single column or a star.
    /// </summary>
    private bool TryParseContainsTable(out ContainsPredicate containsTable)
    {
        // The node starts at the function keyword, which Advance then consumes without checking;
        // the caller must already have matched it.
        containsTable = new ContainsPredicate(LookAheadToken.TextRange);

        Advance();

        if (!TryConsumeToken(TokenId.OpenParen))
        {
            return false;
        }

        // Four argument forms are told apart by the lookahead, and each records its form through
        // SetFunctionParameterType. A nested opening parenthesis means a column list: one or more
        // column references separated by commas and closed by their own parenthesis, all appended
        // to Arguments in source order.
        if (GetLookAheadTokenKind() == TokenId.OpenParen)
        {
            Advance();

            containsTable.SetFunctionParameterType(ContainsFunctionParameterType.ColumnList);
            if (!ParseColumnReference(out FullyQualifiedNameNode column))
            {
                return false;
            }
            containsTable.Arguments.Add(column);

            while (GetLookAheadTokenKind() == TokenId.Comma)
            {
                Advance();
                if (!ParseColumnReference(out column))
                {
                    return false;
                }
                containsTable.Arguments.Add(column);
            }
            if (!TryConsumeToken(TokenId.CloseParen))
            {
                return false;
            }
        }
        else if (AheadIsTokenSequence(TokenId.Property) && AheadTwoIs(TokenId.OpenParen))
        {
            // Taken only when PROPERTY is followed by an opening parenthesis, so PROPERTY without
            // one can still reach the single-column branch if it passes the identifier test. The
            // column goes to SearchColumns, the quoted property name to SearchTerm, and Arguments
            // stays empty.
            Advance();

            containsTable.SetFunctionParameterType(ContainsFunctionParameterType.Property);
            if (!TryConsumeToken(TokenId.OpenParen))
            {
                return false;
            }

            if (!ParseObjectNameToken(out SimpleName propertyColumn))
            {
                return false;
            }
            containsTable.SearchColumns = propertyColumn;

            if (!TryConsumeToken(TokenId.Comma))
            {
                return false;
            }

            if (!ParseStringOperand(out QuotedStringLiteral propertyName))
            {
                return false;
            }
            containsTable.SearchTerm = propertyName;

            if (!TryConsumeToken(TokenId.CloseParen))
            {
                return false;
            }
        }
        else if (_esStartSymbols[(int) LookAheadToken.Id] != 0 || AheadIsIdentifier())
        {
            // A single column reference goes into Arguments; its form is recorded only after it
            // parses, while the other branches record the form first.
            if (!ParseColumnReference(out FullyQualifiedNameNode singleColumn))
            {
                return false;
            }
            containsTable.Arguments.Add(singleColumn);

            containsTable.SetFunctionParameterType(ContainsFunctionParameterType.SingleColumn);
        }
        else if (GetLookAheadTokenKind() == TokenId.Multiplication)
        {
            // The star form stores no argument node; only the recorded form marks it.
            if (!TryConsumeToken(TokenId.Multiplication))
            {
                return false;
            }
            containsTable.SetFunctionParameterType(ContainsFunctionParameterType.Star);
        }
        else
        {
            return false;
        }

        // After the column part, a comma and the search condition are mandatory. The condition is
        // parsed as an OR-level expression and kept in FirstOperand.
        if (!TryConsumeToken(TokenId.Comma))
        {
            return false;
        }

        if (!ParseOrExpression(out SqlExpression searchCondition))
        {
            return false;
        }
        containsTable.FirstOperand = searchCondition;

        // A further comma commits to the language clause: LANGUAGE must follow, so a trailing
        // comma with anything else fails the whole call. Example: (Title, @q, LANGUAGE @lang) puts
        // @q in FirstOperand and @lang in SecondOperand.
        if (GetLookAheadTokenKind() == TokenId.Comma)
        {
            Advance();
            if (!TryConsumeToken(TokenId.Language))
            {
                return false;
            }
            if (!ParseOrExpression(out SqlExpression language))
            {
                return false;
            }
            containsTable.SecondOperand = language;
        }

        if (!TryConsumeToken(TokenId.CloseParen))
        {
            return false;
        }
        // The end moves to the closing parenthesis, so the node covers the keyword through ')'.
        containsTable.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses a free-text table call: table, columns, search text and optional language and limit.
    /// </summary>
    private bool TryParseFreeTextTable(out IndexDefinition2 freeTextTable)
    {
        // The node reuses IndexDefinition2 fields: Owner holds the table, IndexColumns the
        // columns, Filegroup the search text, PartitionScheme the language and Compression the row
        // limit. The leading function keyword is consumed unchecked by Advance.
        freeTextTable = new IndexDefinition2(LookAheadToken.TextRange);

        Advance();

        if (!TryConsumeToken(TokenId.OpenParen))
        {
            return false;
        }

        if (!ParseColumnReference(out FullyQualifiedNameNode tableName))
        {
            return false;
        }
        freeTextTable.Owner = tableName;

        if (!TryConsumeToken(TokenId.Comma))
        {
            return false;
        }

        // A nested parenthesis starts a list of one or more select elements; otherwise a single
        // select element is accepted only when one of the start tests below matches.
        if (GetLookAheadTokenKind() == TokenId.OpenParen)
        {
            Advance();
            if (!ParseSelectElement(out AssignmentNode2 column))
            {
                return false;
            }
            freeTextTable.IndexColumns.Add(column);

            while (GetLookAheadTokenKind() == TokenId.Comma)
            {
                Advance();
                if (!ParseSelectElement(out column))
                {
                    return false;
                }
                freeTextTable.IndexColumns.Add(column);
            }
            if (!TryConsumeToken(TokenId.CloseParen))
            {
                return false;
            }
        }
        else if (_selectElementStartSymbols[(int) LookAheadToken.Id] != 0 || AheadIsIdentifier() || AheadIsTableFunctionCall() || AheadIsExpressionStart() || AheadIsNamedArgument() || AheadIsCompoundAssignment() || AheadIsStatementKeyword() || AheadIsRankingFunctionCall())
        {
            // Any one of the start tests succeeding commits to ParseSelectElement; if that then
            // fails, the call fails with no fallback to another form.
            if (!ParseSelectElement(out AssignmentNode2 selectElement))
            {
                return false;
            }
            freeTextTable.IndexColumns.Add(selectElement);
        }
        else
        {
            return false;
        }

        if (!TryConsumeToken(TokenId.Comma))
        {
            return false;
        }

        // The search text is parsed as an OR-level expression and stored in Filegroup.
        if (!ParseOrExpression(out SqlExpression freetextString))
        {
            return false;
        }
        freeTextTable.Filegroup = freetextString;

        // The optional tail has two shapes. After a comma, LANGUAGE introduces the language, which
        // may itself be followed by a comma and the limit; without LANGUAGE, the value after the
        // comma is taken directly as the limit. Example: (T, C, 'x', 10) sets only Compression to
        // 10; (T, C, 'x', LANGUAGE @l, 5) sets PartitionScheme to @l and Compression to 5.
        if (GetLookAheadTokenKind() == TokenId.Comma)
        {
            Advance();
            if (GetLookAheadTokenKind() == TokenId.Language)
            {
                Advance();
                if (!ParseOrExpression(out SqlExpression language))
                {
                    return false;
                }
                freeTextTable.PartitionScheme = language;

                if (GetLookAheadTokenKind() == TokenId.Comma)
                {
                    Advance();
                    if (!ParseOrExpression(out SqlExpression topN))
                    {
                        return false;
                    }
                    freeTextTable.Compression = topN;
                }
            }
            else if (_selectElementStartSymbols[(int) LookAheadToken.Id] != 0 || AheadIsIdentifier() || AheadIsTableFunctionCall() || AheadIsExpressionStart() || AheadIsStatementKeyword() || AheadIsRankingFunctionCall())
            {
                // This start test uses a shorter list of checks than the single-column test above;
                // a token matched by none of them fails the call here.
                if (!ParseOrExpression(out SqlExpression topNValue))
                {
                    return false;
                }
                freeTextTable.Compression = topNValue;
            }
            else
            {
                return false;
            }
        }

        if (!TryConsumeToken(TokenId.CloseParen))
        {
            return false;
        }

        // The node ends at the closing parenthesis, after whichever optional tail was present.
        freeTextTable.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses a clause that consists of a single keyword.
    /// </summary>
    private bool TryParseKeywordOnlyClause(out PlainStatement clause)
    {
        // No token kind is checked: the lookahead is consumed whatever it is, so the caller must
        // choose this routine only after matching the keyword. It always returns true, and the
        // node's range is exactly the consumed token.
        clause = new PlainStatement(LookAheadToken.TextRange);
        Advance();
        clause.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses a call with a data type, a value, an optional second value and an optional collation.
    /// </summary>
    private bool TryParseOpenQuery(out PredicateExpression openQuery)
    {
        // The leading keyword is consumed unchecked; then '(', a data type, a comma and a value
        // are all mandatory, with the type stored in Selector and the value in WhenValue.
        openQuery = new PredicateExpression(LookAheadToken.TextRange);
        Advance();

        if (!TryConsumeToken(TokenId.OpenParen))
        {
            return false;
        }

        if (!ParseDataType(out DataTypeReference dataType))
        {
            return false;
        }
        openQuery.Selector = dataType;
        if (!TryConsumeToken(TokenId.Comma))
        {
            return false;
        }

        if (!ParseOrExpression(out SqlExpression value))
        {
            return false;
        }
        openQuery.WhenValue = value;

        // A second comma-separated value is optional and lands in ElseValue; without it, ElseValue
        // stays unset.
        if (GetLookAheadTokenKind() == TokenId.Comma)
        {
            Advance();
            if (!ParseOrExpression(out SqlExpression elseValue))
            {
                return false;
            }
            openQuery.ElseValue = elseValue;
        }

        if (!TryConsumeToken(TokenId.CloseParen))
        {
            return false;
        }

        // COLLATE is looked for after the closing parenthesis, so it applies to the whole call;
        // the collation goes to Inner and the end offset below extends the node over it. Example:
        // X(int, @v) COLLATE c ends at c, not at ')'.
        if (GetLookAheadTokenKind() == TokenId.Collate)
        {
            Advance();
            if (!ParseObjectNameToken(out SimpleName collation))
            {
                return false;
            }
            openQuery.Inner = collation;
        }

        openQuery.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses a CREATE statement and dispatches on the kind of object that is created.
    /// </summary>
    private bool TryParseCreateStatement(out Statement statement)
    {
        // statement stays null unless a sub-parser succeeds; each failing branch returns false at
        // once, so the shared tail below never runs with null.
        statement = default;
        Token token = LookAheadToken;
        bool isReplace;
        TokenId id;
        bool b;
        // startOffset is the start of the CREATE keyword; it is written back onto whatever
        // statement gets built, replacing the start the sub-parser chose.
        int startOffset = token.StartOffset;
        Advance(); //CREATE
        isReplace = false;
        // A nonzero entry in _createOrReplaceStartSymbols sends the lookahead to the branch that
        // accepts an optional OR REPLACE and then only procedure, function, trigger, view or
        // materialized view; any other kind in that table returns false there.
        if (_createOrReplaceStartSymbols[(int) LookAheadToken.Id] != 0)
        {
            // OR must be followed by REPLACE; CREATE OR followed by anything else fails before any
            // object kind is examined.
            if (GetLookAheadTokenKind() == TokenId.Or)
            {
                Advance();
                if (!TryConsumeToken(TokenId.Replace))
                {
                    return false;
                }
                isReplace = true;
            }

            id = GetLookAheadTokenKind();
            // PROC and PROCEDURE share one parser.
            if (id == TokenId.Proc || id == TokenId.Procedure)
            {
                b = true;
            }
            else
            {
                b = false;
            }
            if (b)
            {
                if (!ParseCreateProcedure(out CreateProcedureStatement procedureStatement))
                {
                    return false;
                }
                statement = procedureStatement;
            }
            else
            {
                id = GetLookAheadTokenKind();
                switch (id)
                {
                    case TokenId.Function: // FUNCTION
                        if (!ParseCreateFunction(out CreateFunctionStatement functionStatement))
                        {
                            return false;
                        }
                        statement = functionStatement;
                        break;

                    case TokenId.Trigger: // TRIGGER
                        if (!ParseCreateTrigger(out CreateTriggerStatement triggerStatement))
                        {
                            return false;
                        }
                        statement = triggerStatement;
                        break;

                    case TokenId.View: // VIEW
                        if (!ParseCreateView(out CreateViewStatement3 viewStatement))
                        {
                            return false;
                        }
                        statement = viewStatement;
                        break;

                    case TokenId.Materialized:
                        if (!ParseCreateMaterializedView(out CreateViewStatement materializedStatement))
                        {
                            return false;
                        }
                        statement = materializedStatement;
                        break;
                    default:
                        return false;
                }
            }
            // The replace flag reaches only statements that are AlterableStatement; for any other
            // result type it is not recorded. Example: CREATE OR REPLACE VIEW v consumes CREATE,
            // OR and REPLACE, parses the view, and sets the flag to true if the view node is an
            // AlterableStatement.
            if (statement is AlterableStatement alterableStatement)
            {
                alterableStatement.SetOrAlter(isReplace);
            }
        }
        else
        {
            // Everything else is dispatched on the first keyword after CREATE. Most sub-parsers
            // receive that keyword as their lookahead and consume it themselves; the multi-word
            // kinds (COLUMN, DATABASE, EVENT, EXTERNAL, FULLTEXT, PARTITION, SERVER) consume it
            // here and switch on the next keyword, so their sub-parsers start one token later.
            id = GetLookAheadTokenKind();
            switch (id)
            {
                case TokenId.Table: // TABLE
                    if (!ParseCreateTable(out CreateTableStatement6 tableStatement))
                    {
                        return false;
                    }
                    statement = tableStatement;
                    break;

                case TokenId.Aggregate: //AGGREGATE
                    if (!ParseCreateAggregate(out CaseStatement2 aggregateStatement))
                    {
                        return false;
                    }
                    statement = aggregateStatement;
                    break;

                case TokenId.Application: // APPLICATION
                    if (!ParseCreateApplicationRole(out CreateApplicationRoleStatement applicationStatement))
                    {
                        return false;
                    }
                    statement = applicationStatement;
                    break;

                case TokenId.Assembly: // ASSEMBLY
                    if (!ParseCreateAssembly(out CreateAssemblyStatement assemblyStatement))
                    {
                        return false;
                    }
                    statement = assemblyStatement;
                    break;

                case TokenId.Asymmetric: // ASYMMETRIC
                    if (!ParseCreateAsymmetricKey(out MergeStatement asymmetricStatement))
                    {
                        return false;
                    }
                    statement = asymmetricStatement;
                    break;

                case TokenId.Availability: // AVAILABILITY
                    if (!ParseCreateAvailabilityGroup(out CompoundStatement4 availabilityStatement))
                    {
                        return false;
                    }
                    statement = availabilityStatement;
                    break;

                case TokenId.Broker: //BROKER
                    if (!ParseCreateBrokerPriority(out ClauseStatement2 brokerStatement))
                    {
                        return false;
                    }
                    statement = brokerStatement;
                    break;

                case TokenId.Certificate: // CERTIFICATE
                    if (!ParseCreateCertificate(out CreateIndexStatement3 certificateStatement))
                    {
                        return false;
                    }
                    statement = certificateStatement;
                    break;

                case TokenId.Column: //COLUMN
                    // COLUMN is consumed so the next token picks between a column encryption key
                    // and a column master key; this MASTER case differs from the plain MASTER case
                    // further down, which is reached only without a preceding COLUMN.
                    Advance();
                    id = GetLookAheadTokenKind();
                    switch (id)
                    {
                        case TokenId.Encryption: // ENCRYPTION
                            if (!ParseCreateColumnEncryptionKey(out WhenStatement columnEncryptionKeyStatement))
                            {
                                return false;
                            }
                            statement = columnEncryptionKeyStatement;
                            break;

                        case TokenId.Master: // MASTER
                            if (!ParseCreateColumnMasterKey(out NameListStatement columnMasterKeyStatement))
                            {
                                return false;
                            }
                            statement = columnMasterKeyStatement;
                            break;
                        default:
                            return false;
                    }
                    break;

                // TryParseCreateContract receives CONTRACT as its lookahead and consumes it
                // itself.
                case TokenId.Contract: // CONTRACT
                    if (!TryParseCreateContract(out TwoChildStatement contractStatement))
                    {
                        return false;
                    }
                    statement = contractStatement;
                    break;

                case TokenId.Credential: // CREDENTIAL
                    if (!ParseCreateCredential(out BinaryStatement credentialStatement))
                    {
                        return false;
                    }
                    statement = credentialStatement;
                    break;

                case TokenId.Cryptographic: // CRYPTOGRAPHIC
                    if (!ParseCreateCryptographicProvider(out PairStatement3 cryptographicProviderStatement))
                    {
                        return false;
                    }
                    statement = cryptographicProviderStatement;
                    break;

                case TokenId.Database: //DATABASE

                    // After DATABASE either a database scoped credential
                    // or a database definition follows.
                    Advance(); //Database

                    // SCOPED is consumed before the credential parser is called. Otherwise a token
                    // that can start a name commits to a database definition, whose parser expects
                    // the name as its first token because DATABASE is already consumed.
                    if (GetLookAheadTokenKind() == TokenId.Scoped)
                    {
                        Advance(); //Scoped
                        if (!ParseCreateDatabaseScopedCredential(out TripleBodyStatement databaseScopedCredentialStatement))
                        {
                            return false;
                        }
                        statement = databaseScopedCredentialStatement;
                    }
                    else if (_esStartSymbols[(int) LookAheadToken.Id] != 0 || AheadIsIdentifier())
                    {
                        if (!TryParseCreateDatabase(out StatementBlockNode databaseStatement))
                        {
                            return false;
                        }
                        statement = databaseStatement;
                    }
                    else
                    {
                        return false;
                    }
                    break;

                // The default parser consumes DEFAULT itself and reads the name next.
                case TokenId.Default: //DEFAULT
                    if (!TryParseCreateDefault(out IdentifierExpressionPair defaultStatement))
                    {
                        return false;
                    }
                    statement = defaultStatement;
                    break;

                case TokenId.Endpoint: // ENDPOINT
                    if (!TryParseCreateEndpoint(out TableSourceClause endpointStatement))
                    {
                        return false;
                    }
                    statement = endpointStatement;
                    break;

                case TokenId.Event:
                    // EVENT is consumed; only NOTIFICATION or SESSION may follow.
                    Advance();
                    id = GetLookAheadTokenKind();
                    switch (id)
                    {
                        case TokenId.Notification: // NOTIFICATION
                            if (!ParseCreateEventNotification(out MultiBlockStatement eventNotificationStatement))
                            {
                                return false;
                            }
                            statement = eventNotificationStatement;
                            break;

                        case TokenId.Session: //SESSION
                            if (!ParseCreateEventSession(out MultiPartStatement eventSessionStatement))
                            {
                                return false;
                            }
                            statement = eventSessionStatement;
                            break;
                        default:
                            return false;
                    }

                    break;

                case TokenId.External: // EXTERNAL

                    // EXTERNAL is consumed and the next keyword selects one of six external object
                    // kinds; anything else fails.
                    Advance();
                    id = GetLookAheadTokenKind();
                    switch (id)
                    {
                        case TokenId.Data://DATA
                            if (!ParseCreateExternalDataSource(out AlterStatement externalDataSource))
                            {
                                return false;
                            }
                            statement = externalDataSource;
                            break;

                        case TokenId.File: //FILE
                            if (!ParseCreateExternalFileFormat(out GroupedItemsStatement externalFileFormatStatement))
                            {
                                return false;
                            }
                            statement = externalFileFormatStatement;
                            break;

                        case TokenId.Language: //LANGUAGE
                            if (!ParseCreateExternalLanguage(out CreateExternalLanguageStatement externalLanguageStatement))
                            {
                                return false;
                            }
                            statement = externalLanguageStatement;
                            break;

                        case TokenId.Library://LIBRARY
                            if (!ParseCreateExternalLibrary(out MergeStatementNode externalLibraryStatement))
                            {
                                return false;
                            }
                            statement = externalLibraryStatement;
                            break;

                        case TokenId.Resource: //RESOURCE
                            if (!ParseAlterResourcePool(out ListStatementNode2 externalResourcePoolStatement))
                            {
                                return false;
                            }
                            statement = externalResourcePoolStatement;
                            break;

                        case TokenId.Table: //TABLE
                            if (!ParseCreateExternalTable(out CreateExternalTableStatement externalTableStatement))
                            {
                                return false;
                            }
                            statement = externalTableStatement;
                            break;
                        default:
                            return false;
                    }
                    break;

                case TokenId.Fulltext: // FULLTEXT
                    // FULLTEXT is consumed; CATALOG, INDEX or STOPLIST must follow.
                    Advance();
                    id = GetLookAheadTokenKind();
                    switch (id)
                    {
                        case TokenId.Catalog: //CATALOG
                            if (!ParseCreateFulltextCatalog(out RowSourceStatement fulltextCatalog))
                            {
                                return false;
                            }
                            statement = fulltextCatalog;
                            break;

                        case TokenId.Index: // INDEX
                            if (!ParseCreateFulltextIndex(out ExecuteStatement2 fulltextIndex))
                            {
                                return false;
                            }
                            statement = fulltextIndex;
                            break;

                        case TokenId.Stoplist://STOPLIST
                            if (!ParseCreateFulltextStoplist(out ConditionalStatement5 fulltextStoplist))
                            {
                                return false;
                            }
                            statement = fulltextStoplist;
                            break;
                        default:
                            return false;
                    }
                    break;

                default:
                    // Before the remaining keyword switch, a token with a nonzero _clStartSymbols
                    // entry, or CLUSTER followed by COLUMNSTORE, commits to a columnstore index.
                    // This test runs ahead of every case below, so any kind present in that table
                    // is handled here rather than by its own case.
                    if (_clStartSymbols[(int) LookAheadToken.Id] != 0 || AheadIsTokenSequence(TokenId.Cluster) && AheadTwoIs(TokenId.Columnstore))
                    {
                        if (!ParseCreateColumnstoreIndex(out CreateIndexStatement2 columnStoreIndexStatement))
                        {
                            return false;
                        }
                        statement = columnStoreIndexStatement;
                    }
                    else
                    {
                        id = GetLookAheadTokenKind();
                        switch (id)
                        {
                            case TokenId.Login: // LOGIN
                                if (!ParseCreateLogin(out CreateStatementNode loginStatement))
                                {
                                    return false;
                                }
                                statement = loginStatement;
                                break;

                            case TokenId.Master: //MASTER
                                if (!ParseCreateMasterKey(out ExpressionStatement2 masterKeyStatement))
                                {
                                    return false;
                                }
                                statement = masterKeyStatement;
                                break;

                            case TokenId.Message://MESSAGE
                                if (!ParseCreateMessageType(out ThreeOperandStatement messageTypeStatement))
                                {
                                    return false;
                                }
                                statement = messageTypeStatement;
                                break;

                            case TokenId.Partition: // FUNCTION; SCHEME

                                // PARTITION is consumed so the following FUNCTION or SCHEME
                                // keyword chooses the partition parser.
                                Advance();
                                id = GetLookAheadTokenKind();
                                switch (id)
                                {
                                    case TokenId.Function:
                                        if (!ParseCreatePartitionFunction(out CompoundStatement3 partitionFunctionStatement))
                                        {
                                            return false;
                                        }
                                        statement = partitionFunctionStatement;
                                        break;

                                    case TokenId.Scheme: //SCHEME
                                        if (!ParseCreatePartitionScheme(out NameListNode partitionSchemeStatement))
                                        {
                                            return false;
                                        }
                                        statement = partitionSchemeStatement;
                                        break;
                                    default:
                                        return false;
                                }
                                break;

                            case TokenId.Queue: // QUEUE
                                if (!ParseCreateQueue(out CreateTableStatement8 queueStatement))
                                {
                                    return false;
                                }
                                statement = queueStatement;
                                break;

                            case TokenId.Remote: // REMOTE
                                if (!ParseCreateRemoteServiceBinding(out DeclarationStatement remoteServiceBindingStatement))
                                {
                                    return false;
                                }
                                statement = remoteServiceBindingStatement;
                                break;

                            case TokenId.Resource: //RESOURCE
                                if (!ParseCreateResourcePool(out AlterResourcePoolAffinityStatement resourcePoolStatement))
                                {
                                    return false;
                                }
                                statement = resourcePoolStatement;
                                break;

                            case TokenId.Role: // ROLE
                                if (!ParseOwnedStatement(out TwoBranchStatement roleStatement))
                                {
                                    return false;
                                }
                                statement = roleStatement;
                                break;

                            case TokenId.Route: //ROUTE
                                if (!ParseCreateRoute(out MergeStatement3 routeStatement))
                                {
                                    return false;
                                }
                                statement = routeStatement;
                                break;

                            case TokenId.Rule: //RULE
                                if (!ParseCreateDefinitionAs(out AssignmentNode7 ruleStatement))
                                {
                                    return false;
                                }
                                statement = ruleStatement;
                                break;

                            case TokenId.Schema: // SCHEMA
                                if (!ParseCreateSchema(out PairStatement schemaStatement))
                                {
                                    return false;
                                }
                                statement = schemaStatement;
                                break;

                            case TokenId.Search://SEARCH
                                if (!ParseCreateSearchPropertyList(out AssignmentStatement2 searchPropertyListStatement))
                                {
                                    return false;
                                }
                                statement = searchPropertyListStatement;
                                break;

                            case TokenId.Security: //SECURITY
                                if (!ParseCreateSecurityPolicy(out CompoundStatement securityPolicyStatement))
                                {
                                    return false;
                                }
                                statement = securityPolicyStatement;
                                break;

                            case TokenId.Selective://SELECTIVE
                                if (!ParseCreateSelectiveXmlIndex(out CreateSelectiveXmlIndexStatement selectiveXmlIndexStatement))
                                {
                                    return false;
                                }
                                statement = selectiveXmlIndexStatement;
                                break;

                            case TokenId.Sequence://SEQUENCE
                                if (!ParseCreateSequence(out CreateSequenceStatement2 sequenceStatement))
                                {
                                    return false;
                                }
                                statement = sequenceStatement;
                                break;

                            case TokenId.Server://SERVER

                                // SERVER is consumed; AUDIT then needs one more token of
                                // lookahead, while ROLE goes straight to the server role parser.
                                Advance();
                                id = GetLookAheadTokenKind();
                                switch (id)
                                {
                                    case TokenId.Audit:

                                        Advance();

                                        // AUDIT is consumed too. SPECIFICATION is tested before
                                        // the identifier check, so that keyword selects an audit
                                        // specification even if it would also pass as a name; any
                                        // other name starts a plain server audit.
                                        if (AheadIsTokenSequence(TokenId.Specification))
                                        {
                                            if (!ParseCreateServerAuditSpecification(out MergeStatement6 serverAuditSpecificationStatement))
                                            {
                                                return false;
                                            }
                                            statement = serverAuditSpecificationStatement;
                                        }
                                        else if (AheadIsIdentifier())
                                        {
                                            if (!ParseCreateServerAudit(out CreateServerAuditStatement serverAuditStatement))
                                            {
                                                return false;
                                            }
                                            statement = serverAuditStatement;
                                        }
                                        else
                                        {
                                            return false;
                                        }
                                        break;

                                    case TokenId.Role://ROLE
                                        if (!ParseOwnedExpressionNode(out PairedExpressionNode serverRoleStatement))
                                        {
                                            return false;
                                        }
                                        statement = serverRoleStatement;
                                        break;
                                    default:
                                        return false;
                                }
                                break;

                            case TokenId.Service:
                                // SERVICE
                                if (!ParseCreateService(out TsqlListStatement serviceStatement))
                                {
                                    return false;
                                }
                                statement = serviceStatement;
                                break;

                            // A second CREATE keyword at this position goes to
                            // ParseCreateGenericStatement.
                            case TokenId.Create:
                                if (!ParseCreateGenericStatement(out CreateGenericStatement genericStatement))
                                {
                                    return false;
                                }
                                statement = genericStatement;
                                break;

                            case TokenId.Statistics: // STATISTICS
                                if (!ParseCreateStatistics(out TableDefinitionStatement2 statisticsStatement))
                                {
                                    return false;
                                }
                                statement = statisticsStatement;
                                break;

                            case TokenId.Symmetric://SYMMETRIC
                                if (!ParseCreateSymmetricKey(out CaseStatement symmetricKeyStatement))
                                {
                                    return false;
                                }
                                statement = symmetricKeyStatement;
                                break;

                            case TokenId.Synonym:// SYNONYM
                                if (!ParseCreateSynonym(out CreateSynonymStatement synonymStatement))
                                {
                                    return false;
                                }
                                statement = synonymStatement;
                                break;

                            case TokenId.User://USER
                                if (!ParseCreateUser(out CreateUserTypeStatement userStatement))
                                {
                                    return false;
                                }
                                statement = userStatement;
                                break;

                            case TokenId.Workload://WORKLOAD
                                if (!ParseCreateWorkloadGroup(out MultiPartStatement3 workloadGroupStatement))
                                {
                                    return false;
                                }
                                statement = workloadGroupStatement;
                                break;
                            default:
                                // XML followed by SCHEMA must be tested before the single-token
                                // XML check below; otherwise a schema collection definition would
                                // be sent to the XML index parser. PRIMARY or a lone XML then
                                // selects an XML index.
                                if (AheadIsTokenSequence(TokenId.Xml) && AheadTwoIs(TokenId.Schema))
                                {
                                    if (!ParseCreateXmlSchemaCollection(out ControlStatement xmlSchemaCollectionStatement))
                                    {
                                        return false;
                                    }
                                    statement = xmlSchemaCollectionStatement;
                                }
                                else
                                {
                                    id = GetLookAheadTokenKind();
                                    if (id == TokenId.Primary || id == TokenId.Xml)
                                    {
                                        b = true;
                                    }
                                    else
                                    {
                                        b = false;
                                    }
                                    if (b)
                                    {
                                        if (!ParseCreateXmlIndex(out LoopStatement xmlIndexStatement))
                                        {
                                            return false;
                                        }
                                        statement = xmlIndexStatement;
                                    }
                                    else
                                    {
                                        return false;
                                    }
                                }
                                break;
                        }
                    }
                    break;
            }
        }

        // Shared tail for every successful branch: the statement's range is reset to run from
        // CREATE to the last consumed token, widening sub-parser ranges that started at a later
        // keyword or at the object name. Example: for CREATE DATABASE d (...), the database node
        // starts at d inside its parser but ends up starting at CREATE.
        statement.StartOffset = startOffset;
        Statement tmp = statement;
        token         = Token;
        tmp.EndOffset   = token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses a name followed by a data type.
    /// </summary>
    private bool TryParseTypedNameClause(out LikePredicate typedName)
    {
        // Nothing is consumed before the name: the node starts at the name itself, read by
        // ParseStringIdentifier, and the data type must follow directly with no separator.
        // Example: @p int gives Operand @p and Pattern int; a missing type fails the clause.
        typedName = new LikePredicate(LookAheadToken.TextRange);

        if (!ParseStringIdentifier(out SimpleName name))
        {
            return false;
        }

        typedName.Operand = name;
        if (!ParseDataType(out DataTypeReference dataType))
        {
            return false;
        }
        typedName.Pattern   = dataType;
        typedName.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Parses the comma-separated values of a column encryption key up to the closing parenthesis.
    /// </summary>
    private bool TryParseColumnEncryptionKeyValues(out StatementBlock4 values)
    {
        // The token that opens the list is consumed unchecked, so the caller must have matched it;
        // only the closing parenthesis is checked here.
        values = new StatementBlock4(LookAheadToken.TextRange);
        Advance();

        // At least one value is required, so an empty list fails. Values are appended in source
        // order, and neither duplicates nor missing kinds are checked; a list with two ALGORITHM
        // entries is accepted as two items.
        if (!TryParseColumnEncryptionKeyValue(out ColumnEncryptionKeySubItem value))
        {
            return false;
        }
        values.Statements.Add(value);

        while (GetLookAheadTokenKind() == TokenId.Comma)
        {
            Advance();

            if (!TryParseColumnEncryptionKeyValue(out ColumnEncryptionKeySubItem nextValue))
            {
                return false;
            }
            values.Statements.Add(nextValue);
        }

        if (!TryConsumeToken(TokenId.CloseParen))
        {
            return false;
        }

        values.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Parses one value of a column encryption key: master key, algorithm or encrypted value.
    /// </summary>
    private bool TryParseColumnEncryptionKeyValue(out ColumnEncryptionKeySubItem value)
    {
        // Each form is keyword, equals sign and value, and each stores its value in its own slot:
        // the master key name in PrimaryPart, the algorithm string in SecondaryPart and the
        // encrypted value in TertiaryPart, leaving the other two unset.
        value = new ColumnEncryptionKeySubItem(LookAheadToken.TextRange);

        TokenId id = GetLookAheadTokenKind();
        switch (id)
        {
            case TokenId.Column_Master_Key:
                Advance();
                // The sub-item type is set before the equals sign is checked, so a value that
                // fails later still carries its type in the returned node.
                value.SetSubItemType(CreateColumnEncryptionKeySubItemType.ColumnMasterKey);
                if (!TryConsumeToken(TokenId.Equality))
                {
                    return false;
                }
                if (!ParseObjectNameToken(out SimpleName masterKeyName))
                {
                    return false;
                }
                value.PrimaryPart = masterKeyName;
                break;

            case TokenId.Algorithm:
                Advance();
                value.SetSubItemType(CreateColumnEncryptionKeySubItemType.ColumnMasterKeAlgorithm);
                if (!TryConsumeToken(TokenId.Equality))
                {
                    return false;
                }
                if (!ParseStringOperand(out QuotedStringLiteral algorithm))
                {
                    return false;
                }
                value.SecondaryPart = algorithm;
                break;

            case TokenId.Encrypted_Value:
                Advance();
                value.SetSubItemType(CreateColumnEncryptionKeySubItemType.EncryptedValue);
                if (!TryConsumeToken(TokenId.Equality))
                {
                    return false;
                }
                // The encrypted value is read with ParseStringLiteralToken rather than
                // ParseStringOperand, which the algorithm form uses.
                if (!ParseStringLiteralToken(out NamedNode3 encryptedValue))
                {
                    return false;
                }
                value.TertiaryPart = encryptedValue;
                break;
            // Any other keyword fails this value, which in turn fails the whole list in
            // TryParseColumnEncryptionKeyValues.
            default:
                return false;
        }

        value.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses a contract: name, optional owner and the parenthesized list of message entries.
    /// </summary>
    private bool TryParseCreateContract(out TwoChildStatement contract)
    {
        // CONTRACT is consumed here, since the dispatcher leaves it as the lookahead.
        contract = new TwoChildStatement(LookAheadToken.TextRange);
        Advance();

        if (!ParseObjectNameToken(out SimpleName contractName))
        {
            return false;
        }
        contract.LeftOperand = contractName;

        // AUTHORIZATION and its owner are optional but must come before the parenthesized list;
        // the owner lands in RightOperand.
        if (GetLookAheadTokenKind() == TokenId.Authorization)
        {
            Advance();
            if (!ParseObjectNameToken(out SimpleName ownerName))
            {
                return false;
            }
            contract.RightOperand = ownerName;
        }

        if (!TryConsumeToken(TokenId.OpenParen))
        {
            return false;
        }

        // The message list needs at least one entry; each is read by ParseContractMessage and
        // appended to ListItems in order, with the closing parenthesis required after the last.
        if (!ParseContractMessage(out UnaryNode message))
        {
            return false;
        }
        contract.ListItems.Add(message);

        while (GetLookAheadTokenKind() == TokenId.Comma)
        {
            Advance();
            if (!ParseContractMessage(out UnaryNode nextMessage))
            {
                return false;
            }
            contract.ListItems.Add(nextMessage);
        }

        if (!TryConsumeToken(TokenId.CloseParen))
        {
            return false;
        }

        contract.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses a database definition: name, optional collation and the parenthesized option list.
    /// </summary>
    private bool TryParseCreateDatabase(out StatementBlockNode database)
    {
        // DATABASE was consumed by the dispatcher, so the lookahead here is the name, read with
        // ParseColumnReference and stored in Target.
        database = new StatementBlockNode(LookAheadToken.TextRange);

        if (!ParseColumnReference(out FullyQualifiedNameNode databaseName))
        {
            return false;
        }
        database.Target = databaseName;

        // An optional COLLATE name is kept in Alias.
        if (GetLookAheadTokenKind() == TokenId.Collate)
        {
            Advance();
            if (!ParseObjectNameToken(out SimpleName collation))
            {
                return false;
            }
            database.Alias = collation;
        }

        // The parenthesized option list is mandatory and must hold at least one option, so a name
        // with no options fails this routine. Example: d (MAXSIZE = 100 GB, EDITION = 'e') yields
        // two entries in Items.
        if (!TryConsumeToken(TokenId.OpenParen))
        {
            return false;
        }

        if (!TryParseDatabaseOption(out SynapseDatabaseOptionNode option))
        {
            return false;
        }
        database.Items.Add(option);

        while (GetLookAheadTokenKind() == TokenId.Comma)
        {
            Advance();
            if (!TryParseDatabaseOption(out SynapseDatabaseOptionNode nextOption))
            {
                return false;
            }
            database.Items.Add(nextOption);
        }

        if (!TryConsumeToken(TokenId.CloseParen))
        {
            return false;
        }

        database.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses one database option: maximum size, edition or service objective.
    /// </summary>
    private bool TryParseDatabaseOption(out SynapseDatabaseOptionNode option)
    {
        // Each option is read on its own, so repeating a name in the list produces repeated items
        // and nothing rejects them.
        option = new SynapseDatabaseOptionNode(LookAheadToken.TextRange);

        TokenId id = GetLookAheadTokenKind();
        switch (id)
        {
            // MaxSize stores its number in OptionValue, Edition stores its string in FirstArgument
            // and ServiceObjective in SecondArgument; each leaves the other slots unset.
            case TokenId.Maxsize:
                Advance();
                option.SetOptionType(SynapseDatabaseOptionType.MaxSize);
                if (!TryConsumeToken(TokenId.Equality))
                {
                    return false;
                }
                // The size must be followed by GB, the only unit accepted here. Example: MAXSIZE =
                // 100 GB stores 100 and consumes GB, while 100 MB fails at the unit.
                if (!ParseIdentifierToken(out NumericLiteral size))
                {
                    return false;
                }
                option.OptionValue = size;
                if (!TryConsumeToken(TokenId.Gb))
                {
                    return false;
                }
                break;

            case TokenId.Edition:
                Advance();
                option.SetOptionType(SynapseDatabaseOptionType.Edition);
                if (!TryConsumeToken(TokenId.Equality))
                {
                    return false;
                }
                if (!ParseStringOperand(out QuotedStringLiteral edition))
                {
                    return false;
                }
                option.FirstArgument = edition;
                break;

            case TokenId.Service_Objective:
                Advance();
                option.SetOptionType(SynapseDatabaseOptionType.ServiceObjective);
                if (!TryConsumeToken(TokenId.Equality))
                {
                    return false;
                }
                if (!ParseStringOperand(out QuotedStringLiteral serviceObjective))
                {
                    return false;
                }
                option.SecondArgument = serviceObjective;
                break;
            default:
                return false;
        }

        option.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses a default definition: name, AS and the value expression.
    /// </summary>
    private bool TryParseCreateDefault(out IdentifierExpressionPair createDefault)
    {
        // DEFAULT is consumed here; the name, AS and the value are all required in that order.
        // Example: d AS 0 stores d in Identifier and 0 in Expression.
        createDefault = new IdentifierExpressionPair(LookAheadToken.TextRange);
        Advance();

        if (!ParseColumnReference(out FullyQualifiedNameNode defaultName))
        {
            return false;
        }
        createDefault.Identifier = defaultName;

        if (!TryConsumeToken(TokenId.As))
        {
            return false;
        }

        // The value is parsed as an OR-level expression, and the statement ends at its last token.
        if (!ParseOrExpression(out SqlExpression value))
        {
            return false;
        }
        createDefault.Expression = value;

        createDefault.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses an endpoint definition: name, optional owner, state, protocol and payload.
    /// </summary>
    private bool TryParseCreateEndpoint(out TableSourceClause endpoint)
    {
        TokenId id;
        Token token = LookAheadToken;
        endpoint = new TableSourceClause(token.TextRange);
        // ENDPOINT is consumed. After the name every clause is optional but is read only in the
        // fixed order AUTHORIZATION, STATE, AS, FOR; a clause out of that order is not consumed
        // here and stays as the caller's lookahead.
        Advance();

        if (!ParseObjectNameToken(out SimpleName endpointName))
        {
            return false;
        }
        endpoint.First = endpointName;

        if (GetLookAheadTokenKind() == TokenId.Authorization)
        {
            Advance();
            if (!ParseObjectNameToken(out SimpleName ownerName))
            {
                return false;
            }
            endpoint.Second = ownerName;
        }

        // STATE takes an equals sign and a token whose _endpointStateSymbols entry is nonzero;
        // that token is skipped without being stored, so the node keeps no record of which state
        // was given.
        if (GetLookAheadTokenKind() == TokenId.State)
        {
            Advance();
            if (!TryConsumeToken(TokenId.Equality))
            {
                return false;
            }
            if (_endpointStateSymbols[(int) LookAheadToken.Id] != 0)
            {
                Advance();
            }
            else
            {
                return false;
            }
        }

        // AS must be followed by TCP, the only protocol this routine accepts; the protocol options
        // then go to JoinType.
        if (GetLookAheadTokenKind() == TokenId.As)
        {
            Advance();
            if (!TryConsumeToken(TokenId.Tcp))
            {
                return false;
            }
            if (!ParseEndpointProtocol(out QueryExpression3 protocol))
            {
                return false;
            }
            endpoint.JoinType = protocol;
        }

        // FOR selects the payload: SERVICE_BROKER options go to Condition, DATABASE_MIRRORING
        // options to Options, and TSQL consumes only its keyword and stores nothing. Any other
        // payload fails.
        if (GetLookAheadTokenKind() == TokenId.For)
        {
            Advance();
            id = GetLookAheadTokenKind();
            switch (id)
            {
                case TokenId.Service_Broker:
                    Advance();
                    if (!ParseServiceBrokerOptions(out ListNode3 brokerOptions))
                    {
                        return false;
                    }
                    endpoint.Condition = brokerOptions;
                    break;

                case TokenId.Database_Mirroring:
                    Advance();
                    if (!ParseDatabaseMirroringOptions(out ItemListNode14 mirroringOptions))
                    {
                        return false;
                    }
                    endpoint.Options = mirroringOptions;
                    break;

                case TokenId.Tsql:
                    Advance();
                    break;
                default:
                    return false;
            }
        }

        // The end is set to the last consumed token, whichever optional clause that was; with no
        // optional clauses it is the endpoint name.
        TableSourceClause tmp = endpoint;
        token = Token;
        tmp.EndOffset = token.EndOffset;
        return true;
    }
}
