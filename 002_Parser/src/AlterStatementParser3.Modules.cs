/*
 * CREATE TRIGGER and CREATE TYPE of the Sybase parser (the dispatch has read CREATE [OR ALTER];
 * TRIGGER / TYPE is at the lookahead), ported from the SQL Server parser's readers
 * (AlterStatementParser.Modules.cs, AlterStatementParser.CreateTable.cs) and adapted to this
 * class's own name, trigger-option, trigger-event, data-type, table-item and statement-list
 * parsers. The parts go into the slots the base printer, the Sybase printer, the Omni converter
 * and the Sybase binder read.
 */
using Parser.TSQL.Base;
using Parser.TSQL.Base.Ast;

internal sealed partial class AlterStatementParser3
{
    /// <summary>
    /// TRIGGER name ON { table | DATABASE | ALL SERVER } [WITH option, ...] { FOR | AFTER |
    /// INSTEAD OF } event [, event ...] [WITH APPEND] [NOT FOR REPLICATION] AS body. The target
    /// goes to Owner, the events to Attributes, WITH APPEND to IsInsteadOf and NOT FOR REPLICATION
    /// to IsAfter; a body that is one BEGIN ... END block is kept as its statements.
    /// </summary>
    private bool ParseCreateTriggerDefinition(out CreateTriggerStatement node)
    {
        node = new CreateTriggerStatement(LookAheadToken.TextRange);
        if (!TryConsumeToken(TokenId.Trigger) || !ParseMultipartName(out FullyQualifiedNameNode name)) return false;
        node.Name = name;
        if (!TryConsumeToken(TokenId.On)) return false;
        if (TryConsumeToken(TokenId.Database))
            node.SetTriggerOnType(TriggerOnType.Database);
        else if (TryConsumeTokenSequence(TokenId.All, TokenId.Server))
            node.SetTriggerOnType(TriggerOnType.AllServer);
        else if (ParseMultipartName(out FullyQualifiedNameNode target))
        {
            node.Owner = target;
            node.SetTriggerOnType(TriggerOnType.Object);
        }
        else
            return false;

        if (TryConsumeToken(TokenId.With))
        {
            do
            {
                if (!ParseTriggerOptions(out TriggerOptions option)) return false;
                node.Options.Add(option);
            }
            while (TryConsumeToken(TokenId.Comma));
        }

        if (TryConsumeToken(TokenId.For)) node.SetTriggerType(TriggerType.For);
        else if (TryConsumeToken(TokenId.After)) node.SetTriggerType(TriggerType.After);
        else if (TryConsumeTokenSequence(TokenId.Instead, TokenId.Of)) node.SetTriggerType(TriggerType.InsteadOf);
        else return false;

        do
        {
            if (!TryParseTriggerEvent(out TriggerEvent2 triggerEvent)) return false;
            node.Attributes.Add(triggerEvent);
        }
        while (TryConsumeToken(TokenId.Comma));

        if (TryConsumeTokenSequence(TokenId.With, TokenId.Append)) node.SetIsInsteadOf(true);
        if (TryConsumeTokenSequence(TokenId.Not, TokenId.For))
        {
            if (!TryConsumeToken(TokenId.Replication)) return false;
            node.SetIsAfter(true);
        }
        if (!TryConsumeToken(TokenId.As)) return false;

        if (AheadIsTokenSequence(TokenId.Begin) && !AheadSecondIsAnyOf([TokenId.Tran, TokenId.Transaction]))
        {
            if (!ParseBeginEndBlock(out StatementBlock3 block)) return false;
            TryConsumeToken(TokenId.Semicolon);
            if (IsAtEnd || GetLookAheadTokenKind() == TokenId.Go)
            {
                node.BodyStatements.AddRange(block.Statements);
                node.EndOffset = Token.EndOffset;
                return true;
            }
            node.BodyStatements.Add(block);
        }
        if (!ParseStmtBlock(out var statements)) return false;
        node.BodyStatements.AddRange(statements);
        node.EndOffset = Token.EndOffset;
        return node.BodyStatements.Count > 0;
    }

    /// <summary>
    /// TYPE name FROM base_type [NULL | NOT NULL] (the base type in Definition, NOT NULL as a true
    /// nullability flag), or TYPE name AS TABLE ( table items ) (the items in Attributes).
    /// </summary>
    private bool ParseCreateType(out AlterColumnStatement node)
    {
        node = new AlterColumnStatement(LookAheadToken.TextRange);
        if (!TryConsumeToken(TokenId.Type) || !ParseMultipartName(out FullyQualifiedNameNode name)) return false;
        node.NameNode = name;
        if (TryConsumeToken(TokenId.From))
        {
            node.SetTypeKind(TypeType.BaseTypeDerivation);
            if (!TryParseDataType(out DataTypeSpec baseType)) return false;
            node.Definition = baseType;
            if (TryConsumeToken(TokenId.Null))
                node.SetNullable(false);
            else if (TryConsumeTokenSequence(TokenId.Not, TokenId.Null))
                node.SetNullable(true);
        }
        else if (TryConsumeTokenSequence(TokenId.As, TokenId.Table))
        {
            node.SetTypeKind(TypeType.Table);
            if (!TryConsumeToken(TokenId.OpenParen)) return false;
            do
            {
                if (!ParseTableElement(out TableColumnDefinition item)) return false;
                node.Attributes.Add(item);
            }
            while (TryConsumeToken(TokenId.Comma));
            if (!TryConsumeToken(TokenId.CloseParen)) return false;
        }
        else
            return false;
        node.EndOffset = Token.EndOffset;
        return true;
    }
}
