/*
 * Recursive-descent routines that turn T-SQL token sequences into syntax tree nodes, all reading
 * from one shared token cursor through GetLookAheadTokenKind, Advance and TryConsumeToken. Each
 * method creates its node first, starting at the lookahead token's range, so the out value is set
 * even when it returns false. It then fills the node from sub-parsers and finally stretches it to
 * the end of the last consumed token. A false result means the input did not match; the partly
 * built node stays as it is and nothing here moves the cursor back. Several choices depend on byte
 * tables indexed by the lookahead token id, such as QueryHintStartTokens, which ParseQueryOption
 * checks before handing over to ParseQueryHint.
 */
using System;
using Parser.TSQL.Base;
using Parser.TSQL.Base.Ast;

internal sealed partial class AlterStatementParser3 : TSqlSemanticLookahead
{
    /// <summary>
    /// Parses one query hint chosen by its first keyword. Multi-word hints such as ORDER GROUP or
    /// HASH JOIN need each following keyword in turn, and any unexpected word returns false. The
    /// kind is recorded with SetHintType, and hints that carry a value store it in one of the
    /// node's properties. For valued hints the type is set before the value is parsed, so a failed
    /// value still leaves a typed node behind.
    /// </summary>
    private bool ParseQueryHint(out QueryOptionsNode2 node)
    {
        // The node's start is taken from the hint's first keyword before anything is consumed.
        node = new QueryOptionsNode2(LookAheadToken.TextRange);
        switch (GetLookAheadTokenKind())
        {
            case TokenId.Order:
                Advance();
                // After ORDER only GROUP is accepted; if TryConsumeToken finds anything else, the
                // whole hint fails.
                if (!TryConsumeToken(TokenId.Group)) return false;
                node.SetHintType(QueryHintType.OrderGroup);
                break;

            case TokenId.Concat:
                Advance();
                if (!TryConsumeToken(TokenId.Union)) return false;
                node.SetHintType(QueryHintType.ConcatUnion);
                break;

            case TokenId.Hash:
                Advance();
                // The second keyword selects the hash variant, so HASH JOIN gives HashJoin, while
                // HASH followed by any other word fails.
                switch (GetLookAheadTokenKind())
                {
                    case TokenId.Join:
                        Advance();
                        node.SetHintType(QueryHintType.HashJoin);
                        break;
                    case TokenId.Group:
                        Advance();
                        node.SetHintType(QueryHintType.HashGroup);
                        break;
                    case TokenId.Union:
                        Advance();
                        node.SetHintType(QueryHintType.HashUnion);
                        break;
                    default:
                        return false;
                }
                break;

            case TokenId.Merge:
                Advance();
                switch (GetLookAheadTokenKind())
                {
                    case TokenId.Join:
                        Advance();
                        node.SetHintType(QueryHintType.MergeJoin);
                        break;
                    case TokenId.Union:
                        Advance();
                        node.SetHintType(QueryHintType.MergeUnion);
                        break;
                    default:
                        return false;
                }
                break;

            case TokenId.Loop:
                Advance();
                if (!TryConsumeToken(TokenId.Join)) return false;
                node.SetHintType(QueryHintType.LoopJoin);
                break;

            // Single-token hints need no further words once the keyword is consumed.
            case TokenId.Disable_Optimized_Plan_Forcing:
                Advance();
                node.SetHintType(QueryHintType.DisableOptimizedPlanForcing);
                break;

            case TokenId.Expand:
                Advance();
                if (!TryConsumeToken(TokenId.Views)) return false;
                node.SetHintType(QueryHintType.ExpandViews);
                break;

            case TokenId.Fast:
            {
                Advance();
                node.SetHintType(QueryHintType.Fast);
                // FAST takes its row count straight after the keyword, with no equals sign, and
                // ParseTokenValue reads that one value.
                if (!ParseTokenValue(out var rowCount)) return false;
                node.Cost = rowCount;
                break;
            }

            case TokenId.Force:
                Advance();
                switch (GetLookAheadTokenKind())
                {
                    case TokenId.Order:
                        Advance();
                        node.SetHintType(QueryHintType.ForceOrder);
                        break;
                    case TokenId.Externalpushdown:
                        Advance();
                        node.SetHintType(QueryHintType.ForceExternalPushdown);
                        break;
                    case TokenId.Scaleoutexecution:
                        Advance();
                        node.SetHintType(QueryHintType.ForceScaleoutExecution);
                        break;
                    default:
                        return false;
                }
                break;

            case TokenId.Disable:
                Advance();
                switch (GetLookAheadTokenKind())
                {
                    case TokenId.Externalpushdown:
                        Advance();
                        node.SetHintType(QueryHintType.DisableExternalPushdown);
                        break;
                    case TokenId.Scaleoutexecution:
                        Advance();
                        node.SetHintType(QueryHintType.DisableScaleoutExecution);
                        break;
                    default:
                        return false;
                }
                break;

            case TokenId.Ignore_Nonclustered_Columnstore_Index:
                Advance();
                node.SetHintType(QueryHintType.IgnoreNonclusteredColumnStoreIndex);
                break;

            case TokenId.Keep:
                Advance();
                if (!TryConsumeToken(TokenId.Plan)) return false;
                node.SetHintType(QueryHintType.KeepPlan);
                break;

            case TokenId.Keepfixed:
                Advance();
                if (!TryConsumeToken(TokenId.Plan)) return false;
                node.SetHintType(QueryHintType.KeepFixedPlan);
                break;

            case TokenId.Max_Grant_Percent:
            {
                Advance();
                node.SetHintType(QueryHintType.MaxGrantPercent);
                // The grant percentages require '=' and accept a full expression rather than a
                // single token value.
                if (!TryConsumeToken(TokenId.Equality)) return false;
                if (!ParseBooleanExpression(out var percent)) return false;
                node.Offset = percent;
                break;
            }

            case TokenId.Min_Grant_Percent:
            {
                Advance();
                node.SetHintType(QueryHintType.MinGrantPercent);
                if (!TryConsumeToken(TokenId.Equality)) return false;
                if (!ParseBooleanExpression(out var percent)) return false;
                node.Limit = percent;
                break;
            }

            case TokenId.Maxdop:
            {
                Advance();
                node.SetHintType(QueryHintType.MaxDop);
                // MAXDOP and MAXRECURSION read one token value directly after the keyword, so
                // "MAXDOP 4" is accepted here, while the resumable-index MAXDOP further down needs
                // '='.
                if (!ParseTokenValue(out var degree)) return false;
                node.Rows = degree;
                break;
            }

            case TokenId.Maxrecursion:
            {
                Advance();
                node.SetHintType(QueryHintType.MaxRecursion);
                if (!ParseTokenValue(out var limit)) return false;
                node.Budget = limit;
                break;
            }

            case TokenId.No_Performance_Spool:
                Advance();
                node.SetHintType(QueryHintType.NoPerformanceSpool);
                break;

            case TokenId.Optimize:
                Advance();
                // The hint type is set to Optimize before FOR is checked; which form follows is
                // recorded separately with SetOptimizeType.
                node.SetHintType(QueryHintType.Optimize);
                if (!TryConsumeToken(TokenId.For)) return false;
                switch (GetLookAheadTokenKind())
                {
                    case TokenId.OpenParen:
                    {
                        // OPTIMIZE FOR needs at least one variable assignment inside the
                        // parentheses. Each assignment is appended to Hints in source order, and a
                        // missing closing parenthesis fails the hint.
                        Advance();
                        node.SetOptimizeType(OptimizeForType.Variables);
                        if (!ParseVariableAssignment(out var first)) return false;
                        node.Hints.Add(first);
                        while (GetLookAheadTokenKind() == TokenId.Comma)
                        {
                            Advance();
                            if (!ParseVariableAssignment(out var next)) return false;
                            node.Hints.Add(next);
                        }
                        if (!TryConsumeToken(TokenId.CloseParen)) return false;
                        break;
                    }
                    // OPTIMIZE FOR UNKNOWN has no list, so Hints stays empty.
                    case TokenId.Unknown:
                        Advance();
                        node.SetOptimizeType(OptimizeForType.Unknown);
                        break;
                    default:
                        return false;
                }
                break;

            case TokenId.Parameterization:
                Advance();
                switch (GetLookAheadTokenKind())
                {
                    case TokenId.Forced:
                        Advance();
                        node.SetHintType(QueryHintType.ParameterizationForced);
                        break;
                    case TokenId.Simple:
                        Advance();
                        node.SetHintType(QueryHintType.ParameterizationSimple);
                        break;
                    default:
                        return false;
                }
                break;

            case TokenId.Querytraceon:
            {
                Advance();
                node.SetHintType(QueryHintType.QueryTraceOn);
                // QUERYTRACEON takes its expression directly, without '='.
                if (!ParseBooleanExpression(out var traceFlag)) return false;
                node.Fetch = traceFlag;
                break;
            }

            case TokenId.Recompile:
                Advance();
                node.SetHintType(QueryHintType.Recompile);
                break;

            case TokenId.Robust:
                Advance();
                if (!TryConsumeToken(TokenId.Plan)) return false;
                node.SetHintType(QueryHintType.RobustPlan);
                break;

            case TokenId.Use:
                Advance();
                switch (GetLookAheadTokenKind())
                {
                    case TokenId.Plan:
                    {
                        Advance();
                        node.SetHintType(QueryHintType.UsePlan);
                        // USE PLAN takes exactly one string literal, without parentheses.
                        if (!ParseStringLiteral(out var plan)) return false;
                        node.Target = plan;
                        break;
                    }
                    case TokenId.Hint:
                    {
                        Advance();
                        node.SetHintType(QueryHintType.UseHint);
                        // USE HINT requires parentheses around one or more string literals; for
                        // USE HINT ('a', 'b') both literals are appended to SelectItems in that
                        // order.
                        if (!TryConsumeToken(TokenId.OpenParen)) return false;
                        if (!ParseStringLiteral(out var first)) return false;
                        node.SelectItems.Add(first);
                        while (GetLookAheadTokenKind() == TokenId.Comma)
                        {
                            Advance();
                            if (!ParseStringLiteral(out var next)) return false;
                            node.SelectItems.Add(next);
                        }
                        if (!TryConsumeToken(TokenId.CloseParen)) return false;
                        break;
                    }
                    default:
                        return false;
                }
                break;

            case TokenId.Table:
            {
                Advance();
                // TABLE HINT requires the object name, while the table hints after it are
                // optional; every comma, however, must be followed by a valid table hint.
                if (!TryConsumeToken(TokenId.Hint)) return false;
                node.SetHintType(QueryHintType.TableHint);
                if (!TryConsumeToken(TokenId.OpenParen)) return false;
                if (!ParseMultipartName(out var tableName)) return false;
                node.Qualifier = tableName;
                // The first comma is checked on its own so that TABLE HINT (t) with no hints is
                // accepted and leaves Arguments empty.
                if (GetLookAheadTokenKind() == TokenId.Comma)
                {
                    Advance();
                    if (!ParseTableHint(out var first)) return false;
                    node.Arguments.Add(first);
                    while (GetLookAheadTokenKind() == TokenId.Comma)
                    {
                        Advance();
                        if (!ParseTableHint(out var next)) return false;
                        node.Arguments.Add(next);
                    }
                }
                if (!TryConsumeToken(TokenId.CloseParen)) return false;
                break;
            }

            default:
                return false;
        }

        // Token is the last consumed token at this point, so the node spans the whole hint
        // including any closing parenthesis.
        node.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses one entry of a query's option list: either LABEL = string or any query hint. The
    /// lookahead's entry in QueryHintStartTokens must be nonzero for ParseQueryHint to be reached,
    /// so a new hint keyword needs both that table and the switch in ParseQueryHint. The label goes
    /// to FirstChild and the hint to SecondChild, and the option type tells which one is set.
    /// </summary>
    private bool ParseQueryOption(out QueryOptionNode node)
    {
        node = new QueryOptionNode(LookAheadToken.TextRange);
        if (GetLookAheadTokenKind() == TokenId.Label)
        {
            Advance();
            node.SetOptionType(QueryOptionType.Label);
            if (!TryConsumeToken(TokenId.Equality)) return false;
            if (!ParseStringLiteral(out var label)) return false;
            node.FirstChild = label;
        }
        else if (QueryHintStartTokens[(int)LookAheadToken.Id] != 0)
        {
            if (!ParseQueryHint(out var hint)) return false;
            node.SecondChild = hint;
            // The option type is set only after the hint parses, whereas the LABEL branch sets it
            // before reading the string.
            node.SetOptionType(QueryOptionType.Hint);
        }
        else
        {
            return false;
        }

        node.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses "&lt;keyword&gt; = expression" and keeps the expression in Inner. The first token is
    /// consumed without its kind being checked, so the caller must already have confirmed it.
    /// </summary>
    private bool ParseSetOption(out ParenthesizedNode3 node)
    {
        node = new ParenthesizedNode3(LookAheadToken.TextRange);
        Advance();
        if (!TryConsumeToken(TokenId.Equality)) return false;
        if (!ParseBooleanExpression(out var value)) return false;
        node.Inner = value;
        node.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses a SELECT-style query body. The leading keyword is consumed unchecked, followed by an
    /// optional ALL or DISTINCT, an optional TOP and a required column list. INTO, FROM, WHERE,
    /// GROUP, HAVING and WINDOW parts follow, each optional and tried only in this fixed order. A
    /// clause that appears out of order is not read here and is left as the lookahead for the
    /// caller. The sub-results are stored in the node's clause properties.
    /// </summary>
    private bool ParseQuerySpecification(out QuerySpecification node)
    {
        node = new QuerySpecification(LookAheadToken.TextRange);
        Advance();

        switch (GetLookAheadTokenKind())
        {
            // ALL changes nothing and is consumed without setting a flag; only DISTINCT calls
            // SetDistinct.
            case TokenId.All:
                Advance();
                break;
            case TokenId.Distinct:
                Advance();
                node.SetDistinct(true);
                break;
        }

        if (GetLookAheadTokenKind() == TokenId.Top)
        {
            // TOP is not consumed here, so ParseTopWithTies sees it as its lookahead. FROM, WHERE
            // and GROUP are likewise left for their sub-parsers, while INTO and HAVING are
            // consumed here before their operands.
            if (!ParseTopWithTies(out var top)) return false;
            node.FromClause = top;
        }

        // The column list is the one mandatory part; if it fails, the whole specification fails.
        if (!ParseSelectColumnList(out var columns)) return false;
        node.SelectClause = columns;

        if (GetLookAheadTokenKind() == TokenId.Into)
        {
            Advance();
            if (!ParseMultipartName(out var into)) return false;
            node.WhereClause = into;
        }

        if (GetLookAheadTokenKind() == TokenId.From)
        {
            if (!ParseReferenceList(out var sources)) return false;
            node.GroupByClause = sources;
        }

        if (GetLookAheadTokenKind() == TokenId.Where)
        {
            if (!ParseWhereClause(out var where)) return false;
            node.HavingClause = where;
        }

        if (GetLookAheadTokenKind() == TokenId.Group)
        {
            if (!ParseGroupByClause(out var groupBy)) return false;
            node.OrderByClause = groupBy;
        }

        if (GetLookAheadTokenKind() == TokenId.Having)
        {
            // HAVING is followed directly by its condition, which is parsed as a full boolean
            // expression.
            Advance();
            if (!ParseBooleanExpression(out var having)) return false;
            node.ComputeClause = having;
        }

        if (GetLookAheadTokenKind() == TokenId.Window)
        {
            // WINDOW is left as the lookahead for ParseDeclaredVariables.
            if (!ParseDeclaredVariables(out var window)) return false;
            node.ForClause = window;
        }

        node.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses one queue activation setting chosen by its first keyword. The choices are STATUS =
    /// ON/OFF, PROCEDURE_NAME = name, MAX_QUEUE_READERS = expression, EXECUTE AS with a principal,
    /// or DROP. Each kind records its item type and stores its value in a different operand, so at
    /// most one operand is filled per node.
    /// </summary>
    private bool ParseQueueSetting(out QueueSettingActivationNode node)
    {
        node = new QueueSettingActivationNode(LookAheadToken.TextRange);
        switch (GetLookAheadTokenKind())
        {
            case TokenId.Status:
            {
                Advance();
                node.SetActivationItemType(QueueSettingActivationItemType.Status);
                if (!TryConsumeToken(TokenId.Equality)) return false;
                if (!ParseOnOffOption(out var status)) return false;
                node.SecondOperand = status;
                break;
            }

            case TokenId.Procedure_Name:
            {
                Advance();
                node.SetActivationItemType(QueueSettingActivationItemType.ProcedureName);
                if (!TryConsumeToken(TokenId.Equality)) return false;
                if (!ParseMultipartName(out var procedure)) return false;
                node.ThirdOperand = procedure;
                break;
            }

            case TokenId.Max_Queue_Readers:
            {
                Advance();
                node.SetActivationItemType(QueueSettingActivationItemType.MaxQueueReaders);
                if (!TryConsumeToken(TokenId.Equality)) return false;
                if (!ParseBooleanExpression(out var readers)) return false;
                node.FirstOperand = readers;
                break;
            }

            case TokenId.Execute:
                Advance();
                if (!TryConsumeToken(TokenId.As)) return false;
                // The item type is set once AS is matched; the principal form is then recorded
                // with SetExecuteAsType.
                node.SetActivationItemType(QueueSettingActivationItemType.ExecuteAs);
                switch (GetLookAheadTokenKind())
                {
                    case TokenId.StringLiteral:
                    {
                        // The literal is still the lookahead here, and ParseStringLiteral reads it
                        // itself.
                        if (!ParseStringLiteral(out var principal)) return false;
                        node.FourthOperand = principal;
                        node.SetExecuteAsType(QueueSettingActivationItemExecuteAsType.Value);
                        break;
                    }
                    // OWNER and SELF are bare keywords, so FourthOperand stays unset for them.
                    case TokenId.Owner:
                        Advance();
                        node.SetExecuteAsType(QueueSettingActivationItemExecuteAsType.Owner);
                        break;
                    case TokenId.Self:
                        Advance();
                        node.SetExecuteAsType(QueueSettingActivationItemExecuteAsType.Self);
                        break;
                    default:
                        return false;
                }
                break;

            case TokenId.Drop:
                // DROP takes no value, so no operand is filled.
                Advance();
                node.SetActivationItemType(QueueSettingActivationItemType.Drop);
                break;

            default:
                return false;
        }

        node.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses the statement after its leading keyword in one of two forms. The parenthesized form
    /// takes a message, then optionally a pair of values and further arguments, then an optional
    /// WITH option list. The other form starts with an integer literal read as Severity, sets the
    /// node's flag and is followed immediately by the message expression, with no comma in between.
    /// Any other token after the keyword fails.
    /// </summary>
    private bool ParseRaiseError(out RaiseErrorStatement node)
    {
        node = new RaiseErrorStatement(LookAheadToken.TextRange);
        Advance();

        switch (GetLookAheadTokenKind())
        {
            case TokenId.OpenParen:
            {
                Advance();
                if (!ParseBooleanExpression(out var message)) return false;
                node.Message = message;

                // After the message, a comma introduces two values that must both be present. For
                // (msg, a, b, c, d), a fills State or Code, b fills Argument or Detail, and c and
                // d become Arguments. A single value such as (msg, a) fails at the required second
                // comma.
                if (GetLookAheadTokenKind() == TokenId.Comma)
                {
                    Advance();
                    // How a value is read depends on the RaiseErrorValueStartTokens entry for the
                    // lookahead id. The table is checked first, so the LocalVar branch is reached
                    // only for tokens whose entry is zero, and a value read that way keeps its raw
                    // token text.
                    if (RaiseErrorValueStartTokens[(int)LookAheadToken.Id] != 0)
                    {
                        if (!ParseUnaryExpression(out var state)) return false;
                        node.State = state;
                    }
                    else if (GetLookAheadTokenKind() == TokenId.LocalVar)
                    {
                        if (!ParseRawTokenText(out var code)) return false;
                        node.Code = code;
                    }
                    else
                    {
                        return false;
                    }

                    // This comma is mandatory once the first value has been read.
                    if (!TryConsumeToken(TokenId.Comma)) return false;

                    if (RaiseErrorValueStartTokens[(int)LookAheadToken.Id] != 0)
                    {
                        if (!ParseUnaryExpression(out var argument)) return false;
                        node.Argument = argument;
                    }
                    else if (GetLookAheadTokenKind() == TokenId.LocalVar)
                    {
                        if (!ParseRawTokenText(out var detail)) return false;
                        node.Detail = detail;
                    }
                    else
                    {
                        return false;
                    }
                }

                // Any further comma-separated values are parsed as arithmetic expressions and
                // collected in order.
                if (GetLookAheadTokenKind() == TokenId.Comma)
                {
                    Advance();
                    if (!ParseArithmeticExpression(out var first)) return false;
                    node.Arguments.Add(first);
                    while (GetLookAheadTokenKind() == TokenId.Comma)
                    {
                        Advance();
                        if (!ParseArithmeticExpression(out var next)) return false;
                        node.Arguments.Add(next);
                    }
                }

                if (!TryConsumeToken(TokenId.CloseParen)) return false;

                // Options are accepted only after the closing parenthesis. They are separated by
                // commas, and duplicates are appended as they appear.
                if (GetLookAheadTokenKind() == TokenId.With)
                {
                    Advance();
                    if (!ParseRaiseErrorOption(out var firstOption)) return false;
                    node.RaiseOptions.Add(firstOption);
                    while (GetLookAheadTokenKind() == TokenId.Comma)
                    {
                        Advance();
                        if (!ParseRaiseErrorOption(out var nextOption)) return false;
                        node.RaiseOptions.Add(nextOption);
                    }
                }
                break;
            }

            case TokenId.IntegerLiteral:
            {
                // The integer literal is the lookahead here, and ParseTokenValue consumes it.
                if (!ParseTokenValue(out var severity)) return false;
                node.Severity = severity;
                // Only this form calls SetFlag(true); the parenthesized form never calls it.
                node.SetFlag(true);
                if (!ParseBooleanExpression(out var message)) return false;
                node.Message = message;
                break;
            }

            default:
                return false;
        }

        node.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Maps one option keyword to its enum value and consumes it. On any other token the option
    /// stays Invalid, nothing is consumed and false is returned. No node or text range is built.
    /// </summary>
    private bool ParseRaiseErrorOption(out RaisErrorOption option)
    {
        option = RaisErrorOption.Invalid;
        switch (GetLookAheadTokenKind())
        {
            case TokenId.Log:
                Advance();
                option = RaisErrorOption.Log;
                break;
            case TokenId.Nowait:
                Advance();
                option = RaisErrorOption.NoWait;
                break;
            case TokenId.Seterror:
                Advance();
                option = RaisErrorOption.SetError;
                break;
            default:
                return false;
        }
        return true;
    }

    /// <summary>
    /// Parses "expression [TO expression]" without consuming a keyword first, so the node starts at
    /// the first expression. Without TO, Second is left unset: a single value such as 5 gives a
    /// node with only First.
    /// </summary>
    private bool ParseRange(out PairNode11 node)
    {
        node = new PairNode11(LookAheadToken.TextRange);
        if (!ParseBooleanExpression(out var from)) return false;
        node.First = from;

        if (GetLookAheadTokenKind() == TokenId.To)
        {
            Advance();
            if (!ParseBooleanExpression(out var to)) return false;
            node.Second = to;
        }

        node.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses "&lt;keyword&gt; = variable"; the first token is consumed without its kind being
    /// checked.
    /// </summary>
    private bool ParseColumnAssign(out SingleChildNode5 node)
    {
        node = new SingleChildNode5(LookAheadToken.TextRange);
        Advance();
        if (!TryConsumeToken(TokenId.Equality)) return false;
        if (!ParseVariableReference(out SimpleName variable)) return false;
        node.Operand = variable;
        node.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Here the token is consumed before the node is built, so the node takes the consumed Token's
    /// text and range and spans exactly that one token. It always returns true.
    /// </summary>
    private bool ParseTextToken(out RealLiteral2 node)
    {
        Advance();
        node = new RealLiteral2(TokenText, Token.TextRange);
        node.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses the statement after its keyword, in this order: an optional TOP (expression) with
    /// mandatory parentheses, one or more comma-separated select columns, a required FROM and name,
    /// an optional INTO kept as raw token text, and an optional WHERE clause.
    /// </summary>
    private bool ParseReceiveStatement(out ForStatement node)
    {
        node = new ForStatement(LookAheadToken.TextRange);
        Advance();

        if (GetLookAheadTokenKind() == TokenId.Top)
        {
            Advance();
            if (!TryConsumeToken(TokenId.OpenParen)) return false;
            if (!ParseBooleanExpression(out var top)) return false;
            node.Source = top;
            if (!TryConsumeToken(TokenId.CloseParen)) return false;
        }

        // At least one column is required; each further comma must be followed by another column.
        if (!ParseSelectColumnExpression(out var first)) return false;
        node.Items.Add(first);
        while (GetLookAheadTokenKind() == TokenId.Comma)
        {
            Advance();
            if (!ParseSelectColumnExpression(out var next)) return false;
            node.Items.Add(next);
        }

        if (!TryConsumeToken(TokenId.From)) return false;
        if (!ParseMultipartName(out var target)) return false;
        node.Target = target;

        if (GetLookAheadTokenKind() == TokenId.Into)
        {
            Advance();
            if (!ParseRawTokenText(out var into)) return false;
            node.Filter = into;
        }

        if (GetLookAheadTokenKind() == TokenId.Where)
        {
            // WHERE is left as the lookahead for ParseWhereClause.
            if (!ParseWhereClause(out var where)) return false;
            node.Alias = where;
        }

        node.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses a keyword optionally followed by WITH OVERRIDE. The enabled flag is set only when
    /// both words are present; WITH followed by anything else fails rather than being left for the
    /// caller.
    /// </summary>
    private bool ParseReconfigureStatement(out FlaggedStatement4 node)
    {
        node = new FlaggedStatement4(LookAheadToken.TextRange);
        Advance();

        if (GetLookAheadTokenKind() == TokenId.With)
        {
            Advance();
            if (!TryConsumeToken(TokenId.Override)) return false;
            node.SetEnabled(true);
        }

        node.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses one reorganize option, COMPRESS_ALL_ROW_GROUPS or LOB_COMPACTION, each written as "=
    /// ON/OFF". The two kinds store their value in PrimaryValue and SecondaryValue respectively, so
    /// a node holds only one of them.
    /// </summary>
    private bool ParseReorganizeOption(out ReorganizeIndexOptionNode node)
    {
        node = new ReorganizeIndexOptionNode(LookAheadToken.TextRange);
        switch (GetLookAheadTokenKind())
        {
            case TokenId.Compress_All_Row_Groups:
            {
                Advance();
                node.SetOptionType(ReorganizeIndexOptionType.CompressAllRowGroups);
                if (!TryConsumeToken(TokenId.Equality)) return false;
                if (!ParseOnOffOption(out var value)) return false;
                node.PrimaryValue = value;
                break;
            }

            case TokenId.Lob_Compaction:
            {
                Advance();
                node.SetOptionType(ReorganizeIndexOptionType.LobCompaction);
                if (!TryConsumeToken(TokenId.Equality)) return false;
                if (!ParseOnOffOption(out var value)) return false;
                node.SecondaryValue = value;
                break;
            }

            default:
                return false;
        }

        node.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses one or more comma-separated result-set column definitions into Columns. An empty list
    /// fails because the first column is required.
    /// </summary>
    private bool ParseColumnList(out ColumnListNode2 node)
    {
        node = new ColumnListNode2(LookAheadToken.TextRange);
        if (!ParseResultSetColumn(out var first)) return false;
        node.Columns.Add(first);
        while (GetLookAheadTokenKind() == TokenId.Comma)
        {
            Advance();
            if (!ParseResultSetColumn(out var next)) return false;
            node.Columns.Add(next);
        }

        node.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses "name type [COLLATE name] [NULL | NOT NULL]"; if TryParseDataType fails, the whole
    /// column fails.
    /// </summary>
    private bool ParseResultSetColumn(out JoinNode node)
    {
        node = new JoinNode(LookAheadToken.TextRange);
        if (!ParseIdentifier2(out var name)) return false;
        node.Left = name;

        if (!TryParseDataType(out var dataType)) return false;
        node.Alias = dataType;

        if (GetLookAheadTokenKind() == TokenId.Collate)
        {
            Advance();
            if (!ParseIdentifier2(out var collation)) return false;
            node.Right = collation;
        }

        // NULL calls SetSnapshot(false) and NOT NULL calls SetSnapshot(true). With neither,
        // SetSnapshot is not called and the node keeps its default. NOT must be followed by NULL,
        // or the column fails.
        var kind = GetLookAheadTokenKind();
        if (kind == TokenId.Not || kind == TokenId.Null)
        {
            if (kind == TokenId.Null)
            {
                Advance();
                node.SetSnapshot(false);
            }
            else
            {
                Advance();
                if (!TryConsumeToken(TokenId.Null)) return false;
                node.SetSnapshot(true);
            }
        }

        node.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses a result set definition: a parenthesized list of column definitions, AS OBJECT name,
    /// AS TYPE name, or AS FOR XML. The definition type tells which body is filled: Columns for the
    /// list, FirstBody for OBJECT, SecondBody for TYPE, and none for FOR XML.
    /// </summary>
    private bool ParseResultSets(out ResultSetsDefinition node)
    {
        node = new ResultSetsDefinition(LookAheadToken.TextRange);
        switch (GetLookAheadTokenKind())
        {
            case TokenId.OpenParen:
            {
                Advance();
                if (!ParseResultSetColumn(out var first)) return false;
                node.Columns.Add(first);
                // The type is set only after the first column parses, so a list that fails on its
                // first column leaves the type unset.
                node.SetResultSetsDefinitionType(ResultSetsDefinitionType.Columns);
                while (GetLookAheadTokenKind() == TokenId.Comma)
                {
                    Advance();
                    if (!ParseResultSetColumn(out var next)) return false;
                    node.Columns.Add(next);
                }
                if (!TryConsumeToken(TokenId.CloseParen)) return false;
                break;
            }

            case TokenId.As:
                Advance();
                switch (GetLookAheadTokenKind())
                {
                    case TokenId.Object:
                    {
                        Advance();
                        node.SetResultSetsDefinitionType(ResultSetsDefinitionType.AsObject);
                        if (!ParseMultipartName(out var objectName)) return false;
                        node.FirstBody = objectName;
                        break;
                    }
                    case TokenId.Type:
                    {
                        Advance();
                        node.SetResultSetsDefinitionType(ResultSetsDefinitionType.AsType);
                        if (!ParseMultipartName(out var typeName)) return false;
                        node.SecondBody = typeName;
                        break;
                    }
                    case TokenId.For:
                        Advance();
                        // After AS FOR only XML is accepted.
                        if (!TryConsumeToken(TokenId.Xml)) return false;
                        node.SetResultSetsDefinitionType(ResultSetsDefinitionType.AsForXml);
                        break;
                    default:
                        return false;
                }
                break;

            default:
                return false;
        }

        node.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses one resumable index option: MAXDOP = value, MAX_DURATION = expression with an
    /// optional MINUTES unit, or a WAIT_AT_LOW_PRIORITY clause.
    /// </summary>
    private bool ParseResumableOption(out ResumableIndexOptionNode node)
    {
        node = new ResumableIndexOptionNode(LookAheadToken.TextRange);
        switch (GetLookAheadTokenKind())
        {
            case TokenId.Maxdop:
            {
                Advance();
                node.SetResumableOption(ResumableIndexOptionType.MaxDop);
                // Unlike the MAXDOP query hint, this MAXDOP requires '=' before its value.
                if (!TryConsumeToken(TokenId.Equality)) return false;
                if (!ParseTokenValue(out var degree)) return false;
                node.Options = degree;
                break;
            }

            case TokenId.Max_Duration:
            {
                Advance();
                node.SetResumableOption(ResumableIndexOptionType.MaxDuration);
                if (!TryConsumeToken(TokenId.Equality)) return false;
                if (!ParseBooleanExpression(out var duration)) return false;
                node.Body = duration;
                // MINUTES is consumed but not recorded, so "MAX_DURATION = 30" and "MAX_DURATION =
                // 30 MINUTES" give the same node apart from its end offset.
                if (GetLookAheadTokenKind() == TokenId.Minutes)
                {
                    Advance();
                }
                break;
            }

            case TokenId.Wait_At_Low_Priority:
            {
                // The WAIT_AT_LOW_PRIORITY keyword is not consumed here, so ParseWaitAtLowPriority
                // sees it as its lookahead. The option type is set only once that call succeeds.
                if (!ParseWaitAtLowPriority(out var wait)) return false;
                node.Name = wait;
                node.SetResumableOption(ResumableIndexOptionType.Wait);
                break;
            }

            default:
                return false;
        }

        node.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses a keyword followed by an optional expression. The expression is tried only when input
    /// remains, the lookahead is not reserved, it is not a semicolon or END, and
    /// AheadIsNameAndColon is false. Otherwise the node covers the keyword alone and Expression
    /// stays unset. Once tried, a failing expression fails the whole statement.
    /// </summary>
    private bool ParseReturnStatement(out SingleExpressionStatement node)
    {
        node = new SingleExpressionStatement(LookAheadToken.TextRange);
        Advance();

        var hasArgument = !IsAtEnd && !IsReservedTokenAhead();
        if (hasArgument)
        {
            var kind = GetLookAheadTokenKind();
            hasArgument = kind != TokenId.Semicolon && kind != TokenId.End;
        }

        if (hasArgument && !AheadIsNameAndColon())
        {
            if (!ParseBooleanExpression(out var expression)) return false;
            node.Expression = expression;
        }

        node.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Consumes one token and returns a node that spans exactly that token; it always succeeds.
    /// </summary>
    private bool ParseRevertStatement(out EmptyStatementNode node)
    {
        node = new EmptyStatementNode(LookAheadToken.TextRange);
        Advance();
        node.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses "&lt;keyword&gt; ( expression , expression )". Both operands and both parentheses are
    /// required, so a third operand fails at the closing parenthesis check.
    /// </summary>
    private bool ParseRightFunction(out BinaryOperatorNode node)
    {
        node = new BinaryOperatorNode(LookAheadToken.TextRange);
        Advance();
        if (!TryConsumeToken(TokenId.OpenParen)) return false;
        if (!ParseBooleanExpression(out var left)) return false;
        node.LeftOperand = left;
        if (!TryConsumeToken(TokenId.Comma)) return false;
        if (!ParseBooleanExpression(out var right)) return false;
        node.RightOperand = right;
        if (!TryConsumeToken(TokenId.CloseParen)) return false;
        node.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses a keyword optionally followed by TRAN or TRANSACTION and a name. That token is
    /// consumed only if its TransactionKeywordTokens entry is nonzero; otherwise the statement
    /// fails. The name is read as a variable reference only when TransactionNameStartTokens allows
    /// its first token and AheadIsNameAndColon is false; otherwise Expression stays unset.
    /// </summary>
    private bool ParseTransactionStatement(out PrintStatement node)
    {
        node = new PrintStatement(LookAheadToken.TextRange);
        Advance();

        var kind = GetLookAheadTokenKind();
        // Without TRAN or TRANSACTION no name is read at all, and the node covers only the
        // keyword.
        if (kind == TokenId.Tran || kind == TokenId.Transaction)
        {
            if (TransactionKeywordTokens[(int)LookAheadToken.Id] != 0)
            {
                Advance();
            }
            else
            {
                return false;
            }

            if (TransactionNameStartTokens[(int)LookAheadToken.Id] != 0 && !AheadIsNameAndColon())
            {
                if (!ParseVariableReference(out SimpleName name)) return false;
                node.Expression = name;
            }
        }

        node.EndOffset = Token.EndOffset;
        return true;
    }
}
