/*
 * The statements the warehouse parser's dispatch (ALTER, CREATE, DROP, BEGIN, SET, COPY, EXECUTE,
 * ...) names with node types of its own, read as statement text through the shared
 * ParseStatementText (TSqlSemanticLookahead.Statements.cs): the node covers the statement's text
 * and nothing finer is recorded. Where the shared base holds a method of the same name with
 * another node type, the one here is an overload for the type this dispatch asks for.
 * EXEC[UTE] is read for real: EXEC name [[@p =] value [OUTPUT], ...] keeps the procedure name in
 * Options and each argument (ParseSelectItem: value in Left, parameter in Right, OUTPUT as the
 * first flag) in Arguments; EXEC ( string expression ) marks the statement Expression and keeps
 * the expression as its argument, the shapes AstConverter turns into Omni's ProcedureCall.
 */
using Parser.Base;
using Parser.TSQL.Base;
using Parser.TSQL.Base.Ast;

internal partial class AlterStatementParser2
{
    private bool ParseAlterDatabaseAuditSpecification(out MultiPartStatement2 node) => ParseStatementText(new MultiPartStatement2(LookAheadToken.TextRange), false, out node);

    private bool ParseAlterDatabaseSet(out WrappedStatement8 node) => ParseStatementText(new WrappedStatement8(LookAheadToken.TextRange), false, out node);

    private bool ParseAlterXmlSchemaCollectionStatement(out AssignmentStatement3 node) => ParseStatementText(new AssignmentStatement3(LookAheadToken.TextRange), false, out node);

    private bool ParseCreateGeneric(out CreateGenericStatement node) => ParseStatementText(new CreateGenericStatement(LookAheadToken.TextRange), false, out node);

    /// <summary>
    /// CREATE [UNIQUE] [CLUSTERED | NONCLUSTERED] [COLUMNSTORE] INDEX name ON table [( column
    /// [ASC | DESC], ... )] [WITH ( option, ... )], in the slots the printer and the binder read:
    /// the index name in Table, the table in Source, the kind in the index type, the columns of a
    /// clustered columnstore index in Columns and the key columns of the others in IncludedColumns
    /// (descending flagged); DROP_EXISTING = ON | OFF in Options, other WITH options read and not
    /// kept. CREATE has been consumed.
    /// </summary>
    private bool ParseCreateIndex(out AlterIndexStatement2 node)
    {
        node = new AlterIndexStatement2(LookAheadToken.TextRange);
        bool unique = TryConsumeToken(TokenId.Unique);
        var type = IndexType.Invalid;
        if (TryConsumeToken(TokenId.Clustered))
            type = TryConsumeToken(TokenId.Columnstore) ? IndexType.ClusteredColumnstore : IndexType.Clustered;
        else if (TryConsumeToken(TokenId.Nonclustered))
            type = TryConsumeToken(TokenId.Columnstore) ? IndexType.NonClusteredColumnstore : IndexType.NonClustered;
        else if (TryConsumeToken(TokenId.Columnstore))
            type = IndexType.Columnstore;
        else if (unique)
            type = IndexType.Unique;
        node.SetIndexType(type);
        if (!TryConsumeToken(TokenId.Index)) return false;
        if (!ParseIdentifier(out SimpleName indexName)) return false;
        node.Table = new FullyQualifiedNameNode(indexName.TextRange) { ObjectIdentifier = indexName };
        if (!TryConsumeToken(TokenId.On)) return false;
        if (!ParseMultiPartIdentifier(out FullyQualifiedNameNode table)) return false;
        node.Source = table;
        if (TryConsumeToken(TokenId.OpenParen))
        {
            do
            {
                if (!ParseIdentifier(out SimpleName column)) return false;
                bool descending = GetLookAheadTokenKind() == TokenId.Desc;
                if (GetLookAheadTokenKind() is TokenId.Asc or TokenId.Desc)
                    Advance();
                if (type == IndexType.ClusteredColumnstore)
                    node.Columns.Add(column);
                else
                    node.IncludedColumns.Add(ConstraintEntry.Create(new FullyQualifiedNameNode(column.TextRange) { ObjectIdentifier = column }, descending));
            }
            while (TryConsumeToken(TokenId.Comma));
            if (!TryConsumeToken(TokenId.CloseParen)) return false;
        }
        if (TryConsumeToken(TokenId.With))
        {
            if (!TryConsumeToken(TokenId.OpenParen)) return false;
            do
            {
                if (AheadIsTokenSequence(TokenId.Drop_Existing, TokenId.Equality))
                {
                    Advance();
                    Advance();
                    if (!ParseOnOffOption(out OnOffOptionNode dropExisting)) return false;
                    node.Options = dropExisting;
                    continue;
                }
                int depth = 0;
                while (HasLookAheadToken && (depth > 0 || GetLookAheadTokenKind() is not (TokenId.Comma or TokenId.CloseParen)))
                {
                    if (GetLookAheadTokenKind() == TokenId.OpenParen) depth++;
                    else if (GetLookAheadTokenKind() == TokenId.CloseParen) depth--;
                    Advance();
                }
            }
            while (TryConsumeToken(TokenId.Comma));
            if (!TryConsumeToken(TokenId.CloseParen)) return false;
        }
        node.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// COPY INTO table [(column [DEFAULT value] [field_number], ...)] FROM 'source' [, ...]
    /// [WITH (option = value, ...)], in the slots PrintCopyInto reads: the column names in
    /// Statements, the sources in Literals, the options in References. An option's kind is the
    /// CopyIntoOptionType member its word names (FILE_TYPE is FileType); FIRSTROW and MAXERRORS
    /// keep a number in OptionValue, the others a string in OptionName; CREDENTIAL's
    /// parenthesized list is kept as one literal of its text.
    /// </summary>
    private bool TryParseCopyIntoStatement(out TableDefinitionStatement node)
    {
        node = new TableDefinitionStatement(LookAheadToken.TextRange);
        Advance();
        if (!TryConsumeToken(TokenId.Into)) return false;
        if (!ParseMultiPartIdentifier(out FullyQualifiedNameNode table)) return false;
        node.TableName = table;
        if (TryConsumeToken(TokenId.OpenParen))
        {
            do
            {
                if (!ParseIdentifier(out SimpleName column)) return false;
                node.Statements.Add(column);
                if (TryConsumeToken(TokenId.Default) && !ParseOrExpression(out SqlExpression _)) return false;
                TryConsumeToken(TokenId.IntegerLiteral);
            }
            while (TryConsumeToken(TokenId.Comma));
            if (!TryConsumeToken(TokenId.CloseParen)) return false;
        }
        if (!TryConsumeToken(TokenId.From)) return false;
        bool parenthesized = TryConsumeToken(TokenId.OpenParen);
        do
        {
            if (GetLookAheadTokenKind() != TokenId.StringLiteral) return false;
            if (!ParseStringLiteralOperand(out QuotedStringLiteral source)) return false;
            node.Literals.Add(source);
        }
        while (TryConsumeToken(TokenId.Comma));
        if (parenthesized && !TryConsumeToken(TokenId.CloseParen)) return false;
        if (TryConsumeToken(TokenId.With))
        {
            if (!TryConsumeToken(TokenId.OpenParen)) return false;
            do
            {
                if (!ParseCopyIntoOption(out CopyIntoOption option)) return false;
                node.References.Add(option);
            }
            while (TryConsumeToken(TokenId.Comma));
            if (!TryConsumeToken(TokenId.CloseParen)) return false;
        }
        node.EndOffset = Token.EndOffset;
        return true;
    }

    private bool ParseCopyIntoOption(out CopyIntoOption option)
    {
        option = new CopyIntoOption(LookAheadToken.TextRange);
        if (!System.Enum.TryParse(LookAheadTokenText.Replace("_", ""), true, out Parser.TSQL.FabricWarehouse.CopyIntoOptionType type)
            || type == Parser.TSQL.FabricWarehouse.CopyIntoOptionType.Invalid)
            return false;
        Advance();
        option.SetOptionType(type);
        if (!TryConsumeToken(TokenId.Equality)) return false;
        switch (type)
        {
            case Parser.TSQL.FabricWarehouse.CopyIntoOptionType.FirstRow:
            case Parser.TSQL.FabricWarehouse.CopyIntoOptionType.MaxErrors:
                if (GetLookAheadTokenKind() != TokenId.IntegerLiteral || !ParseNameLiteral(out NumericLiteral number)) return false;
                option.OptionValue = number;
                break;
            case Parser.TSQL.FabricWarehouse.CopyIntoOptionType.Credential:
                if (!TryConsumeToken(TokenId.OpenParen)) return false;
                int start = LookAheadToken.StartOffset;
                int depth = 0;
                while (HasLookAheadToken && (depth > 0 || GetLookAheadTokenKind() != TokenId.CloseParen))
                {
                    if (GetLookAheadTokenKind() == TokenId.OpenParen) depth++;
                    else if (GetLookAheadTokenKind() == TokenId.CloseParen) depth--;
                    Advance();
                }
                var inner = new TextRange(start, Token.EndOffset);
                option.OptionName = new QuotedStringLiteral(GetText(inner), inner);
                if (!TryConsumeToken(TokenId.CloseParen)) return false;
                break;
            default:
                if (GetLookAheadTokenKind() != TokenId.StringLiteral || !ParseStringLiteralOperand(out QuotedStringLiteral value)) return false;
                option.OptionName = value;
                break;
        }
        option.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// A SET statement, read by the shared SET grammar (ParseSetStatement) into the node this
    /// dialect's printer and binder read.
    /// </summary>
    private bool TryParseSetOnOffStatement(out WrappedNode3 node) => ParseSetStatement(new WrappedNode3(LookAheadToken.TextRange), out node);

    /// <summary>
    /// BEGIN has been consumed by the dispatch; the rest is [DISTRIBUTED] TRAN[SACTION] [name |
    /// @name] [WITH MARK ['description']]: the name in Option, WITH MARK as WithOverride and the
    /// description in Value, where AstConverter reads them for Omni BeginTran.
    /// </summary>
    private bool BeginTransactionStatement(out Statement statement)
    {
        var node = new BoolOptionStatement(Token.TextRange);
        statement = node;
        TryConsumeToken(TokenId.Distributed);
        if (!TryConsumeToken(TokenId.Tran) && !TryConsumeToken(TokenId.Transaction)) return false;
        if (GetLookAheadTokenKind() == TokenId.LocalVar)
        {
            Advance();
            node.Option = new SimpleName(TokenText, Token.TextRange);
        }
        else if (AheadIsIdentifier() && !AheadIsTokenSequence(TokenId.With))
        {
            if (!ParseIdentifier(out SimpleName name)) return false;
            node.Option = name;
        }
        if (AheadIsTokenSequence(TokenId.With, TokenId.Mark))
        {
            Advance();
            Advance();
            node.WithOverride = true;
            if (GetLookAheadTokenKind() == TokenId.StringLiteral)
            {
                if (!ParseStringLiteralOperand(out QuotedStringLiteral description)) return false;
                node.Value = description;
            }
        }
        node.EndOffset = Token.EndOffset;
        return true;
    }

    private bool ParseExecuteStatement(out ExecuteAsStatement node)
    {
        node = new ExecuteAsStatement(LookAheadToken.TextRange);
        Advance();
        if (TryConsumeToken(TokenId.OpenParen))
        {
            node.SetExecuteAsWhat(ExecuteAsWhat.Expression);
            var text = new FlaggedPairNode4(LookAheadToken.TextRange);
            if (!ParseOrExpression(out SqlExpression value)) return false;
            text.Left = value;
            node.Arguments.Add(text);
            if (!TryConsumeToken(TokenId.CloseParen)) return false;
        }
        else
        {
            if (!ParseMultiPartIdentifier(out FullyQualifiedNameNode procedure)) return false;
            node.Options = procedure;
            if (TermStartTokens[(int)LookAheadToken.Id] != 0 || GetLookAheadTokenKind() is TokenId.LocalVar or TokenId.Default || AheadIsIdentifier())
            {
                do
                {
                    if (!ParseSelectItem(out FlaggedPairNode4 argument)) return false;
                    node.Arguments.Add(argument);
                }
                while (TryConsumeToken(TokenId.Comma));
            }
        }

        node.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// BEGIN TRY statements END TRY BEGIN CATCH statements END CATCH (BEGIN consumed by the
    /// dispatch): the TRY statements in Body and the CATCH statements in Handler, as AstConverter
    /// reads them for Omni BeginTryCatch.
    /// </summary>
    private bool ParseTryCatchBlock(out BlockStatement block)
    {
        block = new BlockStatement(Token.TextRange);
        if (!TryConsumeToken(TokenId.Try)) return false;
        if (!ParseStatementList(out System.Collections.Generic.List<Statement> body)) return false;
        block.Body.AddRange(body);
        if (!TryConsumeToken(TokenId.End) || !TryConsumeToken(TokenId.Try)) return false;
        if (!TryConsumeToken(TokenId.Begin) || !TryConsumeToken(TokenId.Catch)) return false;
        if (!ParseStatementList(out System.Collections.Generic.List<Statement> handler)) return false;
        block.Handler.AddRange(handler);
        if (!TryConsumeToken(TokenId.End) || !TryConsumeToken(TokenId.Catch)) return false;
        block.EndOffset = Token.EndOffset;
        return true;
    }
}
