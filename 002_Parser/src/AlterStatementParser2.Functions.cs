/*
 * CREATE / ALTER FUNCTION of the warehouse parser (the dispatch has read CREATE [OR ALTER] or ALTER;
 * FUNCTION is at the lookahead), ported from the SQL Server parser's readers
 * (AlterStatementParser.Modules.cs) and adapted to this class's own name, type, parameter,
 * EXECUTE AS, block and query parsers. The parts go into the slots the printers and the binders
 * read. These hide the base's text readers of the same names.
 */
using System.Collections.Generic;
using Parser.TSQL.Base;
using Parser.TSQL.Base.Ast;

internal sealed partial class AlterStatementParser2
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
    /// FUNCTION name ( [ @parameter type [= default] [READONLY], ... ] ) RETURNS { type | TABLE |
    /// @variable TABLE ( columns ) } [ WITH option, ... ] [ AS ] { BEGIN ... END | BEGIN ATOMIC ... END
    /// | RETURN [ ( ] select [ ) ] | EXTERNAL NAME a.b.c }.
    /// </summary>
    private bool ReadFunction(out FunctionParts parts)
    {
        // The object is created before any token is tested, so the out argument is non-null even
        // when false comes back partway, holding whatever fields were filled by then.
        parts = new FunctionParts();
        if (!TryConsumeToken(TokenId.Function) || !ParseMultiPartIdentifier(out parts.Name)) return false;
        if (!TryConsumeToken(TokenId.OpenParen)) return false;
        // An immediate close parenthesis means no parameters. Otherwise the do-while demands at
        // least one, and every comma must be followed by another parameter, so a trailing comma
        // fails.
        if (GetLookAheadTokenKind() != TokenId.CloseParen)
        {
            do
            {
                if (!ParseProcedureParameter(out OptionFlagsNode parameter)) return false;
                parts.Parameters.Add(parameter);
            }
            while (TryConsumeToken(TokenId.Comma));
        }
        if (!TryConsumeToken(TokenId.CloseParen) || !TryConsumeToken(TokenId.Returns)) return false;

        // A local variable after RETURNS marks the table-variable form. Its name is built from the
        // consumed token, and whatever follows is left to ParseDataType like any other return
        // type.
        if (GetLookAheadTokenKind() == TokenId.LocalVar)
        {
            Advance();
            parts.TableVariable = new SimpleName(TokenText, Token.TextRange);
        }
        if (!ParseDataType(out DataTypeReference returnType)) return false;
        parts.ReturnType = returnType;

        // WITH needs at least one option, and each comma must introduce another.
        if (TryConsumeToken(TokenId.With))
        {
            do
            {
                if (!ParseFunctionOption(out FunctionOptionsNode option)) return false;
                parts.Options.Add(option);
            }
            while (TryConsumeToken(TokenId.Comma));
        }
        // AS is optional, so its result is ignored.
        TryConsumeToken(TokenId.As);

        // EXTERNAL is consumed here so that ReadExternalName starts at NAME.
        if (TryConsumeToken(TokenId.External))
        {
            parts.BodyType = FunctionType.ExternalName;
            return ReadExternalName(out parts.ExternalAssembly, out parts.ExternalClass, out parts.ExternalMethod);
        }
        // BEGIN ATOMIC must be tested before plain BEGIN, or an atomic body would be sent to
        // ParseBlockStatement. The sequence test consumes nothing, so ParseAtomicBlock still sees
        // BEGIN.
        if (AheadIsTokenSequence(TokenId.Begin, TokenId.Atomic))
        {
            parts.BodyType = FunctionType.BeginAtomic;
            return ParseAtomicBlock(out parts.AtomicBlock);
        }
        // BEGIN is left unconsumed for ParseBlockStatement.
        if (GetLookAheadTokenKind() == TokenId.Begin)
        {
            parts.BodyType = FunctionType.Block;
            return ParseBlockStatement(out parts.Block);
        }
        // Any body that is not EXTERNAL or BEGIN must start with RETURN, and the query after it is
        // read by ParseQueryStatement.
        if (!TryConsumeToken(TokenId.Return)) return false;
        parts.BodyType = FunctionType.Select;
        return ParseQueryStatement(out parts.Query);
    }

    /// <summary>NAME assembly.class.method (EXTERNAL already read).</summary>
    private bool ReadExternalName(out SimpleName assembly, out SimpleName type, out SimpleName method)
    {
        // All three out parameters are set to null first, because the && chain can stop before the
        // later ParseIdentifier calls run, and C# requires every out parameter to be assigned.
        type = method = null;
        assembly = null;
        // Exactly three dotted parts are required. For example, `NAME a.b` fails at the second Dot
        // test and leaves method null.
        return TryConsumeToken(TokenId.Name) && ParseIdentifier(out assembly)
            && TryConsumeToken(TokenId.Dot) && ParseIdentifier(out type)
            && TryConsumeToken(TokenId.Dot) && ParseIdentifier(out method);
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
                // Each word must follow in order. A missing one fails after the earlier words have
                // already been consumed.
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
                // Only ON or OFF may follow `INLINE =`, and any other token fails.
                if (TryConsumeToken(TokenId.On)) option.SetOption(FunctionOptionType.InlineOn);
                else if (TryConsumeToken(TokenId.Off)) option.SetOption(FunctionOptionType.InlineOff);
                else return false;
                break;
            // The EXEC or EXECUTE token is not advanced past here, so ParseExecuteAsClause
            // receives it as its first token.
            case TokenId.Exec or TokenId.Execute:
                if (!ParseExecuteAsClause(out ExecuteAsClause executeAs)) return false;
                option.Options = executeAs;
                option.SetOption(FunctionOptionType.ExecuteAs);
                break;
            // An unknown option keyword fails without being consumed, which makes the WITH loop in
            // ReadFunction fail too.
            default:
                return false;
        }
        option.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Shares ReadFunction with ParseAlterFunction. The two differ only in the node type and in the
    /// property each part is stored under.
    /// </summary>
    private new bool ParseCreateFunction(out CreateFunctionStatement node)
    {
        // The range starts at FUNCTION, which is still the lookahead because ReadFunction consumes
        // it first.
        node = new CreateFunctionStatement(LookAheadToken.TextRange);
        if (!ReadFunction(out var parts)) return false;
        node.FunctionName = parts.Name;
        node.Parameters.AddRange(parts.Parameters);
        node.ExecuteAs = parts.TableVariable;
        node.ReturnType = parts.ReturnType;
        node.ReturnColumns.AddRange(parts.Options);
        // The function type tells readers which of the body slots below is filled. The others stay
        // null.
        node.SetFunctionType(parts.BodyType);
        node.FunctionOptions = parts.Block;
        node.ReturnTable = parts.AtomicBlock;
        node.Declaration = parts.Query;
        node.SetOptions = parts.ExternalAssembly;
        node.WithOptions = parts.ExternalClass;
        node.AsClause = parts.ExternalMethod;
        // Token is the last token of whichever body form was read, so the node ends with the body.
        node.EndOffset = Token.EndOffset;
        return true;
    }

    private new bool ParseAlterFunction(out CreateFunctionStatement2 node)
    {
        // Built from the same FUNCTION lookahead as the create form. Only the target node type and
        // its property slots differ.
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
        // As in ParseCreateFunction, the end is the last body token consumed by ReadFunction.
        node.EndOffset = Token.EndOffset;
        return true;
    }
}
