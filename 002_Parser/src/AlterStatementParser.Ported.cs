/*
 * Parse methods the SQL Server parser calls and its class did not hold, taken from the sibling
 * T-SQL parser classes (AlterStatementParser2, AlterStatementParser3, TSqlClauseParser) where one
 * holds the same method, adapted to this class's names and nodes; each notes where it comes from.
 */
using Parser.Base;
using Parser.Base.Interfaces.Ast;
using Parser.TSQL.Base;
using Parser.TSQL.Base.Ast;

internal sealed partial class AlterStatementParser
{

	// from AlterStatementParser2 (AlterStatementParser2.ColumnOptions.cs)
    /// <summary>
    /// One attribute of an altered column: COLLATE name, NULL, NOT NULL, [CONSTRAINT name] DEFAULT
    /// expression, IDENTITY [(seed, increment)], SPARSE, ROWGUIDCOL, FILESTREAM, MASKED [WITH (...)],
    /// ENCRYPTED WITH (...), or another attribute word (HIDDEN, PERSISTED, GENERATED ALWAYS AS ...),
    /// read as its words.
    /// </summary>
    private bool ParseAlterColumnOption(out AlterColumnNode node)
    {
        node = new AlterColumnNode(LookAheadToken.TextRange);
        switch (GetLookAheadTokenKind())
        {
            case TokenId.Collate:
                Advance();
                if (!ParseIdentifier(out var collation)) return false;
                node.Expression = collation;
                node.SetAlterItemType(AlterTableColumnDefinitionItemType.Collate);
                break;
            case TokenId.Null:
                Advance();
                node.SetNullability(NullabilityType.Null);
                node.SetAlterItemType(AlterTableColumnDefinitionItemType.Null);
                break;
            case TokenId.Not:
                Advance();
                if (!TryConsumeToken(TokenId.Null)) return false;
                node.SetNullability(NullabilityType.NotNull);
                node.SetAlterItemType(AlterTableColumnDefinitionItemType.NotNull);
                break;
            case TokenId.Constraint:
            case TokenId.Default:
                if (GetLookAheadTokenKind() == TokenId.Constraint)
                {
                    Advance();
                    if (!ParseIdentifier(out var constraintName)) return false;
                    node.Default = constraintName;
                }
                if (!TryConsumeToken(TokenId.Default)) return false;
                if (!ParseOrExpression(out var value)) return false;
                node.Column = value;
                node.SetAlterItemType(AlterTableColumnDefinitionItemType.Default);
                break;
            case TokenId.Identity:
                Advance();
                if (GetLookAheadTokenKind() == TokenId.OpenParen && !SkipParenthesizedGroup()) return false;
                node.SetAlterItemType(AlterTableColumnDefinitionItemType.Identity);
                break;
            case TokenId.Sparse:
                Advance();
                node.SetAlterItemType(AlterTableColumnDefinitionItemType.Sparse);
                break;
            case TokenId.Rowguidcol:
                Advance();
                node.SetAlterItemType(AlterTableColumnDefinitionItemType.RowGuidCol);
                break;
            case TokenId.Filestream:
                Advance();
                node.SetAlterItemType(AlterTableColumnDefinitionItemType.FileStream);
                break;
            case TokenId.Masked:
            case TokenId.Encrypted:
                node.SetAlterItemType(GetLookAheadTokenKind() == TokenId.Masked
                    ? AlterTableColumnDefinitionItemType.Masked
                    : AlterTableColumnDefinitionItemType.Encrypted);
                Advance();
                if (GetLookAheadTokenKind() == TokenId.With)
                {
                    Advance();
                    if (!SkipParenthesizedGroup()) return false;
                }
                break;
            case TokenId.Generated:
                // GENERATED ALWAYS AS ROW | TRANSACTION_ID | SEQUENCE_NUMBER START | END [HIDDEN]
                while (HasLookAheadToken && GetLookAheadTokenKind() is not (TokenId.Comma or TokenId.CloseParen
                           or TokenId.Semicolon or TokenId.Start or TokenId.End))
                    Advance();
                if (GetLookAheadTokenKind() is TokenId.Start or TokenId.End) Advance();
                else return false;
                break;
            default:
                if (!HasLookAheadToken || GetLookAheadTokenKind() is TokenId.Comma or TokenId.CloseParen or TokenId.Semicolon)
                    return false;
                Advance();
                break;
        }
        node.EndOffset = Token.EndOffset;
        return true;
    }

	// from AlterStatementParser2 (AlterStatementParser2.Fallbacks.cs)
    /// <summary>
    /// ALTER SEARCH PROPERTY LIST as the statement the dispatch assigns: read by the parser of its
    /// clause (ParseAlterSearchPropertyList(out SearchPropertyAlter)); the statement node has no
    /// slot for that clause yet, so it keeps the clause's range only.
    /// </summary>
    private bool ParseAlterSearchPropertyList(out AlterSearchPropertyListStatement node)
    {
        node = new AlterSearchPropertyListStatement(LookAheadToken.TextRange);
        if (!ParseAlterSearchPropertyListItem(out SearchPropertyAlter _))
            return false;
        node.EndOffset = Token.EndOffset;
        return true;
    }

	// from AlterStatementParser2 (AlterStatementParser2.AuditAndBackupOptions.cs)
	/// <summary>
	/// Parses one audit option in the form KEYWORD = value. The value's kind depends on the
	/// keyword: a number for QUEUE_DELAY, one of three keywords for ON_FAILURE, and ON/OFF for
	/// STATE. For example, QUEUE_DELAY = 1000 consumes three tokens and stores the literal in
	/// Target.
	/// </summary>
	private bool ParseAuditOption(out AuditOptionClause node)
	{
		node = new AuditOptionClause(LookAheadToken.TextRange);
		TokenId _la = GetLookAheadTokenKind();
		switch (_la)
		{
		// The option type is recorded before the '=' is checked, so on a false return the node
		// already carries QueueDelay while Target stays unset.
		case TokenId.Queue_Delay: {
			Advance();
			node.SetAuditOptionType(AuditOptionType.QueueDelay);
			if (!TryConsumeToken(TokenId.Equality))
				return false;
			// The numeric value is read through ParseNumberLiteral, which yields a NumericLiteral
			// here.
			NumericLiteral expression;
			if (!ParseNumberLiteral(out expression))
				return false;
			node.Target = expression;
		} break;
		case TokenId.On_Failure: {
			Advance();
			node.SetAuditOptionType(AuditOptionType.OnFailure);
			if (!TryConsumeToken(TokenId.Equality))
				return false;
			// ON_FAILURE takes no expression; only CONTINUE, SHUTDOWN or FAIL_OPERATION are
			// accepted, and the choice is kept as an enum instead of a child node.
			switch (GetLookAheadTokenKind())
			{
			case TokenId.Continue: Advance(); node.SetOnFailureType(AuditOptionOnFailureType.Continue); break;
			case TokenId.Shutdown: Advance(); node.SetOnFailureType(AuditOptionOnFailureType.Shutdown); break;
			case TokenId.Fail_Operation: Advance(); node.SetOnFailureType(AuditOptionOnFailureType.FailOperation); break;
			default:
				return false;
			}
		} break;
		// STATE delegates to ParseOnOffOption and stores the result in Value, not Target.
		case TokenId.State: {
			Advance();
			node.SetAuditOptionType(AuditOptionType.State);
			if (!TryConsumeToken(TokenId.Equality))
				return false;
			OnOffOptionNode expression;
			if (!ParseOnOffOption(out expression))
				return false;
			node.Value = expression;
		} break;
		default:
			return false;
		}
		node.EndOffset = Token.EndOffset;
		return true;
	}

	// from AlterStatementParser2 (AlterStatementParser2.AuditAndBackupOptions.cs)
	private bool ParseBackupDevice(out BackupDeviceNode node)
	{
		node = new BackupDeviceNode(LookAheadToken.TextRange);
		switch (GetLookAheadTokenKind())
		{
		case TokenId.Disk: Advance(); node.SetDeviceType(BackupDeviceType.Disk); break;
		case TokenId.Tape: Advance(); node.SetDeviceType(BackupDeviceType.Tape); break;
		case TokenId.Url: Advance(); node.SetDeviceType(BackupDeviceType.Url); break;
		default:
			// Lookahead for a local variable, temp variable or identifier is checked before
			// calling ParseIdentifierOrVariable, so a non-name token fails without being consumed.
			if (GetLookAheadTokenKind() == TokenId.LocalVar || GetLookAheadTokenKind() == TokenId.TempVar || AheadIsIdentifier())
			{
				SimpleName name;
				if (!ParseVariable(out name))
					return false;
				node.Name = name;
				node.SetDeviceType(BackupDeviceType.Name);
			}
			else
				return false;
			break;
		}
		// The '=' part is optional for both forms. Without it the node ends at the device keyword
		// or name.
		if (GetLookAheadTokenKind() == TokenId.Equality)
		{
			Advance();
			SqlExpression expression;
			if (!ParseOrExpression(out expression))
				return false;
			node.Path = expression;
		}
		node.EndOffset = Token.EndOffset;
		return true;
	}

	// from AlterStatementParser3 (TSQLParser.Statements.cs)
    /// <summary>
    /// Dispatches on the current lookahead without skipping it first. Each mechanism stores its
    /// operand in a different member: the certificate name in Value, the password literal in
    /// Option, the symmetric key name in Password and the asymmetric key name in KeyName.
    /// </summary>
    private bool ParseEncryptingMechanism(out EncryptionMechanismNode statement)
    {
        statement = new EncryptionMechanismNode(LookAheadToken.TextRange);

        switch (GetLookAheadTokenKind())
        {
            // CERTIFICATE certificate_name
            case TokenId.Certificate:
                Advance();
                statement.SetMechanismType(EncryptingMechanismType.Certificate);

                if (!ParseIdentifier2(out SimpleName certificateName))
                    return false;

                statement.Value = certificateName;
                break;

            // PASSWORD = 'password'
            case TokenId.Password:
                Advance();
                statement.SetMechanismType(EncryptingMechanismType.Password);

                // The password form needs "=" and then a quoted string literal. An identifier in
                // that position fails ParseStringLiteral.
                if (!TryConsumeToken(TokenId.Equality))
                    return false;

                if (!ParseStringLiteral(out QuotedStringLiteral password))
                    return false;

                statement.Option = password;
                break;

            // SYMMETRIC KEY key_name
            case TokenId.Symmetric:
                Advance();

                if (!TryConsumeToken(TokenId.Key))
                    return false;

                // For both key forms the mechanism type is recorded only after KEY is consumed,
                // unlike CERTIFICATE and PASSWORD, which record it right after their first
                // keyword.
                statement.SetMechanismType(EncryptingMechanismType.SymmetricKey);

                if (!ParseIdentifier2(out SimpleName symmetricKeyName))
                    return false;

                statement.Password = symmetricKeyName;
                break;

            // ASYMMETRIC KEY key_name
            case TokenId.Asymmetric:
                Advance();

                if (!TryConsumeToken(TokenId.Key))
                    return false;

                statement.SetMechanismType(EncryptingMechanismType.AsymmetricKey);

                if (!ParseIdentifier2(out SimpleName asymmetricKeyName))
                    return false;

                statement.KeyName = asymmetricKeyName;
                break;

            default:
                return false;
        }

        statement.EndOffset = Token.EndOffset;

        return true;
    }

	// from TSqlClauseParser (TSqlClauseParser.Clauses.cs)
    /// <summary>NEXT VALUE FOR sequence_name [ OVER ( ... ) ], read as text.</summary>
    private bool ParseNextValueFor(out ExpressionPairNode node)
    {
        node = new ExpressionPairNode(LookAheadToken.TextRange);
        if (!TryConsumeTokenSequence(TokenId.Next, TokenId.Value, TokenId.For)) return false;
        if (!ParseColumnReference(out ColumnReference _)) return false;
        if (GetLookAheadTokenKind() == TokenId.Over)
        {
            Advance();
            if (!SkipParenthesizedGroup()) return false;
        }
        node.EndOffset = Token.EndOffset;
        return true;
    }

	// from AlterStatementParser2 (AlterStatementParser2.ColumnOptions.cs)
    /// <summary>
    /// PERCENTILE_CONT | PERCENTILE_DISC ( value ) WITHIN GROUP ( ORDER BY name [ASC | DESC] )
    /// OVER ( [PARTITION BY expression [, ...]] ), into the slots AstConverter.ToOmniPercentileFunction
    /// reads: the type, Value, Order (the name and its DESC flag) and Partition.
    /// </summary>
    private bool ParsePercentileFunction(out PercentileFunction node)
    {
        node = new PercentileFunction(LookAheadToken.TextRange);
        node.SetPercentileType(GetLookAheadTokenKind() == TokenId.Percentile_Disc
            ? PercentileFunctionType.PercentileDisc
            : PercentileFunctionType.PercentileCont);
        Advance();
        if (!TryConsumeToken(TokenId.OpenParen)) return false;
        if (!ParseOrExpression(out var value)) return false;
        node.Value = value;
        if (!TryConsumeToken(TokenId.CloseParen)) return false;

        if (!TryConsumeToken(TokenId.Within) || !TryConsumeToken(TokenId.Group) || !TryConsumeToken(TokenId.OpenParen)
            || !TryConsumeToken(TokenId.Order) || !TryConsumeToken(TokenId.By))
            return false;
        var order = new ConstraintEntry(LookAheadToken.TextRange);
        if (!ParseMultiPartIdentifier(out FullyQualifiedNameNode orderName)) return false;
        order.Constraint = orderName;
        if (GetLookAheadTokenKind() is TokenId.Asc or TokenId.Desc)
        {
            order.SetFlagged(GetLookAheadTokenKind() == TokenId.Desc);
            Advance();
        }
        order.EndOffset = Token.EndOffset;
        node.Order = order;
        if (!TryConsumeToken(TokenId.CloseParen)) return false;

        if (!TryConsumeToken(TokenId.Over) || !TryConsumeToken(TokenId.OpenParen)) return false;
        if (GetLookAheadTokenKind() == TokenId.Partition)
        {
            var partition = new ExpressionList2(LookAheadToken.TextRange);
            Advance();
            if (!TryConsumeToken(TokenId.By)) return false;
            do
            {
                if (!ParseOrExpression(out var item)) return false;
                partition.Items.Add(item);
            } while (TryConsumeToken(TokenId.Comma));
            partition.EndOffset = Token.EndOffset;
            node.Partition = partition;
        }
        if (!TryConsumeToken(TokenId.CloseParen)) return false;
        node.EndOffset = Token.EndOffset;
        return true;
    }

	// from TSqlClauseParser (TSqlClauseParser.AuditAction12.cs)
    /// <summary>
    /// Consumes the block's opening token without checking it, parses the enclosed statements, then
    /// requires the closing END token; the caller must have confirmed the opening keyword before
    /// calling.
    /// </summary>
    private bool ParseStatementBlock(out StatementBlock3 node)
    {
        node = new StatementBlock3(LookAheadToken.TextRange);

        Advance();

        if (!ParseStatementsUntilGo(out List<Statement> statements))
        {
            return false;
        }

        node.Statements.AddRange(statements);

        // End of input is tested before TryConsumeToken, so a script that stops inside the block
        // fails here without asking for END at the end of input.
        if (IsAtEnd)
        {
            return false; // Missing End_Token
        }

        // Any other token where END should be, such as one that ParseStatementList stopped on,
        // also fails the block.
        if (!TryConsumeToken(TokenId.End))
        {
            return false;
        }

        // The span runs from the opening token to END.
        node.EndOffset = Token.EndOffset;

        return true;
    }

    // from AlterStatementParser2 (AlterStatementParser2.ColumnOptions.cs)

    /// <summary>
    /// A database file spec: ( NAME = logical_name, FILENAME = 'path', SIZE = n [unit],
    /// MAXSIZE = n [unit] | UNLIMITED, FILEGROWTH = n [unit | %] ), the items in any order.
    /// </summary>
    private bool ParseFileSpec(out SizeSpecNode2 node)
    {
        node = new SizeSpecNode2(LookAheadToken.TextRange);
        if (!TryConsumeToken(TokenId.OpenParen)) return false;
        do
        {
            var kind = GetLookAheadTokenKind();
            Advance();
            if (!TryConsumeToken(TokenId.Equality)) return false;
            switch (kind)
            {
                case TokenId.Name:
                    if (!ParseStringLiteral(out QuotedStringLiteral logicalName)) return false;
                    node.LogicalName = logicalName;
                    break;
                case TokenId.Filename:
                    if (!ParseStringLiteral(out QuotedStringLiteral fileName)) return false;
                    node.FileName = fileName;
                    break;
                case TokenId.Size:
                    if (!ParseNumberLiteral(out var size)) return false;
                    node.Size = size;
                    node.SetInitialSizeUnit(ParseSizeUnit());
                    break;
                case TokenId.Maxsize:
                    if (GetLookAheadTokenKind() == TokenId.Unlimited)
                    {
                        Advance();
                        node.SetUnbounded(true);
                        break;
                    }
                    if (!ParseNumberLiteral(out var limit)) return false;
                    node.SizeLimit = limit;
                    node.SetMaxSizeUnit(ParseSizeUnit());
                    break;
                case TokenId.Filegrowth:
                    if (!ParseNumberLiteral(out var growth)) return false;
                    node.GrowthRate = growth;
                    node.SetGrowable(true);
                    if (GetLookAheadTokenKind() == TokenId.PercentageSign) Advance();
                    else node.SetGrowthUnit(ParseSizeUnit());
                    break;
                default:
                    return false;
            }
        } while (TryConsumeToken(TokenId.Comma));
        if (!TryConsumeToken(TokenId.CloseParen)) return false;
        node.EndOffset = Token.EndOffset;
        return true;
    }

	// from AlterStatementParser2 (AlterStatementParser2.AuditAndBackupOptions.cs, ParseServiceBindingStatement): BULK INSERT, the
	// options read by this class's MatchBulkInsertOptionType
	/// <summary>
	/// Parses BULK INSERT target FROM 'source' followed by an optional WITH (item, item, …). For
	/// example, BULK INSERT dbo.t FROM 'f.csv' WITH (a, b) sets Head to the multi-part name, sets
	/// Tail to the string literal and adds two entries to Items.
	/// </summary>
	private bool ParseBulkInsertStatement(out BulkInsertStatement2 node)
	{
		node = new BulkInsertStatement2(LookAheadToken.TextRange);
		// The leading keyword is consumed unchecked. The caller must have matched it before
		// calling.
		Advance();
		if (!TryConsumeToken(TokenId.Insert))
			return false;
		FullyQualifiedNameNode name;
		if (!ParseMultiPartIdentifier(out name))
			return false;
		node.Head = name;
		if (!TryConsumeToken(TokenId.From))
			return false;
		QuotedStringLiteral source;
		if (!ParseStringLiteral(out source))
			return false;
		node.Tail = source;
		// WITH is optional, but once present the parentheses and at least one item are required.
		// An empty list or a missing ')' fails.
		if (GetLookAheadTokenKind() == TokenId.With)
		{
			Advance();
			if (!TryConsumeToken(TokenId.OpenParen))
				return false;
			BulkInsertStatement item;
			if (!MatchBulkInsertOptionType(out item))
				return false;
			node.Items.Add(item);
			// Items are separated by commas. A trailing comma fails because MatchBulkInsertOptionType is
			// called again after each comma.
			while (GetLookAheadTokenKind() == TokenId.Comma)
			{
				Advance();
				BulkInsertStatement next;
				if (!MatchBulkInsertOptionType(out next))
					return false;
				node.Items.Add(next);
			}
			if (!TryConsumeToken(TokenId.CloseParen))
				return false;
		}
		node.EndOffset = Token.EndOffset;
		return true;
	}
}
