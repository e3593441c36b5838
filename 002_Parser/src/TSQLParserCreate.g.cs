using System.Collections.Generic;
using Parser.Base;
using Parser.TSQL.Base;
using Parser.TSQL.Base.Ast;

internal sealed partial class AlterStatementParser2 : TSqlSemanticLookahead
{
    private bool ParseExternalDataSourceOption(out ConditionListNode a)
    {
        a = new ConditionListNode(LookAheadToken.TextRange);

        var lookAheadTokenId = GetLookAheadTokenKind();

        switch (lookAheadTokenId)
        {
            case TokenId.Location:
                Advance();
                if (!TryConsumeToken(TokenId.Equality)) return false;
                QuotedStringLiteral i;
                if (!ParseStringLiteralOperand(out i)) return false;
                a.LeadingItem = i;
                break;
            case TokenId.Connection_Options:
                Advance();
                if (!TryConsumeToken(TokenId.Equality)) return false;
                QuotedStringLiteral n;
                if (!ParseStringLiteralOperand(out n)) return false;
                a.Conditions.Add(n);
                while (GetLookAheadTokenKind() == TokenId.Comma)
                {
                    Advance();
                    QuotedStringLiteral s;
                    if (!ParseStringLiteralOperand(out s)) return false;
                    a.Conditions.Add(s);
                }
                break;
            case TokenId.Credential:
                Advance();
                if (!TryConsumeToken(TokenId.Equality)) return false;
                SimpleName x;
                if (!ParseIdentifier(out x)) return false;
                a.Target = x;
                break;
            case TokenId.Pushdown:
                Advance();
                if (!TryConsumeToken(TokenId.Equality)) return false;
                OnOffOptionNode y;
                if (!ParseOnOffOption(out y)) return false;
                a.Body = y;
                break;
            case TokenId.Type:
                Advance();
                if (!TryConsumeToken(TokenId.Equality)) return false;
                SimpleName @as;
                if (!ParseIdentifier(out @as)) return false;
                a.Tail = @as;
                break;
            default:
                return false;
        }
        a.EndOffset = Token.EndOffset;
        return true;
    }

    private bool ParseExternalFileFormatOption(out ItemWithOptionsNode a)
    {
        a = new ItemWithOptionsNode(LookAheadToken.TextRange);

        var lookAheadTokenId = GetLookAheadTokenKind();

        switch (lookAheadTokenId)
        {
            case TokenId.Format_Options:
                Advance();
                if (!TryConsumeToken(TokenId.OpenParen)) return false;
                ColumnDefinitionNode6 b;
                if (!ParseFileFormatOption(out b)) return false;
                a.Items.Add(b);
                while (GetLookAheadTokenKind() == TokenId.Comma)
                {
                    Advance();
                    ColumnDefinitionNode6 c;
                    if (!ParseFileFormatOption(out c)) return false;
                    a.Items.Add(c);
                }
                if (!TryConsumeToken(TokenId.CloseParen)) return false;
                break;
            case TokenId.Data_Compression:
                Advance();
                if (!TryConsumeToken(TokenId.Equality)) return false;
                QuotedStringLiteral s;
                if (!ParseStringLiteralOperand(out s)) return false;
                a.Expression = s;
                break;
            case TokenId.Format_Type:
                Advance();
                if (!TryConsumeToken(TokenId.Equality)) return false;
                SimpleName d;
                if (!ParseIdentifier(out d)) return false;
                a.Header = d;
                break;
            default:
                return false;
        }
        a.EndOffset = Token.EndOffset;
        return true;
    }

    private bool ParseCreateExternalLanguage(out CreateExternalLanguageStatement a)
    {
        a = new CreateExternalLanguageStatement(LookAheadToken.TextRange);

        Advance();

        SimpleName b;
        if (!ParseIdentifier(out b)) return false;
        a.First = b;

        if (GetLookAheadTokenKind() == TokenId.Authorization)
        {
            Advance();
            SimpleName n;
            if (!ParseIdentifier(out n)) return false;
            a.Second = n;
        }

        if (!TryConsumeToken(TokenId.From)) return false;

        ItemListNode8 s;
        if (!ParseFileOptionList(out s)) return false;
        a.Items.Add(s);
        while (GetLookAheadTokenKind() == TokenId.Comma)
        {
            Advance();
            ItemListNode8 x;
            if (!ParseFileOptionList(out x)) return false;
            a.Items.Add(x);
        }

        a.EndOffset = Token.EndOffset;
        return true;
    }

    private bool ParseCreateResourcePool(out ListStatementNode2 a)
    {
        a = new ListStatementNode2(LookAheadToken.TextRange);

        Advance();

        if (!TryConsumeToken(TokenId.Pool)) return false;

        if (AheadIsIdentifier())
        {
            SimpleName i;
            if (!ParseIdentifier(out i)) return false;
            a.Target = i;
        }
        else if (GetLookAheadTokenKind() == TokenId.Default)
        {
            if (!TryConsumeToken(TokenId.Default)) return false;
        }
        else
        {
            return false;
        }

        if (GetLookAheadTokenKind() == TokenId.With)
        {
            Advance();
            if (!TryConsumeToken(TokenId.OpenParen)) return false;
            ResourcePoolItemNode2 b;
            if (!ParseResourcePoolParameter(out b)) return false;
            a.Items.Add(b);
            while (GetLookAheadTokenKind() == TokenId.Comma)
            {
                Advance();
                ResourcePoolItemNode2 n;
                if (!ParseResourcePoolParameter(out n)) return false;
                a.Items.Add(n);
            }
            if (!TryConsumeToken(TokenId.CloseParen)) return false;
        }

        a.EndOffset = Token.EndOffset;
        return true;
    }

    private bool ParseCreateExternalTable(out CreateExternalTableStatement a)
    {
        a = new CreateExternalTableStatement(LookAheadToken.TextRange);

        Advance();

        a.SetCreateType(CreateExternalTableType.Standard);

        FullyQualifiedNameNode b;
        if (!ParseMultiPartIdentifier(out b)) return false;
        a.TableName = b;

        if (!TryConsumeToken(TokenId.OpenParen)) return false;

        ColumnDefinitionNode7 c;
        if (!ParseColumnDefinition(out c)) return false;
        a.Columns.Add(c);
        while (GetLookAheadTokenKind() == TokenId.Comma)
        {
            Advance();
            ColumnDefinitionNode7 s;
            if (!ParseColumnDefinition(out s)) return false;
            a.Columns.Add(s);
        }

        if (!TryConsumeToken(TokenId.CloseParen)) return false;

        ItemListNode10 i;
        if (!ParseExternalTableOptions(out i)) return false;
        a.Options = i;

        if (GetLookAheadTokenKind() == TokenId.As)
        {
            Advance();
            SelectStatement x;
            if (!ParseQueryStatement(out x)) return false;
            a.TableOptions = x;
            a.SetCreateType(CreateExternalTableType.Select);
        }

        a.EndOffset = Token.EndOffset;
        return true;
    }

    private bool ParseCreateFromSource(out ConditionalStatement5 a)
    {
        a = new ConditionalStatement5(LookAheadToken.TextRange);

        Advance();

        SimpleName b;
        if (!ParseIdentifier(out b)) return false;
        a.First = b;

        if (GetLookAheadTokenKind() == TokenId.From)
        {
            Advance();
            if (GetLookAheadTokenKind() == TokenId.System)
            {
                Advance();
                if (!TryConsumeToken(TokenId.SecurityIdentifier)) return false;
            }
            else if (ObjectNameStartTokens[(int)LookAheadToken.Id] != 0 || AheadIsIdentifier())
            {
                FullyQualifiedNameNode i;
                if (!ParseMultiPartIdentifier(out i)) return false;
                a.Second = i;
            }
            else
            {
                return false;
            }
        }

        if (GetLookAheadTokenKind() == TokenId.Authorization)
        {
            Advance();
            SimpleName n;
            if (!ParseIdentifier(out n)) return false;
            a.Third = n;
        }

        a.EndOffset = Token.EndOffset;
        return true;
    }

    private bool ParseNameWithFallback(out BodyPairNode a)
    {
        a = new BodyPairNode(LookAheadToken.TextRange);

        SimpleName b;
        if (!ParseIdentifier(out b)) return false;
        a.Body = b;

        if (GetLookAheadTokenKind() == TokenId.OpenParen)
        {
            Advance();
            SimpleName i;
            if (!ParseIdentifier(out i)) return false;
            a.Fallback = i;
            if (!TryConsumeToken(TokenId.CloseParen)) return false;
        }

        a.EndOffset = Token.EndOffset;
        return true;
    }

    private bool ParseCreateLogin(out CreateStatementNode a)
    {
        var currentToken = LookAheadToken;
        a = new CreateStatementNode(currentToken.TextRange);

        Advance();

        SimpleName i;
        if (!ParseIdentifier(out i)) return false;
        a.Name = i;

        var lookAheadTokenId = GetLookAheadTokenKind();

        switch (lookAheadTokenId)
        {
            case TokenId.From:
                Advance();
                PairedBodyNode s;
                if (!ParseLoginSource(out s)) return false;
                a.Body = s;
                break;
            case TokenId.With:
                Advance();

                CreateLoginNode n;
                if (!ParseLoginOption(out n)) return false;
                a.Arguments.Add(n);
                while (GetLookAheadTokenKind() == TokenId.Comma)
                {
                    Advance();
                    CreateLoginNode x;
                    if (!ParseLoginOption(out x)) return false;
                    a.Arguments.Add(x);
                }
                break;
            default:
                return false;
        }

        currentToken = Token;
        a.EndOffset = currentToken.EndOffset;
        return true;
    }

    private bool ParseLoginOption(out CreateLoginNode a)
    {
        a = new CreateLoginNode(LookAheadToken.TextRange);

        var lookAheadTokenId = GetLookAheadTokenKind();

        switch (lookAheadTokenId)
        {
            case TokenId.Password:
                Advance();

                a.SetLoginType(CreateLoginType.Password);
                if (!TryConsumeToken(TokenId.Equality)) return false;
                switch (GetLookAheadTokenKind())
                {
                    case TokenId.HexIntegerLiteral:
                        NamedNode3 i;
                        if (!ParseLiteral(out i)) return false;
                        a.ValueExpression = i;
                        if (!TryConsumeToken(TokenId.Hashed)) return false;
                        break;
                    case TokenId.StringLiteral:
                        QuotedStringLiteral s;
                        if (!ParseStringLiteralOperand(out s)) return false;
                        a.SourceNode = s;
                        break;
                    default:
                        return false;
                }
                if (GetLookAheadTokenKind() == TokenId.Must_Change)
                {
                    Advance();
                    a.SetIsEnabled(true);
                }
                break;
            case TokenId.Sid:
                Advance();
                a.SetLoginType(CreateLoginType.Sid);
                if (!TryConsumeToken(TokenId.Equality)) return false;
                SqlExpression n;
                if (!ParseOrExpression(out n)) return false;
                a.TertiaryOption = n;
                break;
            case TokenId.Default_Database:
                Advance();
                a.SetLoginType(CreateLoginType.DefaultDatabase);
                if (!TryConsumeToken(TokenId.Equality)) return false;
                SqlExpression x;
                if (!ParseOrExpression(out x)) return false;
                a.PrimaryOption = x;
                break;
            case TokenId.Default_Language:
                Advance();
                a.SetLoginType(CreateLoginType.DefaultLanguage);
                if (!TryConsumeToken(TokenId.Equality)) return false;
                SqlExpression y;
                if (!ParseOrExpression(out y)) return false;
                a.SecondaryOption = y;
                break;
            case TokenId.Check_Expiration:
                Advance();
                a.SetLoginType(CreateLoginType.CheckExpiration);
                if (!TryConsumeToken(TokenId.Equality)) return false;
                OnOffOptionNode @as;
                if (!ParseOnOffOption(out @as)) return false;
                a.FirstSpec = @as;
                break;
            case TokenId.Check_Policy:
                Advance();
                a.SetLoginType(CreateLoginType.CheckPolicy);
                if (!TryConsumeToken(TokenId.Equality)) return false;
                OnOffOptionNode by;
                if (!ParseOnOffOption(out by)) return false;
                a.SecondSpec = by;
                break;
            case TokenId.Credential:
                Advance();
                a.SetLoginType(CreateLoginType.Credential);
                if (!TryConsumeToken(TokenId.Equality)) return false;
                SimpleName bz;
                if (!ParseIdentifier(out bz)) return false;
                a.NameExpression = bz;
                break;
            default:
                return false;
        }

        a.EndOffset = Token.EndOffset;
        return true;
    }

    private bool ParseLoginSource(out PairedBodyNode a)
    {
        var currentToken = LookAheadToken;
        a = new PairedBodyNode(currentToken.TextRange);

        var lookAheadTokenId = GetLookAheadTokenKind();

        switch (lookAheadTokenId)
        {
            case TokenId.Certificate:
                Advance();
                SimpleName i;
                if (!ParseIdentifier(out i)) return false;
                a.ElseBody = i;
                break;
            case TokenId.Asymmetric:
                Advance();
                if (!TryConsumeToken(TokenId.Key)) return false;
                SimpleName n;
                if (!ParseIdentifier(out n)) return false;
                a.ThenBody = n;
                break;
            case TokenId.Windows:
                Advance();
                if (GetLookAheadTokenKind() == TokenId.With)
                {
                    Advance();
                    WindowsLoginOptionNode s;
                    if (!ParseWindowsLoginOption(out s)) return false;
                    a.Clauses.Add(s);
                    while (GetLookAheadTokenKind() == TokenId.Comma)
                    {
                        Advance();
                        WindowsLoginOptionNode x;
                        if (!ParseWindowsLoginOption(out x)) return false;
                        a.Clauses.Add(x);
                    }
                }
                break;
            default:
                return false;
        }

        currentToken = Token;
        a.EndOffset = currentToken.EndOffset;
        return true;
    }

    private bool ParseWindowsLoginOption(out WindowsLoginOptionNode a)
    {
        a = new WindowsLoginOptionNode(LookAheadToken.TextRange);

        var lookAheadTokenId = GetLookAheadTokenKind();

        switch (lookAheadTokenId)
        {
            case TokenId.Default_Database:
                Advance();
                a.SetOptionType(CreateLoginWindowsOptionType.DefaultDatabase);
                if (!TryConsumeToken(TokenId.Equality)) return false;
                SimpleName i;
                if (!ParseIdentifier(out i)) return false;
                a.PrimaryOption = i;
                break;
            case TokenId.Default_Language:
                Advance();
                a.SetOptionType(CreateLoginWindowsOptionType.DefaultLanguage);
                if (!TryConsumeToken(TokenId.Equality)) return false;
                SimpleName n;
                if (!ParseIdentifier(out n)) return false;
                a.SecondaryOption = n;
                break;
            default:
                return false;
        }

        a.EndOffset = Token.EndOffset;
        return true;
    }

    private bool ParseCreateMaterializedView(out CreateViewStatement2 a)
    {
        a = new CreateViewStatement2(LookAheadToken.TextRange);

        Advance();

        if (!TryConsumeToken(TokenId.View)) return false;

        FullyQualifiedNameNode b;
        if (!ParseMultiPartIdentifier(out b)) return false;
        a.Name = b;

        DistributionNode c;
        if (!ParseDistributionOption(out c)) return false;
        a.Options = c;

        if (!TryConsumeToken(TokenId.As)) return false;

        SelectStatement i;
        if (!ParseQueryStatement(out i)) return false;
        a.Body = i;

        a.EndOffset = Token.EndOffset;
        return true;
    }

    private bool ParseCreateProcedure(out CreateProcedureStatement a)
    {
        var currentToken = LookAheadToken;
        a = new CreateProcedureStatement(currentToken.TextRange);

        currentToken = LookAheadToken;
        if (ProcedureKeywordTokens[(int)currentToken.Id] != 0)
        {
            Advance();
        }
        else
        {
            return false;
        }

        FullyQualifiedNameNode i;
        if (!ParseMultiPartIdentifier(out i)) return false;
        a.ProcedureName = i;

        if (GetLookAheadTokenKind() == TokenId.Semicolon)
        {
            Advance();
            NumericLiteral s;
            if (!ParseNameLiteral(out s)) return false;
            a.Parameters = s;
        }

        var lookAheadTokenId = GetLookAheadTokenKind();

        switch (lookAheadTokenId)
        {
            case TokenId.LocalVar:
            {
                OptionFlagsNode b;
                if (!ParseProcedureParameter(out b)) return false;
                a.ProcedureParameters.Add(b);
                while (GetLookAheadTokenKind() == TokenId.Comma)
                {
                    Advance();
                    OptionFlagsNode n;
                    if (!ParseProcedureParameter(out n)) return false;
                    a.ProcedureParameters.Add(n);
                }
                break;
            }
            case TokenId.OpenParen:
            {
                Advance();
                OptionFlagsNode c;
                if (!ParseProcedureParameter(out c)) return false;
                a.ProcedureParameters.Add(c);
                while (GetLookAheadTokenKind() == TokenId.Comma)
                {
                    Advance();
                    OptionFlagsNode s;
                    if (!ParseProcedureParameter(out s)) return false;
                    a.ProcedureParameters.Add(s);
                }
                if (!TryConsumeToken(TokenId.CloseParen)) return false;
                break;
            }
            default:
                break;
        }

        if (GetLookAheadTokenKind() == TokenId.With)
        {
            OptionListNode2 o;
            if (!ParseProcedureOptions(out o)) return false;
            a.Options = o;
        }

        if (GetLookAheadTokenKind() == TokenId.For)
        {
            Advance();
            if (!TryConsumeToken(TokenId.Replication)) return false;
            a.SetIsNativelyCompiled(true);
        }

        if (!TryConsumeToken(TokenId.As)) return false;

        currentToken = LookAheadToken;
        if (StatementStartTokens[(int)currentToken.Id] != 0 || AheadIsTokenSequence(TokenId.Begin, TokenId.Atomic) || AheadIsTokenSequence(TokenId.Begin) && !AheadSecondIsAnyOf(new[] { TokenId.Tran, TokenId.Transaction }) || AheadIsTokenSequence(TokenId.File) && HasNoTrailingStatement())
        {
            if (AheadIsTokenSequence(TokenId.Begin, TokenId.Atomic))
            {
                StatementAndBlockNode s;
                if (!ParseAtomicBlock(out s)) return false;
                a.Statements.Add(s);
            }
            else if (AheadIsTokenSequence(TokenId.Begin) && !AheadSecondIsAnyOf(new[] { TokenId.Tran, TokenId.Transaction }))
            {
                StatementBlock3 n;
                if (!ParseBlockStatement(out n)) return false;
                a.Statements.Add(n);
            }
            else
            {
                currentToken = LookAheadToken;
                if (StatementListStartSet[(int)currentToken.Id] != 0 || AheadIsTokenSequence(TokenId.File) && HasNoTrailingStatement())
                {
                    List<Statement> x;
                    if (!ParseStatementList(out x)) return false;
                    a.Statements.AddRange(x);
                }
                else if (GetLookAheadTokenKind() == TokenId.External)
                {
                    Advance();
                    if (!TryConsumeToken(TokenId.Name)) return false;
                    SimpleName x;
                    if (!ParseIdentifier(out x)) return false;
                    a.WithClause = x;
                    if (!TryConsumeToken(TokenId.Dot)) return false;
                    SimpleName @as;
                    if (!ParseIdentifier(out @as)) return false;
                    a.ReplicationClause = @as;
                    if (!TryConsumeToken(TokenId.Dot)) return false;
                    SimpleName by;
                    if (!ParseIdentifier(out by)) return false;
                    a.ExecuteClause = by;
                }
                else
                {
                    return false;
                }
            }
        }

        currentToken = Token;
        a.EndOffset = currentToken.EndOffset;
        return true;
    }

    private bool ParseResourcePoolAffinity(out AlterResourcePoolAffinityStatement a)
    {
        a = new AlterResourcePoolAffinityStatement(LookAheadToken.TextRange);

        Advance();

        if (!TryConsumeToken(TokenId.Pool)) return false;

        SimpleName b;
        if (!ParseIdentifier(out b)) return false;
        a.Scheduler = b;

        if (GetLookAheadTokenKind() == TokenId.With)
        {
            Advance();
            if (!TryConsumeToken(TokenId.OpenParen)) return false;
            ResourcePoolDefinition i;
            if (!ParseResourcePoolDefinition(out i)) return false;
            a.Entries.Add(i);
            while (GetLookAheadTokenKind() == TokenId.Comma)
            {
                Advance();
                ResourcePoolDefinition n;
                if (!ParseResourcePoolDefinition(out n)) return false;
                a.Entries.Add(n);
            }
            if (!TryConsumeToken(TokenId.CloseParen)) return false;
        }

        a.EndOffset = Token.EndOffset;
        return true;
    }

    private bool ParseCreateWithAuthorization(out TwoBranchStatement a)
    {
        a = new TwoBranchStatement(LookAheadToken.TextRange);

        Advance();

        SimpleName b;
        if (!ParseIdentifier(out b)) return false;
        a.ThenStatement = b;

        if (GetLookAheadTokenKind() == TokenId.Authorization)
        {
            Advance();
            SimpleName i;
            if (!ParseIdentifier(out i)) return false;
            a.ElseStatement = i;
        }

        a.EndOffset = Token.EndOffset;
        return true;
    }

    private bool ParseCreateNameAsExpression(out AssignmentNode7 a)
    {
        a = new AssignmentNode7(LookAheadToken.TextRange);

        Advance();

        FullyQualifiedNameNode b;
        if (!ParseMultiPartIdentifier(out b)) return false;
        a.Name = b;

        if (!TryConsumeToken(TokenId.As)) return false;

        SqlExpression i;
        if (!ParseOrExpression(out i)) return false;
        a.Argument = i;

        a.EndOffset = Token.EndOffset;
        return true;
    }

    private bool ParseCreateSchema(out PairStatement a)
    {
        a = new PairStatement(LookAheadToken.TextRange);

        Advance();

        if (AheadIsIdentifier())
        {
            SimpleName i;
            if (!ParseIdentifier(out i)) return false;
            a.Left = i;
            if (GetLookAheadTokenKind() == TokenId.Authorization)
            {
                Advance();
                SimpleName s;
                if (!ParseIdentifier(out s)) return false;
                a.Right = s;
            }
        }
        else if (GetLookAheadTokenKind() == TokenId.Authorization)
        {
            Advance();
            SimpleName n;
            if (!ParseIdentifier(out n)) return false;
            a.Right = n;
        }
        else
        {
            return false;
        }

        a.EndOffset = Token.EndOffset;
        return true;
    }

    private bool ParseCreateSequence(out CreateSequenceStatement2 a)
    {
        a = new CreateSequenceStatement2(LookAheadToken.TextRange);

        Advance();

        FullyQualifiedNameNode b;
        if (!ParseMultiPartIdentifier(out b)) return false;
        a.SequenceName = b;

        if (GetLookAheadTokenKind() == TokenId.As)
        {
            Advance();
            DataTypeReference i;
            if (!ParseDataType(out i)) return false;
            a.Options = i;
        }

        while (SequenceOptionStartTokens[(int)LookAheadToken.Id] != 0)
        {
            SequenceOptions s;
            if (!ParseSequenceOption(out s)) return false;
            a.OptionList.Add(s);
        }

        a.EndOffset = Token.EndOffset;
        return true;
    }

    private bool ParseCreateServerAudit(out CreateServerAuditStatement a)
    {
        a = new CreateServerAuditStatement(LookAheadToken.TextRange);

        SimpleName b;
        if (!ParseIdentifier(out b)) return false;
        a.Name = b;

        if (!TryConsumeToken(TokenId.To)) return false;

        var lookAheadTokenId = GetLookAheadTokenKind();

        switch (lookAheadTokenId)
        {
            case TokenId.File:
            {
                Advance();
                a.SetAuditType(CreateServerAuditType.ToFile);
                if (!TryConsumeToken(TokenId.OpenParen)) return false;
                AlterServerAuditFileOption i;
                if (!ParseAuditFileOption(out i)) return false;
                a.Filters.Add(i);
                while (GetLookAheadTokenKind() == TokenId.Comma)
                {
                    Advance();
                    AlterServerAuditFileOption s;
                    if (!ParseAuditFileOption(out s)) return false;
                    a.Filters.Add(s);
                }
                if (!TryConsumeToken(TokenId.CloseParen)) return false;
                break;
            }
            case TokenId.Application_Log:
                Advance();
                a.SetAuditType(CreateServerAuditType.ToApplicationLog);
                break;
            case TokenId.Security_Log:
                Advance();
                a.SetAuditType(CreateServerAuditType.ToSecurityLog);
                break;
            case TokenId.Url:
                Advance();
                a.SetAuditType(CreateServerAuditType.ToUrl);
                break;
            case TokenId.External_Monitor:
                Advance();
                a.SetAuditType(CreateServerAuditType.ExternalMonitor);
                break;
            default:
                return false;
        }

        if (GetLookAheadTokenKind() == TokenId.With)
        {
            Advance();
            if (!TryConsumeToken(TokenId.OpenParen)) return false;
            AuditOptionClause x;
            if (!ParseAuditOption(out x)) return false;
            a.Options.Add(x);
            while (GetLookAheadTokenKind() == TokenId.Comma)
            {
                Advance();
                AuditOptionClause y;
                if (!ParseAuditOption(out y)) return false;
                a.Options.Add(y);
            }
            if (!TryConsumeToken(TokenId.CloseParen)) return false;
        }

        if (GetLookAheadTokenKind() == TokenId.Where)
        {
            Advance();
            SqlExpression @as;
            if (!ParseOrExpression(out @as)) return false;
            a.Target = @as;
        }

        a.EndOffset = Token.EndOffset;
        return true;
    }

    private bool ParseParenthesizedName(out SingleChildNode3 a)
    {
        a = new SingleChildNode3(LookAheadToken.TextRange);

        Advance();

        if (!TryConsumeToken(TokenId.OpenParen)) return false;

        SimpleName b;
        if (!ParseIdentifier(out b)) return false;
        a.Operand = b;

        if (!TryConsumeToken(TokenId.CloseParen)) return false;

        a.EndOffset = Token.EndOffset;
        return true;
    }

    private bool ParseCreateWithOwner(out PairedExpressionNode a)
    {
        a = new PairedExpressionNode(LookAheadToken.TextRange);

        Advance();

        SimpleName b;
        if (!ParseIdentifier(out b)) return false;
        a.LeftExpression = b;

        if (GetLookAheadTokenKind() == TokenId.Authorization)
        {
            Advance();
            SimpleName i;
            if (!ParseIdentifier(out i)) return false;
            a.RightExpression = i;
        }

        a.EndOffset = Token.EndOffset;
        return true;
    }

    private bool ParseCreateStatistics(out TableDefinitionStatement2 a)
    {
        a = new TableDefinitionStatement2(LookAheadToken.TextRange);

        Advance();

        if (AheadIsIdentifier())
        {
            SimpleName n;
            if (!ParseIdentifier(out n)) return false;
            a.TableName = n;
        }
        else if (GetLookAheadTokenKind() == TokenId.TempVar)
        {
            SimpleName c;
            if (!ParseTempVariableName(out c)) return false;
            a.TableName = c;
        }
        else
        {
            return false;
        }

        if (!TryConsumeToken(TokenId.On)) return false;

        FullyQualifiedNameNode d;
        if (!ParseMultiPartIdentifier(out d)) return false;
        a.TableOptions = d;

        if (!TryConsumeToken(TokenId.OpenParen)) return false;

        SimpleName f;
        if (!ParseIdentifier(out f)) return false;
        a.Columns.Add(f);
        while (GetLookAheadTokenKind() == TokenId.Comma)
        {
            Advance();
            SimpleName s;
            if (!ParseIdentifier(out s)) return false;
            a.Columns.Add(s);
        }

        if (!TryConsumeToken(TokenId.CloseParen)) return false;

        if (GetLookAheadTokenKind() == TokenId.Where)
        {
            WhereClause2 x;
            if (!ParseWhereClause(out x)) return false;
            a.TableComment = x;
        }

        if (GetLookAheadTokenKind() == TokenId.With)
        {
            Advance();
            StatisticsNode @as;
            if (!ParseStatisticsOption(out @as)) return false;
            a.Indexes.Add(@as);
            while (StatisticsOptionStartSet[(int)LookAheadToken.Id] != 0)
            {
                if (GetLookAheadTokenKind() == TokenId.Comma)
                {
                    Advance();
                }

                StatisticsNode by;
                if (!ParseStatisticsOption(out by)) return false;
                a.Indexes.Add(by);
            }
        }

        a.EndOffset = Token.EndOffset;
        return true;
    }

    private bool ParseCreateSymmetricKey(out CaseStatement a)
    {
        a = new CaseStatement(LookAheadToken.TextRange);

        Advance();

        if (!TryConsumeToken(TokenId.Key)) return false;

        if (AheadIsIdentifier())
        {
            SimpleName b;
            if (!ParseIdentifier(out b)) return false;
            a.Subject = b;
        }
        else if (GetLookAheadTokenKind() == TokenId.TempVar)
        {
            SimpleName n;
            if (!ParseTempVariableName(out n)) return false;
            a.Subject = n;
        }
        else
        {
            return false;
        }

        if (GetLookAheadTokenKind() == TokenId.Authorization)
        {
            Advance();
            SimpleName c;
            if (!ParseIdentifier(out c)) return false;
            a.ElseResult = c;
        }

        if (GetLookAheadTokenKind() == TokenId.From)
        {
            Advance();
            if (!TryConsumeToken(TokenId.Provider)) return false;
            SimpleName s;
            if (!ParseIdentifier(out s)) return false;
            a.Tail = s;
        }

        if (!TryConsumeToken(TokenId.With)) return false;

        {
            if (SymmetricKeyOptionStartSet[(int)LookAheadToken.Id] != 0)
            {
                SymmetricKeyStatement x;
                if (!ParseSymmetricKeyOption(out x)) return false;
                a.WhenClauses.Add(x);
                while (GetLookAheadTokenKind() == TokenId.Comma)
                {
                    Advance();
                    SymmetricKeyStatement @as;
                    if (!ParseSymmetricKeyOption(out @as)) return false;
                    a.WhenClauses.Add(@as);
                }
                if (GetLookAheadTokenKind() == TokenId.Encryption)
                {
                    Advance();
                    if (!TryConsumeToken(TokenId.By)) return false;
                    EncryptionMechanismNode by;
                    if (!ParseEncryptionClause(out by)) return false;
                    a.Branches.Add(by);
                    while (GetLookAheadTokenKind() == TokenId.Comma)
                    {
                        Advance();
                        EncryptionMechanismNode @do;
                        if (!ParseEncryptionClause(out @do)) return false;
                        a.Branches.Add(@do);
                    }
                }
            }

            a.EndOffset = Token.EndOffset;
            return true;
        }
    }
}
