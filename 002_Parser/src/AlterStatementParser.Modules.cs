/*
 * CREATE / ALTER FUNCTION and CREATE / ALTER TRIGGER of the SQL Server parser (the dispatch has read
 * CREATE [OR ALTER] or ALTER; FUNCTION / TRIGGER is at the lookahead), ported from the Synapse
 * parser's readers and adapted to this class's own name, type, parameter, trigger-option,
 * trigger-event, EXECUTE AS and statement-list parsers. The parts go into the slots the base
 * printer and the binders read (the same slots the Synapse parser fills). These hide the base's
 * text readers of the same names.
 */
using System.Collections.Generic;
using Parser.TSQL.Base;
using Parser.TSQL.Base.Ast;

internal sealed partial class AlterStatementParser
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
        // A fresh FunctionParts is assigned before any token is checked, so the out value is never
        // null even when the read fails partway.
        parts = new FunctionParts();
        // Each check short-circuits: without FUNCTION, the name is not parsed, and the whole read
        // reports false without recovering.
        if (!TryConsumeToken(TokenId.Function) || !ParseMultiPartIdentifier(out parts.Name)) return false;
        if (!TryConsumeToken(TokenId.OpenParen)) return false;
        // An empty list "()" skips the loop. Otherwise the do/while needs at least one parameter,
        // and a trailing comma fails because ParseParameterDefinition is then called on ")".
        if (GetLookAheadTokenKind() != TokenId.CloseParen)
        {
            do
            {
                if (!ParseParameterDefinition(out OptionFlagsNode parameter)) return false;
                parts.Parameters.Add(parameter);
            }
            while (TryConsumeToken(TokenId.Comma));
        }
        // RETURNS must follow the closing parenthesis immediately.
        if (!TryConsumeToken(TokenId.CloseParen) || !TryConsumeToken(TokenId.Returns)) return false;

        // For RETURNS @t TABLE (...), the variable token is consumed and its text and range are
        // kept. The TABLE (...) that follows is then left to ParseDataType, like any other return
        // type.
        if (GetLookAheadTokenKind() == TokenId.LocalVar)
        {
            Advance();
            // After Advance, Token and TokenText refer to the variable just consumed, not to the
            // lookahead.
            parts.TableVariable = new SimpleName(TokenText, Token.TextRange);
        }
        if (!ParseDataType(out DataTypeSpecifier returnType)) return false;
        parts.ReturnType = returnType;

        // Options are comma separated. Any option ParseFunctionOption does not know fails the
        // whole function.
        if (TryConsumeToken(TokenId.With))
        {
            do
            {
                if (!ParseFunctionOption(out FunctionOptionsNode option)) return false;
                parts.Options.Add(option);
            }
            while (TryConsumeToken(TokenId.Comma));
        }
        // AS is optional here, unlike in ReadTrigger, where it is required.
        TryConsumeToken(TokenId.As);

        // The body forms are tried in a fixed order. BEGIN ATOMIC must be tested before plain
        // BEGIN because both start with BEGIN, and RETURN is the last resort. Anything else makes
        // the read fail.
        if (TryConsumeToken(TokenId.External))
        {
            parts.BodyType = FunctionType.ExternalName;
            return ReadExternalName(out parts.ExternalAssembly, out parts.ExternalClass, out parts.ExternalMethod);
        }
        // The two-token sequence is only peeked; ParseAtomicBlock reads from BEGIN itself.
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
        // RETURN is consumed here, so ParseSelectStatementBody starts at the query or its opening
        // parenthesis.
        if (!TryConsumeToken(TokenId.Return)) return false;
        parts.BodyType = FunctionType.Select;
        return ParseSelectStatementBody(out parts.Query);
    }

    /// <summary>NAME assembly.class.method (EXTERNAL already read).</summary>
    private bool ReadExternalName(out SimpleName assembly, out SimpleName type, out SimpleName method)
    {
        // All three out values are set to null first because the chain below can stop early. For
        // example, "NAME asm.cls" without a second dot leaves method null and returns false.
        type = method = null;
        assembly = null;
        return TryConsumeToken(TokenId.Name) && ParseIdentifier2(out assembly)
            && TryConsumeToken(TokenId.Dot) && ParseIdentifier2(out type)
            && TryConsumeToken(TokenId.Dot) && ParseIdentifier2(out method);
    }

    /// <summary>
    /// A function option: ENCRYPTION, SCHEMABINDING, NATIVE_COMPILATION, RETURNS NULL ON NULL INPUT,
    /// CALLED ON NULL INPUT, EXECUTE AS ..., INLINE = ON | OFF.
    /// </summary>
    private bool ParseFunctionOption(out FunctionOptionsNode option)
    {
        // The option's range starts at its first token. The end is fixed after the switch from the
        // last token consumed.
        option = new FunctionOptionsNode(LookAheadToken.TextRange);
        switch (GetLookAheadTokenKind())
        {
            case TokenId.Encryption: Advance(); option.SetOption(FunctionOptionType.Encryption); break;
            case TokenId.Schemabinding: Advance(); option.SetOption(FunctionOptionType.SchemaBinding); break;
            case TokenId.Native_Compilation: Advance(); option.SetOption(FunctionOptionType.NativeCompilation); break;
            // Here RETURNS is the first word of RETURNS NULL ON NULL INPUT. All four following
            // tokens are required in that order.
            case TokenId.Returns:
                Advance();
                if (!TryConsumeToken(TokenId.Null) || !TryConsumeToken(TokenId.On) || !TryConsumeToken(TokenId.Null)
                    || !TryConsumeToken(TokenId.Input)) return false;
                option.SetOption(FunctionOptionType.ReturnsNullOnNullInput);
                break;
            // CALLED needs ON NULL INPUT after it. A missing word fails the option, and with it
            // the function.
            case TokenId.Called:
                Advance();
                if (!TryConsumeToken(TokenId.On) || !TryConsumeToken(TokenId.Null) || !TryConsumeToken(TokenId.Input)) return false;
                option.SetOption(FunctionOptionType.CalledOnNullInput);
                break;
            case TokenId.Inline:
                Advance();
                // INLINE needs "=", then ON or OFF. Any other value, such as INLINE = 1, fails.
                if (!TryConsumeToken(TokenId.Equality)) return false;
                if (TryConsumeToken(TokenId.On)) option.SetOption(FunctionOptionType.InlineOn);
                else if (TryConsumeToken(TokenId.Off)) option.SetOption(FunctionOptionType.InlineOff);
                else return false;
                break;
            // EXEC or EXECUTE is not advanced past, because ParseExecuteAsClause reads from that
            // keyword. The parsed clause is kept in Options beside the ExecuteAs flag.
            case TokenId.Exec or TokenId.Execute:
                if (!ParseExecuteAsClause(out ExecuteAsClause executeAs)) return false;
                option.Options = executeAs;
                option.SetOption(FunctionOptionType.ExecuteAs);
                break;
            // An unknown keyword ends the option loop in ReadFunction with failure rather than
            // ending the list.
            default:
                return false;
        }
        option.EndOffset = Token.EndOffset;
        return true;
    }

    private new bool ParseCreateFunction(out CreateFunctionStatement node)
    {
        // The node's range starts at the FUNCTION token. On failure, node still holds this new
        // node, but false is returned.
        node = new CreateFunctionStatement(LookAheadToken.TextRange);
        if (!ReadFunction(out var parts)) return false;
        node.FunctionName = parts.Name;
        node.Parameters.AddRange(parts.Parameters);
        node.ExecuteAs = parts.TableVariable;
        node.ReturnType = parts.ReturnType;
        node.ReturnColumns.AddRange(parts.Options);
        // The function type tells readers which body slot is filled. Of the three body groups only
        // one is set, and the others stay null.
        node.SetFunctionType(parts.BodyType);
        node.FunctionOptions = parts.Block;
        node.ReturnTable = parts.AtomicBlock;
        node.Declaration = parts.Query;
        node.SetOptions = parts.ExternalAssembly;
        node.WithOptions = parts.ExternalClass;
        node.AsClause = parts.ExternalMethod;
        // The end offset comes from the last token ReadFunction consumed.
        node.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// This reads exactly as ParseCreateFunction does; only the node type and the slot each part
    /// lands in differ.
    /// </summary>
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
    /// The parts of a CREATE or ALTER TRIGGER, read from TRIGGER on: name, ON target (a table or
    /// view, DATABASE or ALL SERVER), WITH options, FOR | AFTER | INSTEAD OF, the events, WITH APPEND,
    /// NOT FOR REPLICATION, AS and the body (EXTERNAL NAME a.b.c, or statements; a body that is one
    /// BEGIN ... END block gives that block's statements, which the printers put in BEGIN ... END).
    /// </summary>
    private sealed class TriggerParts
    {
        /// <summary>
        /// Target stays null when ON names DATABASE or ALL SERVER.
        /// </summary>
        internal FullyQualifiedNameNode Name, Target;
        /// <summary>
        /// This keeps Object when ON is followed by a table or view name.
        /// </summary>
        internal TriggerOnType OnType = TriggerOnType.Object;
        internal TriggerType Type;
        internal bool WithAppend, NotForReplication;
        internal readonly List<TriggerOptions> Options = new();
        internal readonly List<TriggerEvent2> Events = new();
        internal SimpleName ExternalAssembly, ExternalClass, ExternalMethod;
        /// <summary>
        /// The body statements, in source order. It may hold a whole BEGIN ... END block as its
        /// first entry when more statements follow the block.
        /// </summary>
        internal readonly List<Statement> Body = new();
    }

    private bool ReadTrigger(out TriggerParts parts)
    {
        parts = new TriggerParts();
        if (!TryConsumeToken(TokenId.Trigger) || !ParseMultiPartIdentifier(out parts.Name)) return false;
        if (!TryConsumeToken(TokenId.On)) return false;
        // ON must be followed by DATABASE, by ALL SERVER as a pair, or by a multi-part name;
        // anything else fails.
        if (TryConsumeToken(TokenId.Database))
            parts.OnType = TriggerOnType.Database;
        else if (AheadIsTokenSequence(TokenId.All, TokenId.Server))
        {
            Advance(2);
            parts.OnType = TriggerOnType.AllServer;
        }
        else if (!ParseMultiPartIdentifier(out parts.Target))
            return false;

        // Trigger options come before FOR, AFTER or INSTEAD OF, and are comma separated.
        if (TryConsumeToken(TokenId.With))
        {
            do
            {
                if (!ParseTriggerOption(out TriggerOptions option)) return false;
                parts.Options.Add(option);
            }
            while (TryConsumeToken(TokenId.Comma));
        }

        // One timing keyword is required. INSTEAD without OF fails through the else branch.
        if (TryConsumeToken(TokenId.For)) parts.Type = TriggerType.For;
        else if (TryConsumeToken(TokenId.After)) parts.Type = TriggerType.After;
        else if (TryConsumeToken(TokenId.Instead) && TryConsumeToken(TokenId.Of)) parts.Type = TriggerType.InsteadOf;
        else return false;

        // At least one event is required; more follow after commas.
        do
        {
            if (!TryParseTriggerEvent(out TriggerEvent2 triggerEvent)) return false;
            parts.Events.Add(triggerEvent);
        }
        while (TryConsumeToken(TokenId.Comma));

        // WITH is consumed only when APPEND follows, so a lone WITH is left in place.
        if (AheadIsTokenSequence(TokenId.With, TokenId.Append))
        {
            Advance(2);
            parts.WithAppend = true;
        }
        // Once NOT FOR is consumed, REPLICATION must come next or the trigger fails.
        if (AheadIsTokenSequence(TokenId.Not, TokenId.For))
        {
            Advance(2);
            if (!TryConsumeToken(TokenId.Replication)) return false;
            parts.NotForReplication = true;
        }
        if (!TryConsumeToken(TokenId.As)) return false;

        if (TryConsumeToken(TokenId.External))
            return ReadExternalName(out parts.ExternalAssembly, out parts.ExternalClass, out parts.ExternalMethod);

        // BEGIN followed by TRAN, TRANSACTION, TRY or ATOMIC starts another kind of statement, so
        // it is left to ParseStatementBatch.
        if (AheadIsTokenSequence(TokenId.Begin) && !AheadSecondIsAnyOf([TokenId.Tran, TokenId.Transaction, TokenId.Try, TokenId.Atomic]))
        {
            if (!ParseStatementBlock(out StatementBlock3 block)) return false;
            TryConsumeToken(TokenId.Semicolon);
            // If the block is the whole body, its statements are unwrapped. For example, AS BEGIN
            // a; b END GO gives Body = [a, b], while BEGIN a END; PRINT 'x' keeps the block and
            // adds the PRINT.
            if (IsAtEnd || GetLookAheadTokenKind() == TokenId.Go)
            {
                parts.Body.AddRange(block.Statements);
                return true;
            }
            parts.Body.Add(block);
        }
        // A body with no statements at all fails the read.
        if (!ParseStatementBatch(out var statements)) return false;
        parts.Body.AddRange(statements);
        return parts.Body.Count > 0;
    }

    private new bool ParseCreateTrigger(out CreateTriggerStatement node)
    {
        node = new CreateTriggerStatement(LookAheadToken.TextRange);
        if (!ReadTrigger(out var parts)) return false;
        node.Name = parts.Name;
        node.Owner = parts.Target;
        // The ON type is kept even when Target is null.
        node.SetTriggerOnType(parts.OnType);
        node.SetTriggerType(parts.Type);
        node.Options.AddRange(parts.Options);
        node.Attributes.AddRange(parts.Events);
        // The WITH APPEND flag goes to SetIsInsteadOf and NOT FOR REPLICATION to SetIsAfter.
        // INSTEAD OF itself travels in the trigger type set above.
        node.SetIsInsteadOf(parts.WithAppend);
        node.SetIsAfter(parts.NotForReplication);
        node.Table = parts.ExternalAssembly;
        node.Condition = parts.ExternalClass;
        node.Target = parts.ExternalMethod;
        node.BodyStatements.AddRange(parts.Body);
        // The end offset is that of the last token of the body.
        node.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// This reads exactly as ParseCreateTrigger does, but fills TriggerStatement2's slots.
    /// </summary>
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
        // As in ParseCreateTrigger, WITH APPEND goes to SetIsInsteadOf; NOT FOR REPLICATION goes
        // to SetIsAppend here.
        node.SetIsAppend(parts.NotForReplication);
        node.Table = parts.ExternalAssembly;
        node.Body = parts.ExternalClass;
        node.Schedule = parts.ExternalMethod;
        node.Statements.AddRange(parts.Body);
        node.EndOffset = Token.EndOffset;
        return true;
    }
}
