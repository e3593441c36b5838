/*
 * The SQL Server parser's rare items and statements that no sibling parser class holds and that no
 * printer, binder or converter reads finer than their text: each node covers the item's or
 * statement's tokens (the base's ParseStatementText and Read*Text readers) and keeps no parts.
 */
using Parser.Base;
using Parser.Base.Interfaces.Ast;
using Parser.TSQL.Base;
using Parser.TSQL.Base.Ast;

internal sealed partial class AlterStatementParser
{

    /// <summary>Consumes the next token, a number, as a NumericLiteral holding its text.</summary>
    private bool ParseNumberLiteral(out NumericLiteral literal)
    {
        Advance();
        literal = new NumericLiteral(TokenText, Token.TextRange);
        literal.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// One EXEC argument: [@parameter =] { expression | DEFAULT } [OUT | OUTPUT]. The value goes
    /// into Left, the parameter name into Right and OUTPUT into the first flag (as AstConverter
    /// reads a procedure call parameter).
    /// </summary>
    private bool ParseExecuteArgument(out FlaggedPairNode4 argument)
    {
        argument = new FlaggedPairNode4(LookAheadToken.TextRange);
        if (AheadIsLocalVariableAssign())
        {
            if (!ParseVariable(out SimpleName parameter))
                return false;
            argument.Right = parameter;
            if (!TryConsumeToken(TokenId.Equality))
                return false;
        }
        if (!ParseDefaultOrExpression(out SqlExpression value))
            return false;
        argument.Left = value;
        if (GetLookAheadTokenKind() is TokenId.Out or TokenId.Output)
        {
            Advance();
            argument.SetFirstFlag(true);
        }
        argument.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// The parenthesized body of PIVOT: ( aggregate FOR column IN ( value [, ...] ) ), the aggregate
    /// in Primary, the pivot column in Name and the IN values in Items.
    /// </summary>
    private bool ParseWithClause(out WithClauseNode pivot)
    {
        pivot = new WithClauseNode(LookAheadToken.TextRange);
        if (!TryConsumeToken(TokenId.OpenParen))
            return false;
        if (!ParseOrExpression(out SqlExpression aggregate))
            return false;
        pivot.Primary = aggregate;
        if (!TryConsumeToken(TokenId.For))
            return false;
        if (!ParseMultiPartIdentifier(out FullyQualifiedNameNode column))
            return false;
        pivot.Name = column;
        if (!TryConsumeToken(TokenId.In) || !TryConsumeToken(TokenId.OpenParen))
            return false;
        do
        {
            if (!ParseIdentifier2(out SimpleName value))
                return false;
            pivot.Items.Add(value);
        }
        while (TryConsumeToken(TokenId.Comma));
        if (!TryConsumeToken(TokenId.CloseParen) || !TryConsumeToken(TokenId.CloseParen))
            return false;
        pivot.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>GROUP BY GROUPING SETS ( set [, ...] ): the list in Items.</summary>
    private bool ParseGroupingSetsClause(out OptionListNode node)
    {
        node = new OptionListNode(LookAheadToken.TextRange);
        if (!TryConsumeTokenSequence(TokenId.Grouping, TokenId.Sets) || !TryConsumeToken(TokenId.OpenParen))
            return false;
        if (!ParseGroupingSetList(out GroupingSetsList list))
            return false;
        node.Items.Add(list);
        if (!TryConsumeToken(TokenId.CloseParen))
            return false;
        node.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>A GROUPING SETS item of a GROUP BY list: GROUPING SETS ( group [, ...] ), the groups in Items.</summary>
    private bool ParseGroupingSetsSpecification(out CompositeNode node)
    {
        node = new CompositeNode(LookAheadToken.TextRange);
        if (!TryConsumeTokenSequence(TokenId.Grouping, TokenId.Sets) || !TryConsumeToken(TokenId.OpenParen))
            return false;
        if (!ParseExpressionGroupList(out ItemListNode6 groups))
            return false;
        node.Items.Add(groups);
        if (!TryConsumeToken(TokenId.CloseParen))
            return false;
        node.EndOffset = Token.EndOffset;
        return true;
    }

    // ---- statements read as text (rare DDL)
    private bool ParseAlterNestedDatabase(out WrappedStatement8 node) => ParseStatementText(new WrappedStatement8(LookAheadToken.TextRange), false, out node);
    private bool ParseCreateDatabaseAuditSpecification(out ListStatement node) => ParseStatementText(new ListStatement(LookAheadToken.TextRange), false, out node);
    private bool ParseCreateSpatialIndex(out ControlStatement node) => ParseStatementText(new ControlStatement(LookAheadToken.TextRange), false, out node);
    private bool ParseCloseSymmetricKey(out CreateGenericStatement node) => ParseStatementText(new CreateGenericStatement(LookAheadToken.TextRange), false, out node);
    private bool ParseAlterSymmetricKey(out AlterSymmetricKeyStatement node) => ParseStatementText(new AlterSymmetricKeyStatement(LookAheadToken.TextRange), false, out node);

    // ---- options and clauses read as text
    private bool ParseJsonObjectCall(out EntryListNode node) => ReadCallText(new EntryListNode(LookAheadToken.TextRange), out node);
    private bool ParseColumnModification(out ColumnConstraint3 node) => ReadItemText(new ColumnConstraint3(LookAheadToken.TextRange), out node);
    private bool ParseColumnSet(out ParenthesizedNode node) => ReadItemText(new ParenthesizedNode(LookAheadToken.TextRange), out node);
    private bool ParseContractItem(out UnaryNode node) => ReadItemText(new UnaryNode(LookAheadToken.TextRange), out node);
    private bool ParseDatabaseOption(out CreateDatabaseOptions node) => ReadItemText(new CreateDatabaseOptions(LookAheadToken.TextRange), out node);
    private bool ParseDllNameFreeOption(out SimpleName node) => ReadCallText(new SimpleName(LookAheadToken.TextRange), out node);
    private bool ParseSqlPerfOption(out SimpleName node) => ReadCallText(new SimpleName(LookAheadToken.TextRange), out node);
    private bool ParseFileShrinkOption(out ConstraintNode3 node) => ReadItemText(new ConstraintNode3(LookAheadToken.TextRange), out node);
    private bool ParsePageCheckOption(out EmptyNode6 node) => ReadItemText(new EmptyNode6(LookAheadToken.TextRange), out node);
    private bool ParseRelationalIndexOption(out RebuildIndexStatement node) => ReadItemText(new RebuildIndexStatement(LookAheadToken.TextRange), out node);
    private bool ParseResourcePoolItem(out ResourcePoolDefinition node) => ReadItemText(new ResourcePoolDefinition(LookAheadToken.TextRange), out node);
    private bool TryReadEventDeclarationStatement(out QueryExpression3 node) => ReadItemText(new QueryExpression3(LookAheadToken.TextRange), out node);
    private bool TryReadEventSessionSpecServiceBroker(out ListNode3 node) => ReadItemText(new ListNode3(LookAheadToken.TextRange), out node);
    private bool TryReadExternalLanguageFileOption(out ClauseNode node) => ReadItemText(new ClauseNode(LookAheadToken.TextRange), out node);

    // from TSqlClauseParser (TSqlClauseParser.DropsAndEventSessions.cs); the names are read by ParseIdentifier2
	/// <summary>
	/// Reads one object name and, if a dot follows, a second name. It then replaces Operand with a
	/// single SimpleName built from both. For example, a first name starting at offset 20 and a
	/// second ending at 31 give a merged name covering 20 to 31. Only one dot is handled; any
	/// further dot is left for the caller.
	/// </summary>
	private bool ParseQualifiedName(out OperandWrapperNode node)
	{
		node = new OperandWrapperNode(LookAheadToken.TextRange);
		SimpleName nextIdentifier = null;
		// Saved before parsing because the lookahead moves on; it becomes the start offset of the
		// merged name.
		int stateBack = LookAheadToken.StartOffset;
		SimpleName serverName;
		if (!ParseIdentifier2(out serverName))
			return false;
		node.Operand = serverName;
		if (GetLookAheadTokenKind() == TokenId.Dot)
		{
			Advance();
			if (!ParseIdentifier2(out nextIdentifier))
				return false;
			node.Operand = new SimpleName($"{node.Operand}.{nextIdentifier}", new TextRange(stateBack, nextIdentifier.EndOffset));
		}
		node.EndOffset = Token.EndOffset;
		return true;
	}

    /// <summary>GO as a statement: the batch separator's token.</summary>
    private bool ParseGoStatement(out PassThroughStatement go)
    {
        go = new PassThroughStatement(LookAheadToken.TextRange);
        Advance();
        go.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>BREAK: the keyword alone.</summary>
    private bool ParseBreakStatement(out PlainStatement2 statement)
    {
        statement = new PlainStatement2(LookAheadToken.TextRange);
        Advance();
        statement.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// A named window of the WINDOW clause: name AS ( [PARTITION BY ...] [ORDER BY ...] [frame] ),
    /// the name in ColumnName, the PARTITION BY list in DataType and the ORDER BY clause in
    /// Collation; a frame (ROWS/RANGE ...) is read and not kept.
    /// </summary>
    private bool ParseWindowDefinition(out ColumnDefinitionNode window)
    {
        window = new ColumnDefinitionNode(LookAheadToken.TextRange);
        if (!ParseIdentifier2(out SimpleName name))
            return false;
        window.ColumnName = name;
        if (!TryConsumeToken(TokenId.As) || !TryConsumeToken(TokenId.OpenParen))
            return false;
        if (GetLookAheadTokenKind() == TokenId.Partition)
        {
            if (!ParsePartitionClause(out ExpressionList2 partition))
                return false;
            window.DataType = partition;
        }
        if (GetLookAheadTokenKind() == TokenId.Order)
        {
            if (!ParseOrderByClause(out SetClauseNode2 orderBy))
                return false;
            window.Collation = orderBy;
        }
        var depth = 0;
        while (HasLookAheadToken && (depth > 0 || GetLookAheadTokenKind() != TokenId.CloseParen))
        {
            if (GetLookAheadTokenKind() == TokenId.OpenParen) depth++;
            else if (GetLookAheadTokenKind() == TokenId.CloseParen) depth--;
            Advance();
        }
        if (!TryConsumeToken(TokenId.CloseParen))
            return false;
        window.EndOffset = Token.EndOffset;
        return true;
    }

}
