/*
 * CREATE / ALTER FUNCTION, CREATE TRIGGER and CREATE TYPE of the Sybase parser (the dispatch has
 * read CREATE [OR ALTER] or ALTER; FUNCTION / TRIGGER / TYPE is at the lookahead), ported from the
 * SQL Server parser's readers (AlterStatementParser.Modules.cs, AlterStatementParser.CreateTable.cs)
 * and adapted to this class's own name, parameter, data-type, EXECUTE AS, trigger-option,
 * trigger-event, table-item and statement-list parsers. The parts go into the slots the base
 * printer, the Sybase printer, the Omni converter and the Sybase binder read. The function readers
 * hide the base's text readers of the same names.
 */
using System.Collections.Generic;
using Parser.TSQL.Base;
using Parser.TSQL.Base.Ast;

internal sealed partial class AlterStatementParser3
{
    /// <summary>The parts of a CREATE or ALTER FUNCTION, read from FUNCTION on.</summary>
    private sealed class FunctionParts
    {
        internal FullyQualifiedNameNode Name;
        internal readonly List<OptionFlagsNode> Parameters = new();
        internal SimpleName TableVariable;
        internal DataTypeReference ReturnType;
        internal readonly List<FunctionOptionsNode> Options = new();
        internal FunctionType BodyType;
        internal StatementBlock3 Block;
        internal StatementAndBlockNode AtomicBlock;
        internal SelectStatement Query;
        internal SimpleName ExternalAssembly, ExternalClass, ExternalMethod;
    }

    /// <summary>
    /// FUNCTION name [ ( [ @parameter type [= default], ... ] ) ] RETURNS { type | TABLE | @variable
    /// TABLE ( columns ) } [ WITH option, ... ] [ AS ] { BEGIN ... END | BEGIN ATOMIC ... END |
    /// RETURN [ ( ] select [ ) ] (RETURNS TABLE) | EXTERNAL NAME a.b.c | statements }.
    /// </summary>
    private bool ReadFunction(out FunctionParts parts)
    {
        parts = new FunctionParts();
        if (!TryConsumeToken(TokenId.Function) || !ParseMultipartName(out parts.Name)) return false;
        if (TryConsumeToken(TokenId.OpenParen))
        {
            if (GetLookAheadTokenKind() != TokenId.CloseParen)
            {
                do
                {
                    if (!ParseProcedureParameter(out OptionFlagsNode parameter)) return false;
                    parts.Parameters.Add(parameter);
                }
                while (TryConsumeToken(TokenId.Comma));
            }
            if (!TryConsumeToken(TokenId.CloseParen)) return false;
        }
        if (!TryConsumeToken(TokenId.Returns)) return false;

        if (GetLookAheadTokenKind() == TokenId.LocalVar)
        {
            Advance();
            parts.TableVariable = new SimpleName(TokenText, Token.TextRange);
        }
        if (!TryParseDataType(out DataTypeSpec returnType)) return false;
        parts.ReturnType = returnType;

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
            return TryConsumeToken(TokenId.Name) && ParseIdentifier2(out parts.ExternalAssembly)
                && TryConsumeToken(TokenId.Dot) && ParseIdentifier2(out parts.ExternalClass)
                && TryConsumeToken(TokenId.Dot) && ParseIdentifier2(out parts.ExternalMethod);
        }
        if (AheadIsTokenSequence(TokenId.Begin, TokenId.Atomic))
        {
            parts.BodyType = FunctionType.BeginAtomic;
            return ParseAtomicBlock(out parts.AtomicBlock);
        }
        if (GetLookAheadTokenKind() == TokenId.Begin)
        {
            parts.BodyType = FunctionType.Block;
            return ParseBeginEndBlock(out parts.Block);
        }
        if (returnType.GetDataType() == DataType.Table && parts.TableVariable == null)
        {
            if (!TryConsumeToken(TokenId.Return)) return false;
            parts.BodyType = FunctionType.Select;
            return ParseQueryExpressionWithOption(out parts.Query);
        }
        // A body without BEGIN: its statements up to the end of the batch, kept as a block.
        parts.BodyType = FunctionType.Block;
        parts.Block = new StatementBlock3(LookAheadToken.TextRange);
        if (!ParseStmtBlock(out var statements)) return false;
        parts.Block.Statements.AddRange(statements);
        parts.Block.EndOffset = Token.EndOffset;
        return statements.Count > 0;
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
