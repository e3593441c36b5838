/*
 * Clause and call parsers of the Synapse parser that its files call and no file held. The CREATE
 * TABLE column definition, the WITH table options, INSERT value rows and the WITH-led statement
 * are parsed into their nodes; the other clauses (options, constraints, built-in calls with their
 * OVER or WITHIN GROUP part) are read as text: the node covers the clause's tokens and keeps no finer
 * parts. A list item ends at a comma or closing parenthesis at its own depth; a call ends with its
 * parenthesized argument list. The readers a sibling parser class holds (table hints, grouping sets,
 * full-text and rowset sources, external table options, ...) are in TSqlClauseParser.Ported.cs.
 */
using Parser.Base;
using Parser.TSQL.Base;
using Parser.TSQL.Base.Ast;

internal sealed partial class TSqlClauseParser
{
    /// <summary>
    /// column_name data_type [ COLLATE name ] { NULL | NOT NULL | IDENTITY [ ( seed , increment ) ]
    /// | column constraint } ... ; a CREATE TABLE column definition.
    /// </summary>
    private bool ParseColumnDefinition(out ColumnDefinitionNode2 node)
    {
        node = new ColumnDefinitionNode2(LookAheadToken.TextRange);
        node.SetNullability(NullabilityType.NotSpecified);
        if (!ParseObjectNameToken(out SimpleName name)) return false;
        node.Name = name;
        if (!ParseDataType(out DataTypeReference dataType)) return false;
        node.DataType = dataType;
        if (GetLookAheadTokenKind() == TokenId.Collate)
        {
            Advance();
            if (!ParseObjectNameToken(out SimpleName collation)) return false;
            node.Collation = collation;
        }

        while (true)
        {
            var kind = GetLookAheadTokenKind();
            if (kind == TokenId.Null)
            {
                Advance();
                node.SetNullability(NullabilityType.Null);
            }
            else if (AheadIsTokenSequence(TokenId.Not, TokenId.Null))
            {
                Advance(2);
                node.SetNullability(NullabilityType.NotNull);
            }
            else if (kind == TokenId.Identity)
            {
                Advance();
                node.SetIsIdentity(true);
                if (GetLookAheadTokenKind() == TokenId.OpenParen && !SkipParenthesizedGroup()) return false;
            }
            else if (kind != TokenId.Comma && kind != TokenId.CloseParen && ColumnConstraintStartTokens[(int) kind] != 0)
            {
                if (!ParseColumnConstraint(out ColumnConstraintNode constraint)) return false;
                node.Options.Add(constraint);
            }
            else
                break;
        }

        node.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>WITH ( table_option [ , ... ] ): the options of CREATE TABLE.</summary>
    private bool ParseTableWithOptions(out ListNode2 node)
    {
        node = new ListNode2(LookAheadToken.TextRange);
        if (!TryConsumeToken(TokenId.With)) return false;
        return ParseTableOptionList(node);
    }

    /// <summary>( table_option [ , ... ] ) into node's items.</summary>
    private bool ParseTableOptionList(ListNode2 node)
    {
        if (!TryConsumeToken(TokenId.OpenParen)) return false;
        do
        {
            if (!ParseTableOption(out TableOptionsNode2 option)) return false;
            node.Items.Add(option);
        } while (TryConsumeToken(TokenId.Comma));
        if (!TryConsumeToken(TokenId.CloseParen)) return false;
        node.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Reads the whole input as WITH ( table_option [ , ... ] ) and nothing after it; false when
    /// it is not that.
    /// </summary>
    internal bool TrySyntaxAssert(out ListNode2? options)
    {
        options = null;
        if (!ParseTableWithOptions(out var node) || !IsAtEnd && HasLookAheadToken)
            return false;
        options = node;
        return true;
    }

    /// <summary>( expression [ , ... ] ): one row of INSERT ... VALUES.</summary>
    private bool ParseExecuteArguments(out OwnedEntriesNode node)
    {
        node = new OwnedEntriesNode(LookAheadToken.TextRange);
        if (!TryConsumeToken(TokenId.OpenParen)) return false;
        if (GetLookAheadTokenKind() != TokenId.CloseParen)
        {
            do
            {
                if (!ParseOrExpression(out SqlExpression value)) return false;
                node.Entries.Add(value);
            } while (TryConsumeToken(TokenId.Comma));
        }
        if (!TryConsumeToken(TokenId.CloseParen)) return false;
        node.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// WITH common_table_expression [ , ... ] followed by the statement that uses them; the WITH
    /// list is kept on a SELECT (its WithClause).
    /// </summary>
    private bool ParseWithStatement(out Statement statement)
    {
        statement = null;
        if (!ParseSelectOptions(out var with)) return false;
        if (AheadIsTokenSequence(TokenId.Select) || AheadIsTokenSequence(TokenId.OpenParen, TokenId.Select))
        {
            if (!ParseSelectStatement(out SelectStatement select)) return false;
            select.WithClause = with;
            statement = select;
            return true;
        }
        if (!ParseStatement(out var inner)) return false;
        statement = inner;
        return true;
    }

    /// <summary>
    /// A SELECT statement: the query expression with its ORDER BY, set operators and FOR clause,
    /// then an optional OPTION ( query_hint [ , ... ] ).
    /// </summary>
    private bool ParseSelectStatement(out SelectStatement node)
    {
        node = new SelectStatement(LookAheadToken.TextRange);
        if (!ParseSelectQueryBody(out QueryExpressionNode query)) return false;
        node.SelectClause = query;
        if (GetLookAheadTokenKind() == TokenId.Option)
        {
            if (!ParseOptionClause(out OptionClause option)) return false;
            node.QueryOption = option;
        }
        node.EndOffset = Token.EndOffset;
        return true;
    }

    private bool ParseComplexExpr(out SqlExpression node) => ParseOrExpression(out node);
    private bool ParseRaiseErrorArgument(out SqlExpression node) => ParseOrExpression(out node);

    private bool ParseCloseStatement(out Statement statement)
    {
        var result = ParseStatementText(new CreateGenericStatement(LookAheadToken.TextRange), false, out var close);
        statement = close;
        return result;
    }

    /// <summary>
    /// The statement after BEGIN (already read): TRAN | TRANSACTION [name | @variable] [WITH MARK
    /// ['description']] (BoolOptionStatement), TRY statements END TRY BEGIN CATCH statements END
    /// CATCH (BlockStatement: Body, Handler), or a block of statements up to END (StatementBlock3).
    /// </summary>
    private bool ParseBeginStatement(out Statement statement)
    {
        statement = null;
        var start = Token.StartOffset;
        if (GetLookAheadTokenKind() is TokenId.Tran or TokenId.Transaction)
        {
            var begin = new BoolOptionStatement(RangeFrom(start));
            Advance();
            if (GetLookAheadTokenKind() == TokenId.LocalVar || AheadIsIdentifier())
            {
                Advance();
                begin.Option = new SimpleName(TokenText, Token.TextRange);
            }
            if (AheadIsTokenSequence(TokenId.With, TokenId.Mark))
            {
                Advance();
                Advance();
                begin.WithOverride = true;
                if (GetLookAheadTokenKind() == TokenId.StringLiteral)
                {
                    if (!ParseStringOperand(out QuotedStringLiteral description)) return false;
                    begin.Value = description;
                }
            }
            begin.EndOffset = Token.EndOffset;
            statement = begin;
            return true;
        }

        if (TryConsumeToken(TokenId.Try))
        {
            var tryCatch = new BlockStatement(RangeFrom(start));
            if (!ParseStatementList(out var body) || !TryConsumeToken(TokenId.End) || !TryConsumeToken(TokenId.Try)) return false;
            tryCatch.Body.AddRange(body);
            if (!TryConsumeToken(TokenId.Begin) || !TryConsumeToken(TokenId.Catch)) return false;
            if (!ParseStatementList(out var handler) || !TryConsumeToken(TokenId.End) || !TryConsumeToken(TokenId.Catch)) return false;
            tryCatch.Handler.AddRange(handler);
            tryCatch.EndOffset = Token.EndOffset;
            statement = tryCatch;
            return true;
        }

        var block = new StatementBlock3(RangeFrom(start));
        if (!ParseStatementList(out var statements) || !TryConsumeToken(TokenId.End)) return false;
        block.Statements.AddRange(statements);
        block.EndOffset = Token.EndOffset;
        statement = block;
        return true;
    }


    // built-in calls, read as text
    private bool ParseCountAggregate(out PercentileFunction node) => ReadCallText(new PercentileFunction(LookAheadToken.TextRange), out node);
    private bool ParseDistributionClause(out DistributionClause node) => ReadCallText(new DistributionClause(LookAheadToken.TextRange), out node);
    private bool ParseDbccSqlPerfClause(out SimpleName node) => ReadCallText(new SimpleName(LookAheadToken.TextRange), out node);
    private bool ParseDbccDllNameFreeClause(out SimpleName node) => ReadCallText(new SimpleName(LookAheadToken.TextRange), out node);

    /// <summary>NEXT VALUE FOR sequence_name [ OVER ( ... ) ], read as text.</summary>
    private bool ParseNextValueFor(out ExpressionPairNode node)
    {
        node = new ExpressionPairNode(LookAheadToken.TextRange);
        if (!TryConsumeTokenSequence(TokenId.Next, TokenId.Value, TokenId.For)) return false;
        if (!ParseColumnReference(out FullyQualifiedNameNode _)) return false;
        if (GetLookAheadTokenKind() == TokenId.Over)
        {
            Advance();
            if (!SkipParenthesizedGroup()) return false;
        }
        node.EndOffset = Token.EndOffset;
        return true;
    }

    // parenthesized option groups, read as text
    private bool ParseEndpointProtocolOptions(out QueryExpression3 node) => ReadParenthesizedText(new QueryExpression3(LookAheadToken.TextRange), out node);
    private bool ParseExternalLanguageFileClause(out ClauseNode node) => ReadParenthesizedText(new ClauseNode(LookAheadToken.TextRange), out node);

    // list items, read as text
    private bool ParseAlterColumnOption(out AlterColumnNode node) => ReadItemText(new AlterColumnNode(LookAheadToken.TextRange), out node);
    private bool ParseBackupOptions(out BackupOptionsNode node) => ReadItemText(new BackupOptionsNode(LookAheadToken.TextRange), out node);
    private bool ParseColumnConstraint(out ColumnConstraintNode node) => ReadItemText(new ColumnConstraintNode(LookAheadToken.TextRange), out node);
    private bool ParseComputedColumnDefinition(out MultiClauseNode node) => ReadItemText(new MultiClauseNode(LookAheadToken.TextRange), out node);
    private bool ParseOnlineIndexOption(out AbortAfterWaitStatement node) => ReadItemText(new AbortAfterWaitStatement(LookAheadToken.TextRange), out node);
    private bool ParseStatisticsItem(out StatisticsNode node) => ReadItemText(new StatisticsNode(LookAheadToken.TextRange), out node);
    private bool ParseSetTermination(out CreateTableStatement node) => ReadItemText(new CreateTableStatement(LookAheadToken.TextRange), out node);
    private bool ParseTableConstraint(out TableConstraintNode node) => ReadItemText(new TableConstraintNode(LookAheadToken.TextRange), out node);
    private bool ParseTableIndexDefinition(out TableIndexDefinition node) => ReadItemText(new TableIndexDefinition(LookAheadToken.TextRange), out node);
    private bool ParseDbccSeedOption(out EmptyNode6 node) => ReadItemText(new EmptyNode6(LookAheadToken.TextRange), out node);
    private bool ParseDbccMoveOption(out ConstraintNode3 node) => ReadItemText(new ConstraintNode3(LookAheadToken.TextRange), out node);

    /// <summary>A file specification: ( NAME = ..., FILENAME = ..., SIZE = ... ) or a single option, read as text.</summary>
    private bool ParseFileSpec(out SizeSpecNode2 node)
    {
        node = new SizeSpecNode2(LookAheadToken.TextRange);
        return GetLookAheadTokenKind() == TokenId.OpenParen ? ReadParenthesizedText(node, out node) : ReadItemText(node, out node);
    }

    /// <summary>The DBCC CHECKCATALOG argument: [ ( database ) ] [ WITH option ], read as text.</summary>
    private bool ParseCheckTableOptions(out ChildAndListNode node)
    {
        if (!ReadWordText(new ChildAndListNode(LookAheadToken.TextRange), out node)) return false;
        if (TryConsumeToken(TokenId.With))
        {
            if (!HasLookAheadToken) return false;
            Advance();
        }
        node.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// RETURN [ expression ]: the value is there unless the statement ends (semicolon, END, GO, the
    /// end of the script) or another statement starts.
    /// </summary>
    private bool ParseParameterDeclaration(out SingleExpressionStatement node)
    {
        node = new SingleExpressionStatement(LookAheadToken.TextRange);
        if (!TryConsumeToken(TokenId.Return)) return false;
        if (HasLookAheadToken && GetLookAheadTokenKind() is not (TokenId.Semicolon or TokenId.End or TokenId.Go)
            && StatementStartTokens[(int) LookAheadToken.Id] == 0)
        {
            if (!ParseOrExpression(out SqlExpression value)) return false;
            node.Expression = value;
        }
        node.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>OPEN MASTER KEY DECRYPTION BY PASSWORD = '...', read as statement text.</summary>
    private bool ParseOpenMasterKey(out MasterKeyStatement node) =>
        ParseStatementText(new MasterKeyStatement(LookAheadToken.TextRange), false, out node);

    /// <summary>The function call of an ODBC {fn ...} escape, read as text.</summary>
    private bool ParseFunctionCall(out QueryOptionsNode node) => ReadCallText(new QueryOptionsNode(LookAheadToken.TextRange), out node);


    /// <summary>
    /// FROM table_source [ , ... ]: the keyword (consumed unchecked) and the comma-separated table
    /// sources, each with its joins (AlterStatementParser2's FROM list, over this class's ParseTableSource).
    /// </summary>
    private bool ParseItemList(out TableSourceList node)
    {
        node = new TableSourceList(LookAheadToken.TextRange);
        Advance();
        if (!ParseTableSource(out TableSourceNode first)) return false;
        node.TableSources.Add(first);
        while (GetLookAheadTokenKind() == TokenId.Comma)
        {
            Advance();
            if (!ParseTableSource(out TableSourceNode next)) return false;
            node.TableSources.Add(next);
        }
        node.EndOffset = Token.EndOffset;
        return true;
    }


    /// <summary>The target of an aliased item, read as a call.</summary>
    private bool ParseAliasedTarget(out WithClauseNode node) => ReadCallText(new WithClauseNode(LookAheadToken.TextRange), out node);


    /// <summary>OPEN SYMMETRIC KEY ... / OPEN ALL ..., read as statement text.</summary>
    private bool ParseOpenKeyStatement(out ChildStatement3 node) => ParseStatementText(new ChildStatement3(LookAheadToken.TextRange), false, out node);

    /// <summary>
    /// A name operand: a column reference (a, t.a, s.t.a, t.*, *) kept as a FullyQualifiedNameNode, or,
    /// when "(" follows the name, a call. A call with an OVER clause and at most one argument is an
    /// ExtendedStatement (name, argument, DISTINCT flag, window); any other call is a
    /// QueryOptionsNode (name and arguments), the shapes AstConverter and the printer read.
    /// </summary>
    private bool ParseNameOperand(out SqlExpression operand)
    {
        operand = null;
        var start = LookAheadToken.StartOffset;
        FullyQualifiedNameNode name;
        if (GetLookAheadTokenKind() == TokenId.Multiplication)
        {
            // SELECT *: the star as the name's object part, as t.* keeps it.
            Advance();
            operand = new FullyQualifiedNameNode(Token.TextRange) { ObjectIdentifier = new SimpleName(TokenText, Token.TextRange) };
            return true;
        }
        if (GetLookAheadTokenKind() is TokenId.Left or TokenId.Right or TokenId.Coalesce or TokenId.Nullif)
        {
            // LEFT and RIGHT (join words), COALESCE and NULLIF are reserved but name functions before "(".
            if (!AheadTwoIs(TokenId.OpenParen)) return false;
            Advance();
            name = new FullyQualifiedNameNode(Token.TextRange) { ObjectIdentifier = new SimpleName(TokenText, Token.TextRange) };
        }
        else if (!ParseColumnReference(out name))
        {
            return false;
        }

        if (GetLookAheadTokenKind() != TokenId.OpenParen)
        {
            operand = name;
            return true;
        }

        var call = new QueryOptionsNode(RangeFrom(start)) { Name = name };
        if (!ParseFunctionArguments(call)) return false;
        operand = call;
        if (GetLookAheadTokenKind() == TokenId.Over && call.Options.Count <= 1 && name.SchemaIdentifier == null)
        {
            if (!ParseWindowSpecification(out FourPartNode window)) return false;
            var windowed = new ExtendedStatement(RangeFrom(start)) { Left = name.ObjectIdentifier, Modifier = window };
            if (call.Options.Count == 1)
            {
                windowed.Right = call.Options[0].Operand;
                windowed.SetIsAll(call.Options[0].IsNegated());
            }
            operand = windowed;
        }

        operand.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// A call read on its own: name ( [DISTINCT] argument, ... ) into a QueryOptionsNode.
    /// </summary>
    private bool ParseQueryOptions(out QueryOptionsNode function)
    {
        function = new QueryOptionsNode(LookAheadToken.TextRange);
        if (!ParseColumnReference(out FullyQualifiedNameNode name)) return false;
        function.Name = name;
        return GetLookAheadTokenKind() == TokenId.OpenParen && ParseFunctionArguments(function);
    }

    /// <summary>
    /// The argument list of a call, from its "(" to its ")": each argument a WrappedNode6 whose
    /// operand is the expression, or "*" (a SimpleNode) as in COUNT(*); DISTINCT before an argument
    /// sets its flag, ALL is read and dropped.
    /// </summary>
    private bool ParseFunctionArguments(QueryOptionsNode function)
    {
        if (!TryConsumeToken(TokenId.OpenParen)) return false;
        if (GetLookAheadTokenKind() != TokenId.CloseParen)
        {
            do
            {
                var argument = new WrappedNode6(LookAheadToken.TextRange);
                if (TryConsumeToken(TokenId.Distinct))
                    argument.SetNegated(true);
                else
                    TryConsumeToken(TokenId.All);

                if (GetLookAheadTokenKind() == TokenId.Multiplication && AheadTwoIs(TokenId.CloseParen))
                {
                    Advance();
                    argument.Operand = new SimpleNode(Token.TextRange);
                }
                else
                {
                    if (!ParseOrExpression(out SqlExpression value)) return false;
                    argument.Operand = value;
                }
                argument.EndOffset = Token.EndOffset;
                function.Options.Add(argument);
            }
            while (TryConsumeToken(TokenId.Comma));
        }

        if (!TryConsumeToken(TokenId.CloseParen)) return false;
        function.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// CASE WHEN condition THEN value ... [ELSE value] END into a ClauseListNode4: the conditions in
    /// Items, the values in OtherItems (pairwise), the ELSE value in LeadItem.
    /// </summary>
    private bool ParseSearchedCaseExpression(out ClauseListNode4 node)
    {
        node = new ClauseListNode4(LookAheadToken.TextRange);
        if (!TryConsumeToken(TokenId.Case)) return false;
        do
        {
            if (!TryConsumeToken(TokenId.When)) return false;
            if (!ParseOrExpression(out SqlExpression condition)) return false;
            node.Items.Add(condition);
            if (!TryConsumeToken(TokenId.Then)) return false;
            if (!ParseOrExpression(out SqlExpression value)) return false;
            node.OtherItems.Add(value);
        }
        while (GetLookAheadTokenKind() == TokenId.When);

        if (TryConsumeToken(TokenId.Else))
        {
            if (!ParseOrExpression(out SqlExpression otherwise)) return false;
            node.LeadItem = otherwise;
        }

        if (!TryConsumeToken(TokenId.End)) return false;
        node.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// The parts of a CREATE or ALTER TRIGGER, read from TRIGGER on: name, ON target (a table or
    /// view, DATABASE or ALL SERVER), WITH options, FOR | AFTER | INSTEAD OF, the events, WITH APPEND,
    /// NOT FOR REPLICATION, AS and the body (EXTERNAL NAME a.b.c, or statements; a body that is one
    /// BEGIN ... END block gives that block's statements, which the printers put in BEGIN ... END).
    /// </summary>
    private sealed class TriggerParts
    {
        internal FullyQualifiedNameNode Name, Target;
        internal TriggerOnType OnType = TriggerOnType.Object;
        internal TriggerType Type;
        internal bool WithAppend, NotForReplication;
        internal readonly System.Collections.Generic.List<TriggerOptions> Options = new();
        internal readonly System.Collections.Generic.List<TriggerEvent2> Events = new();
        internal SimpleName ExternalAssembly, ExternalClass, ExternalMethod;
        internal readonly System.Collections.Generic.List<Statement> Body = new();
    }

    private bool ReadTrigger(out TriggerParts parts)
    {
        parts = new TriggerParts();
        if (!TryConsumeToken(TokenId.Trigger) || !ParseColumnReference(out parts.Name)) return false;
        if (!TryConsumeToken(TokenId.On)) return false;
        if (TryConsumeToken(TokenId.Database))
            parts.OnType = TriggerOnType.Database;
        else if (AheadIsTokenSequence(TokenId.All, TokenId.Server))
        {
            Advance();
            Advance();
            parts.OnType = TriggerOnType.AllServer;
        }
        else if (!ParseColumnReference(out parts.Target))
            return false;

        if (TryConsumeToken(TokenId.With))
        {
            do
            {
                if (!ParseTriggerOption(out TriggerOptions option)) return false;
                parts.Options.Add(option);
            }
            while (TryConsumeToken(TokenId.Comma));
        }

        if (TryConsumeToken(TokenId.For)) parts.Type = TriggerType.For;
        else if (TryConsumeToken(TokenId.After)) parts.Type = TriggerType.After;
        else if (TryConsumeToken(TokenId.Instead) && TryConsumeToken(TokenId.Of)) parts.Type = TriggerType.InsteadOf;
        else return false;

        do
        {
            if (!TryProcessTriggerEventType(out TriggerEvent2 triggerEvent)) return false;
            parts.Events.Add(triggerEvent);
        }
        while (TryConsumeToken(TokenId.Comma));

        if (AheadIsTokenSequence(TokenId.With, TokenId.Append))
        {
            Advance();
            Advance();
            parts.WithAppend = true;
        }
        if (AheadIsTokenSequence(TokenId.Not, TokenId.For))
        {
            Advance();
            Advance();
            if (!TryConsumeToken(TokenId.Replication)) return false;
            parts.NotForReplication = true;
        }
        if (!TryConsumeToken(TokenId.As)) return false;

        if (TryConsumeToken(TokenId.External))
        {
            if (!TryConsumeToken(TokenId.Name) || !ParseObjectNameToken(out parts.ExternalAssembly)) return false;
            if (!TryConsumeToken(TokenId.Dot) || !ParseObjectNameToken(out parts.ExternalClass)) return false;
            if (!TryConsumeToken(TokenId.Dot) || !ParseObjectNameToken(out parts.ExternalMethod)) return false;
            return true;
        }

        if (AheadIsTokenSequence(TokenId.Begin) && !AheadSecondIsAnyOf([TokenId.Tran, TokenId.Transaction]))
        {
            if (!ParseStatementBlock(out StatementBlock3 block)) return false;
            TryConsumeToken(TokenId.Semicolon);
            if (IsAtEnd || GetLookAheadTokenKind() == TokenId.Go)
            {
                parts.Body.AddRange(block.Statements);
                return true;
            }
            parts.Body.Add(block);
        }
        if (!ParseStatementList(out var statements)) return false;
        parts.Body.AddRange(statements);
        return parts.Body.Count > 0;
    }

    private new bool ParseCreateTrigger(out CreateTriggerStatement node)
    {
        node = new CreateTriggerStatement(LookAheadToken.TextRange);
        if (!ReadTrigger(out var parts)) return false;
        node.Name = parts.Name;
        node.Owner = parts.Target;
        node.SetTriggerOnType(parts.OnType);
        node.SetTriggerType(parts.Type);
        node.Options.AddRange(parts.Options);
        node.Attributes.AddRange(parts.Events);
        node.SetIsInsteadOf(parts.WithAppend);
        node.SetIsAfter(parts.NotForReplication);
        node.Table = parts.ExternalAssembly;
        node.Condition = parts.ExternalClass;
        node.Target = parts.ExternalMethod;
        node.BodyStatements.AddRange(parts.Body);
        node.EndOffset = Token.EndOffset;
        return true;
    }

    private new bool ParseAlterTrigger(out TriggerStatement2 node)
    {
        node = new TriggerStatement2(LookAheadToken.TextRange);
        if (!ReadTrigger(out var parts)) return false;
        node.Name = parts.Name;
        node.Options = parts.Target;
        node.SetOnType(parts.OnType);
        node.SetTriggerType(parts.Type);
        node.Conditions.AddRange(parts.Options);
        node.Columns.AddRange(parts.Events);
        node.SetIsInsteadOf(parts.WithAppend);
        node.SetIsAppend(parts.NotForReplication);
        node.Table = parts.ExternalAssembly;
        node.Body = parts.ExternalClass;
        node.Schedule = parts.ExternalMethod;
        node.Statements.AddRange(parts.Body);
        node.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// A function option: ENCRYPTION, SCHEMABINDING, NATIVE_COMPILATION, RETURNS NULL ON NULL INPUT,
    /// CALLED ON NULL INPUT, EXECUTE AS ..., INLINE = ON | OFF.
    /// </summary>
    private bool ParseFunctionOption(out FunctionOptionsNode option)
    {
        option = new FunctionOptionsNode(LookAheadToken.TextRange);
        switch (GetLookAheadTokenKind())
        {
            case TokenId.Encryption: Advance(); option.SetOption(FunctionOptionType.Encryption); break;
            case TokenId.Schemabinding: Advance(); option.SetOption(FunctionOptionType.SchemaBinding); break;
            case TokenId.Native_Compilation: Advance(); option.SetOption(FunctionOptionType.NativeCompilation); break;
            case TokenId.Returns:
                Advance();
                if (!TryConsumeToken(TokenId.Null) || !TryConsumeToken(TokenId.On) || !TryConsumeToken(TokenId.Null)
                    || !TryConsumeToken(TokenId.Input)) return false;
                option.SetOption(FunctionOptionType.ReturnsNullOnNullInput);
                break;
            case TokenId.Called:
                Advance();
                if (!TryConsumeToken(TokenId.On) || !TryConsumeToken(TokenId.Null) || !TryConsumeToken(TokenId.Input)) return false;
                option.SetOption(FunctionOptionType.CalledOnNullInput);
                break;
            case TokenId.Inline:
                Advance();
                if (!TryConsumeToken(TokenId.Equality)) return false;
                if (TryConsumeToken(TokenId.On)) option.SetOption(FunctionOptionType.InlineOn);
                else if (TryConsumeToken(TokenId.Off)) option.SetOption(FunctionOptionType.InlineOff);
                else return false;
                break;
            case TokenId.Exec or TokenId.Execute:
                if (!ParseExecuteAsClause(out ExecuteAsClause executeAs)) return false;
                option.Options = executeAs;
                option.SetOption(FunctionOptionType.ExecuteAs);
                break;
            default:
                return false;
        }
        option.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>The parts of a CREATE or ALTER FUNCTION, read from FUNCTION on.</summary>
    private sealed class FunctionParts
    {
        internal FullyQualifiedNameNode Name;
        internal readonly System.Collections.Generic.List<OptionFlagsNode> Parameters = new();
        internal SimpleName TableVariable;
        internal DataTypeReference ReturnType;
        internal readonly System.Collections.Generic.List<FunctionOptionsNode> Options = new();
        internal FunctionType BodyType;
        internal StatementBlock3 Block;
        internal StatementAndBlockNode AtomicBlock;
        internal SelectStatement Query;
        internal SimpleName ExternalAssembly, ExternalClass, ExternalMethod;
    }

    /// <summary>
    /// FUNCTION name ( [ @parameter type [= default] [READONLY], ... ] ) RETURNS { type | TABLE |
    /// @variable TABLE ( ... ) } [ WITH option, ... ] [ AS ] { BEGIN ... END | BEGIN ATOMIC ... END |
    /// RETURN [ ( ] select [ ) ] | EXTERNAL NAME a.b.c }. A RETURNS @variable TABLE keeps the variable
    /// and the TABLE type; its column list is read as part of the type.
    /// </summary>
    private bool ReadFunction(out FunctionParts parts)
    {
        parts = new FunctionParts();
        if (!TryConsumeToken(TokenId.Function) || !ParseColumnReference(out parts.Name)) return false;
        if (!TryConsumeToken(TokenId.OpenParen)) return false;
        if (GetLookAheadTokenKind() != TokenId.CloseParen)
        {
            do
            {
                if (!ParseParameterDeclaration(out OptionFlagsNode parameter)) return false;
                parts.Parameters.Add(parameter);
            }
            while (TryConsumeToken(TokenId.Comma));
        }
        if (!TryConsumeToken(TokenId.CloseParen) || !TryConsumeToken(TokenId.Returns)) return false;

        if (GetLookAheadTokenKind() == TokenId.LocalVar)
        {
            Advance();
            parts.TableVariable = new SimpleName(TokenText, Token.TextRange);
        }
        if (!ParseDataType(out parts.ReturnType)) return false;
        if (parts.ReturnType.GetDataType() == DataType.Table && GetLookAheadTokenKind() == TokenId.OpenParen)
        {
            if (!SkipParenthesizedGroup()) return false;
            parts.ReturnType.EndOffset = Token.EndOffset;
        }

        if (TryConsumeToken(TokenId.With))
        {
            do
            {
                if (!ParseFunctionOption(out FunctionOptionsNode option)) return false;
                parts.Options.Add(option);
            }
            while (TryConsumeToken(TokenId.Comma));
        }
        TryConsumeToken(TokenId.As);

        if (TryConsumeToken(TokenId.External))
        {
            parts.BodyType = FunctionType.ExternalName;
            if (!TryConsumeToken(TokenId.Name) || !ParseObjectNameToken(out parts.ExternalAssembly)) return false;
            if (!TryConsumeToken(TokenId.Dot) || !ParseObjectNameToken(out parts.ExternalClass)) return false;
            return TryConsumeToken(TokenId.Dot) && ParseObjectNameToken(out parts.ExternalMethod);
        }
        if (AheadIsTokenSequence(TokenId.Begin, TokenId.Atomic))
        {
            parts.BodyType = FunctionType.BeginAtomic;
            return ParseAtomicBlock(out parts.AtomicBlock);
        }
        if (GetLookAheadTokenKind() == TokenId.Begin)
        {
            parts.BodyType = FunctionType.Block;
            return ParseStatementBlock(out parts.Block);
        }
        if (!TryConsumeToken(TokenId.Return)) return false;
        parts.BodyType = FunctionType.Select;
        var parenthesized = TryConsumeToken(TokenId.OpenParen);
        if (!ParseSelectStatement(out parts.Query)) return false;
        return !parenthesized || TryConsumeToken(TokenId.CloseParen);
    }

    private new bool ParseCreateFunction(out CreateFunctionStatement node)
    {
        node = new CreateFunctionStatement(LookAheadToken.TextRange);
        if (!ReadFunction(out var parts)) return false;
        node.FunctionName = parts.Name;
        node.Parameters.AddRange(parts.Parameters);
        node.ExecuteAs = parts.TableVariable;
        node.ReturnType = parts.ReturnType;
        node.ReturnColumns.AddRange(parts.Options);
        node.SetFunctionType(parts.BodyType);
        node.FunctionOptions = parts.Block;
        node.ReturnTable = parts.AtomicBlock;
        node.Declaration = parts.Query;
        node.SetOptions = parts.ExternalAssembly;
        node.WithOptions = parts.ExternalClass;
        node.AsClause = parts.ExternalMethod;
        node.EndOffset = Token.EndOffset;
        return true;
    }

    private new bool ParseAlterFunction(out CreateFunctionStatement2 node)
    {
        node = new CreateFunctionStatement2(LookAheadToken.TextRange);
        if (!ReadFunction(out var parts)) return false;
        node.ReturnType = parts.Name;
        node.Parameters.AddRange(parts.Parameters);
        node.Owner = parts.TableVariable;
        node.ReturnDataType = parts.ReturnType;
        node.ReturnColumns.AddRange(parts.Options);
        node.SetFunctionType(parts.BodyType);
        node.BodyOptions = parts.Block;
        node.Body = parts.AtomicBlock;
        node.Scope2 = parts.Query;
        node.Name = parts.ExternalAssembly;
        node.Schema = parts.ExternalClass;
        node.Options = parts.ExternalMethod;
        node.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// ALTER TABLE name (TABLE already read): ADD column definitions and table constraints
    /// (ConstraintItems: a column as a ColumnDefinition item whose Options hold name, type, NULL /
    /// NOT NULL and DEFAULT; a constraint as a Constraint item whose Definition is read as text),
    /// DROP [COLUMN | CONSTRAINT] [IF EXISTS] name, ... (PartitionItems), ALTER COLUMN name type
    /// [NULL | NOT NULL] (Storage), the members AstConverter reads. Any other action (SWITCH, SET,
    /// ENABLE/DISABLE TRIGGER, REBUILD, WITH CHECK ...) is read as text into the node.
    /// </summary>
    private new bool ParseAlterTable(out AlterTableStatement3 node)
    {
        node = new AlterTableStatement3(LookAheadToken.TextRange);
        if (!ParseColumnReference(out FullyQualifiedNameNode table)) return false;
        node.TableName = table;

        if (TryConsumeToken(TokenId.Add))
        {
            node.SetAlterType(AlterTableType.Add);
            do
            {
                var item = new ConstraintNode2(LookAheadToken.TextRange);
                if (TableConstraintStartTokens[(int) LookAheadToken.Id] != 0)
                {
                    if (!ParseTableConstraint(out AlterTableConstraint constraint)) return false;
                    item.Definition = constraint;
                    item.SetTableItemType(TableItemType.Constraint);
                }
                else
                {
                    if (!ReadAddedColumn(out ClauseListNode2 column)) return false;
                    item.Options = column;
                    item.SetTableItemType(TableItemType.ColumnDefinition);
                }
                item.EndOffset = Token.EndOffset;
                node.ConstraintItems.Add(item);
            }
            while (TryConsumeToken(TokenId.Comma));
        }
        else if (TryConsumeToken(TokenId.Drop))
        {
            node.SetAlterType(AlterTableType.Drop);
            var dropType = AlterTableDropItemType.DropConstraint;
            do
            {
                var item = new AlterTableDropStatement(LookAheadToken.TextRange);
                if (TryConsumeToken(TokenId.Column)) dropType = AlterTableDropItemType.DropColumn;
                else if (TryConsumeToken(TokenId.Constraint)) dropType = AlterTableDropItemType.DropConstraint;
                if (AheadIsTokenSequence(TokenId.If, TokenId.Exists))
                {
                    Advance();
                    Advance();
                    item.SetIfExists(true);
                }
                if (!ParseObjectNameToken(out SimpleName name)) return false;
                item.SetDropItemType(dropType);
                if (dropType == AlterTableDropItemType.DropColumn)
                    item.DropItems.Add(new FullyQualifiedNameNode(name.TextRange) { ObjectIdentifier = name });
                else
                    item.Action = name;
                item.EndOffset = Token.EndOffset;
                node.PartitionItems.Add(item);
            }
            while (TryConsumeToken(TokenId.Comma));
        }
        else if (AheadIsTokenSequence(TokenId.Alter, TokenId.Column))
        {
            Advance();
            Advance();
            node.SetAlterType(AlterTableType.AlterColumn);
            var column = new AlterColumnPrecisionNode(LookAheadToken.TextRange);
            if (!ParseObjectNameToken(out SimpleName name)) return false;
            column.OldTypeNode = name;
            var typeStart = LookAheadToken;
            if (!ParseDataType(out DataTypeReference type)) return false;
            column.NewTypeNode = new SimpleName(Lex.GetText(typeStart.TextRange), typeStart.TextRange);
            column.PrecisionNode = type.FirstChild;
            column.ScaleNode = type.SecondChild;
            if (GetLookAheadTokenKind() is TokenId.Null or TokenId.Not)
            {
                var nullability = new ColumnConstraint3(LookAheadToken.TextRange);
                nullability.SetConstraintType(ColumnConstraintType.Nullability);
                nullability.SetClustered(TryConsumeToken(TokenId.Not));
                if (!TryConsumeToken(TokenId.Null)) return false;
                nullability.EndOffset = Token.EndOffset;
                column.Defaults.Add(nullability);
            }
            column.EndOffset = Token.EndOffset;
            node.Storage = column;
        }
        else
        {
            // the rarer actions, read as text from the action word on
            while (HasLookAheadToken && GetLookAheadTokenKind() is not (TokenId.Semicolon or TokenId.Go))
            {
                if (GetLookAheadTokenKind() == TokenId.OpenParen) { if (!SkipParenthesizedGroup()) return false; }
                else if (StatementStartTokens[(int) LookAheadToken.Id] != 0 && Token.Id != (short) TokenId.With) break;
                else Advance();
            }
        }

        node.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// An added column: name type [COLLATE c] { NULL | NOT NULL | DEFAULT value | IDENTITY [(s, i)] }
    /// ..., into a ClauseListNode2 (NameNode, SchemaNode, OptionsNode = the default, HeaderItems =
    /// nullability and identity items).
    /// </summary>
    private bool ReadAddedColumn(out ClauseListNode2 column)
    {
        column = new ClauseListNode2(LookAheadToken.TextRange);
        if (!ParseObjectNameToken(out SimpleName name)) return false;
        column.NameNode = name;
        if (!ParseDataType(out DataTypeReference type)) return false;
        column.SchemaNode = type;
        while (HasLookAheadToken)
        {
            var item = new AlterColumnNode(LookAheadToken.TextRange);
            if (TryConsumeToken(TokenId.Null))
                item.SetAlterItemType(AlterTableColumnDefinitionItemType.Null);
            else if (AheadIsTokenSequence(TokenId.Not, TokenId.Null))
            {
                Advance();
                Advance();
                item.SetAlterItemType(AlterTableColumnDefinitionItemType.NotNull);
            }
            else if (TryConsumeToken(TokenId.Default))
            {
                if (!ParseValueExpression(out SqlExpression value)) return false;
                column.OptionsNode = value;
                continue;
            }
            else if (TryConsumeToken(TokenId.Identity))
            {
                if (GetLookAheadTokenKind() == TokenId.OpenParen && !SkipParenthesizedGroup()) return false;
                item.SetAlterItemType(AlterTableColumnDefinitionItemType.Identity);
            }
            else if (TryConsumeToken(TokenId.Collate))
            {
                if (!ParseObjectNameToken(out SimpleName collation)) return false;
                continue;
            }
            else
                break;
            item.EndOffset = Token.EndOffset;
            column.HeaderItems.Add(item);
        }
        column.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// A common table expression: name [ ( column, ... ) ] AS ( query ), the name in Key, the
    /// columns in Extras and the query in Value (the WITH clause's items).
    /// </summary>
    private bool ParseKeyValueItem(out KeyValueNode cte)
    {
        cte = new KeyValueNode(LookAheadToken.TextRange);
        if (!ParseObjectNameToken(out SimpleName name)) return false;
        cte.Key = name;
        if (TryConsumeToken(TokenId.OpenParen))
        {
            do
            {
                if (!ParseObjectNameToken(out SimpleName column)) return false;
                cte.Extras.Add(column);
            }
            while (TryConsumeToken(TokenId.Comma));
            if (!TryConsumeToken(TokenId.CloseParen)) return false;
        }
        if (!TryConsumeToken(TokenId.As) || !TryConsumeToken(TokenId.OpenParen)) return false;
        if (!ParseSelectQueryBody(out QueryExpressionNode query) || !TryConsumeToken(TokenId.CloseParen)) return false;
        cte.Value = query;
        cte.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>CAST ( expression AS type ): the value in Key, the type in Value.</summary>
    private bool ParseCastFunctionCall(out TypedPairNode cast)
    {
        cast = new TypedPairNode(LookAheadToken.TextRange);
        if (!TryConsumeToken(TokenId.Cast) || !TryConsumeToken(TokenId.OpenParen)) return false;
        if (!ParseOrExpression(out SqlExpression value) || !TryConsumeToken(TokenId.As)) return false;
        cast.Key = value;
        if (!ParseDataType(out DataTypeReference type) || !TryConsumeToken(TokenId.CloseParen)) return false;
        cast.Value = type;
        cast.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// A SET item of MERGE ... UPDATE: column { = | += | -= | *= | /= | %= | &amp;= | ^= | |= } value
    /// (ported from the warehouse parser's ParseVariableAssignment): the column in Target, the
    /// operator kind, the value in Value.
    /// </summary>
    private bool ParseAssignmentSetClause(out AssignmentNode5 node)
    {
        node = new AssignmentNode5(LookAheadToken.TextRange);
        if (!ParseColumnReference(out FullyQualifiedNameNode column)) return false;
        node.Target = column;
        var kind = GetLookAheadTokenKind();
        var op = kind == TokenId.Equality ? AssignmentOperatorType.Assignment
            : System.Enum.TryParse(kind.ToString(), out AssignmentOperatorType compound) ? compound : AssignmentOperatorType.Invalid;
        if (op == AssignmentOperatorType.Invalid) return false;
        Advance();
        node.SetOperatorType(op);
        if (!ParseOrExpression(out SqlExpression value)) return false;
        node.Value = value;
        node.EndOffset = Token.EndOffset;
        return true;
    }
}
