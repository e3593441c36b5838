/*
 * Recursive-descent rules for the Db2 parser. Each rule reads from a shared token cursor through
 * CurrentTokenId, LookAheadToken, Advance and ConsumeToken, and fills in one syntax-tree node. A
 * node starts at the range of the next unread token and gets its children as keywords and
 * sub-rules are consumed. On success its EndOffset is moved to the end of Token, the last consumed
 * token. On any mismatch the rule returns false at once, with no rewind, so the cursor stays where
 * it stopped and the out value may be partly filled. ParseStatement dispatches on the leading
 * keyword, and ParseStatementList repeats it until End. Several rules call Advance before checking
 * anything, so their callers must already have matched the leading keyword.
 */
using System.Collections.Generic;
using Parser.Base;
using Parser.Db2;
using Parser.Db2.Ast;

internal sealed partial class Db2SemanticParser : BaseSemantic
{
    /// <summary>
    /// Parses one select-list item: an expression with an optional alias. For `a + 1 AS total`,
    /// Expression3 holds `a + 1` and AliasName holds `total`. Writing `a + 1 total` gives the same
    /// node without AS. If neither AS nor a non-reserved word follows the expression, the item ends
    /// there and AliasName stays unset.
    /// </summary>
    private bool ParseExpressionWithAlias(out SelectColumnExpression result)
    {
        // The node opens at the first token of the expression, because nothing has been consumed
        // yet.
        result = new SelectColumnExpression(LookAheadToken.TextRange);
        if (!ParseOrExpression(out Expression expression))
        {
            return false;
        }

        result.Expression3 = expression;
        // Accepting a bare non-reserved word allows an alias without AS. A reserved word such as
        // FROM does not pass this test, so it ends the item and is left for the caller.
        if (CurrentTokenId() == TokenId.As || IsNonReservedWord())
        {
            // AS is optional. When AS is present, an identifier must follow it, or ParseIdentifier
            // fails and the whole item fails.
            if (CurrentTokenId() == TokenId.As)
            {
                Advance();
            }

            if (!ParseIdentifier(out IdentifierExpression columnName))
            {
                return false;
            }

            result.AliasName = columnName;
        }

        // The end is the alias token when there is an alias, otherwise the last token of the
        // expression.
        result.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Wraps a fullselect in a statement node. ParseStatement uses this as its last resort when the
    /// leading token is marked in FullSelectTokenBits. The node spans from the first token of the
    /// fullselect to its last consumed token.
    /// </summary>
    private bool ParseExpressionStatement(out SubquerySelectStatement2 result)
    {
        result = new SubquerySelectStatement2(LookAheadToken.TextRange);
        if (!ParseFullSelect(out FullSelectNode fullselect))
        {
            return false;
        }

        result.Query = fullselect;
        result.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses `name STARTING [FROM] low ENDING [AT] high` into a between-shaped node. For `p1
    /// STARTING FROM 1 ENDING AT 100`, Subject is p1, LowerBound is 1 and UpperBound is 100.
    /// STARTING and ENDING are required. FROM and AT are optional noise words, so `p1 STARTING 1
    /// ENDING 100` gives the same node. ParseStorageClause calls this once for each comma-separated
    /// range.
    /// </summary>
    private bool ParsePartitionRange(out BetweenExpressionNode result)
    {
        result = new BetweenExpressionNode(LookAheadToken.TextRange);
        if (!ParseName(out IdentifierExpression partitionName))
        {
            return false;
        }

        result.Subject = partitionName;
        // ConsumeToken fails when STARTING is absent, so a bare name is not a valid range.
        if (!ConsumeToken(TokenId.Starting))
        {
            return false;
        }

        if (CurrentTokenId() == TokenId.From)
        {
            Advance();
        }

        // Each bound is a full OR-level expression, so a bound can itself be a computed value and
        // is not limited to a literal.
        if (!ParseOrExpression(out Expression lowerBound))
        {
            return false;
        }

        result.LowerBound = lowerBound;
        if (!ConsumeToken(TokenId.Ending))
        {
            return false;
        }

        if (CurrentTokenId() == TokenId.At)
        {
            Advance();
        }

        if (!ParseOrExpression(out Expression upperBound))
        {
            return false;
        }

        result.UpperBound = upperBound;
        result.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses a table reference in a fixed order: qualified table name, optional period
    /// specification, optional correlation, optional TABLESAMPLE. The table name goes to
    /// ConstraintSpec, the period to DefaultSpec, the correlation to NameSpec and the sample to
    /// CollationSpec. A clause written out of this order is not consumed here. For example,
    /// TABLESAMPLE before the alias ends this rule at TABLESAMPLE, and the alias is left for the
    /// caller.
    /// </summary>
    private bool ParseTableReference(out ColumnConstraintDefinition result)
    {
        result = new ColumnConstraintDefinition(LookAheadToken.TextRange);
        if (!ParseQualifiedName2(out QualifiedName2 tableName))
        {
            return false;
        }

        result.ConstraintSpec = tableName;
        // FOR is left unconsumed here, and ParsePeriodSpecification starts at it.
        if (CurrentTokenId() == TokenId.For)
        {
            if (!ParsePeriodSpecification(out PeriodSpecification period))
            {
                return false;
            }

            result.DefaultSpec = period;
        }

        // As in the select-item alias rule, the correlation may start with AS or directly with a
        // non-reserved word. ParseAliasWithColumns starts at that token.
        if (CurrentTokenId() == TokenId.As || IsNonReservedWord())
        {
            if (!ParseAliasWithColumns(out ArgumentListNode2 correlation))
            {
                return false;
            }

            result.NameSpec = correlation;
        }

        // TABLESAMPLE is also left for the sub-rule to consume. Its node is stored only when that
        // sub-rule succeeds.
        if (CurrentTokenId() == TokenId.Tablesample)
        {
            if (!ParseTableSample(out TableSampleClause2 sample))
            {
                return false;
            }

            result.CollationSpec = sample;
        }

        result.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses exactly one sequence option per call, so a caller that accepts several options must
    /// loop. Each option sets the option type and fills at most one of Option1 to Option5. START
    /// uses Option1, INCREMENT Option2, MINVALUE Option3, MAXVALUE Option4 and CACHE Option5. For
    /// `INCREMENT BY 5`, Option2 is 5 and the type is IncrementBy. For `NO CACHE`, only the type
    /// NoCache is set.
    /// </summary>
    private bool ParseSequenceOption(out SequenceOptions3 result)
    {
        result = new SequenceOptions3(LookAheadToken.TextRange);
        switch (CurrentTokenId())
        {
            case TokenId.Start:
                Advance();
                // WITH is optional after START, so `START 10` and `START WITH 10` give the same
                // node.
                if (CurrentTokenId() == TokenId.With)
                {
                    Advance();
                }

                if (!ParseOrExpression(out Expression startValue))
                {
                    return false;
                }

                result.Option1 = startValue;
                result.SetOptionType(SequenceOptionType.StartWith);
                break;
            case TokenId.Increment:
                Advance();
                // Unlike WITH after START, BY after INCREMENT is required. `INCREMENT 5` fails
                // here.
                if (!ConsumeToken(TokenId.By))
                {
                    return false;
                }

                if (!ParseOrExpression(out Expression incrementValue))
                {
                    return false;
                }

                result.Option2 = incrementValue;
                result.SetOptionType(SequenceOptionType.IncrementBy);
                break;
            case TokenId.Minvalue:
                Advance();
                if (!ParseOrExpression(out Expression minValue))
                {
                    return false;
                }

                result.Option3 = minValue;
                result.SetOptionType(SequenceOptionType.MinValue);
                break;
            case TokenId.Maxvalue:
                Advance();
                if (!ParseOrExpression(out Expression maxValue))
                {
                    return false;
                }

                result.Option4 = maxValue;
                result.SetOptionType(SequenceOptionType.MaxValue);
                break;
            // CYCLE and ORDER take no value. Only the type records that they were present.
            case TokenId.Cycle:
                Advance();
                result.SetOptionType(SequenceOptionType.Cycle);
                break;
            case TokenId.Cache:
                Advance();
                if (!ParseOrExpression(out Expression cacheValue))
                {
                    return false;
                }

                result.Option5 = cacheValue;
                result.SetOptionType(SequenceOptionType.Cache);
                break;
            case TokenId.Order:
                Advance();
                result.SetOptionType(SequenceOptionType.Order);
                break;
            // NO must be followed by one of five keywords. Anything else returns false with NO
            // already consumed.
            case TokenId.No:
                Advance();
                switch (CurrentTokenId())
                {
                    case TokenId.Maxvalue:
                        Advance();
                        result.SetOptionType(SequenceOptionType.NoMaxValue);
                        break;
                    case TokenId.Minvalue:
                        Advance();
                        result.SetOptionType(SequenceOptionType.NoMinValue);
                        break;
                    case TokenId.Cycle:
                        Advance();
                        result.SetOptionType(SequenceOptionType.NoCycle);
                        break;
                    case TokenId.Cache:
                        Advance();
                        result.SetOptionType(SequenceOptionType.NoCache);
                        break;
                    case TokenId.Order:
                        Advance();
                        result.SetOptionType(SequenceOptionType.NoOrder);
                        break;
                    default: return false;
                }
                break;
            // An unknown leading keyword fails before anything is consumed. A looping caller can
            // therefore use this failure as a signal to stop.
            default: return false;
        }

        result.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Skips the leading token without checking it, then requires INTO and a qualified name, which
    /// goes to Left. An optional UNDER and a second qualified name go to Right. For
    /// `&lt;keyword&gt; INTO a.b UNDER a.c`, Left is a.b and Right is a.c. Without UNDER, Right
    /// stays unset and the node ends at a.b.
    /// </summary>
    private bool ParseUnderClause(out BinaryPairNode result)
    {
        result = new BinaryPairNode(LookAheadToken.TextRange);
        Advance();
        if (!ConsumeToken(TokenId.Into))
        {
            return false;
        }

        if (!ParseQualifiedName2(out QualifiedName2 leftName))
        {
            return false;
        }

        result.Left = leftName;
        if (CurrentTokenId() == TokenId.Under)
        {
            Advance();
            if (!ParseQualifiedName2(out QualifiedName2 rightName))
            {
                return false;
            }

            result.Right = rightName;
        }

        result.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses SET in three shapes. SET SCHEMA [=] name stores the name in Target. SET CURRENT PATH
    /// or SET PATH stores a comma-separated item list in Options. Every other form is read as one
    /// or more comma-separated assignments in Assignments. For `SET PATH = a, b` the type is Path
    /// and Options holds two items. For `SET x = 1, y = 2` the type is VariableAssignment and
    /// Assignments holds two nodes.
    /// </summary>
    private bool ParseSetStatement(out SetStatement2 result)
    {
        result = new SetStatement2(LookAheadToken.TextRange);
        // Consumes SET, which the caller has already matched.
        Advance();
        // SCHEMA is tested first and returns on its own branch, so its name never reaches the
        // path-item or assignment parsing.
        if (CurrentTokenId() == TokenId.Schema)
        {
            Advance();
            result.SetSetType(SetType.Schema);
            if (CurrentTokenId() == TokenId.Equality)
            {
                Advance();
            }

            if (!ParseName(out IdentifierExpression schemaName))
            {
                return false;
            }

            result.Target = schemaName;
            result.EndOffset = Token.EndOffset;
            return true;
        }

        // Only the two path keywords break out of this switch into the shared item-list parsing
        // below. The assignment default returns from inside the switch. Current_Path is a single
        // token id, so CURRENT PATH needs only one Advance.
        switch (CurrentTokenId())
        {
            case TokenId.Current_Path:
                Advance();
                result.SetSetType(SetType.CurrentPath);
                break;
            case TokenId.Path:
                Advance();
                result.SetSetType(SetType.Path);
                break;
            default:
                // Any token that is not SCHEMA or a path keyword is handed to ParseSetAssignment.
                // An unrecognised SET therefore fails inside the assignment rule and not here.
                if (!ParseSetAssignment(out SetAssignmentNode assignment))
                {
                    return false;
                }

                result.Assignments.Add(assignment);
                result.SetSetType(SetType.VariableAssignment);
                // Each comma adds another assignment. A trailing comma fails, because
                // ParseSetAssignment then finds no target.
                while (CurrentTokenId() == TokenId.Comma)
                {
                    Advance();
                    if (!ParseSetAssignment(out SetAssignmentNode nextAssignment))
                    {
                        return false;
                    }

                    result.Assignments.Add(nextAssignment);
                }

                result.EndOffset = Token.EndOffset;
                return true;
        }

        // The equals sign is optional in the path forms, unlike in an assignment, where
        // ParseSetAssignment requires it.
        if (CurrentTokenId() == TokenId.Equality)
        {
            Advance();
        }

        // At least one path item is required. `SET PATH =` followed by nothing fails here.
        if (!ParsePathItem(out PathItem identifier))
        {
            return false;
        }

        result.Options.Add(identifier);
        while (CurrentTokenId() == TokenId.Comma)
        {
            Advance();
            if (!ParsePathItem(out PathItem nextIdentifier))
            {
                return false;
            }

            result.Options.Add(nextIdentifier);
        }

        result.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses one assignment, either `target = value` or `(t1, t2, ...) = value`. In the single
    /// form, Target holds the variable and the type is Single. In the list form, the targets go
    /// into Assignments, Target stays unset and the type is ParenthesizedList. For `x = 1`, Target
    /// is x and Value is 1. For `(a, b) = v`, Assignments holds a and b and Value is v.
    /// </summary>
    private bool ParseSetAssignment(out SetAssignmentNode result)
    {
        result = new SetAssignmentNode(LookAheadToken.TextRange);

        // An opening parenthesis as the first token always selects the list form. A parenthesised
        // single target is therefore parsed as a one-item list.
        if (CurrentTokenId() == TokenId.OpenParen)
        {
            Advance();
            result.SetAssignmentType(SetAssignmentType.ParenthesizedList);
            if (!ParseVariableReference(out VariableDeclarationNode firstName))
            {
                return false;
            }

            result.Assignments.Add(firstName);
            while (CurrentTokenId() == TokenId.Comma)
            {
                Advance();
                if (!ParseVariableReference(out VariableDeclarationNode additionalName))
                {
                    return false;
                }

                result.Assignments.Add(additionalName);
            }

            // The list must be closed before the equals sign. A missing closing parenthesis fails
            // here.
            if (!ConsumeToken(TokenId.CloseParen))
            {
                return false;
            }
        }
        else
        {
            if (!ParseVariableReference(out VariableDeclarationNode singleName))
            {
                return false;
            }

            result.Target = singleName;
            result.SetAssignmentType(SetAssignmentType.Single);
        }

        if (!ConsumeToken(TokenId.Equality))
        {
            return false;
        }

        // The right side is read by ParseDefaultOrExpression and not by ParseOrExpression. It is
        // shared by both target forms.
        if (!ParseDefaultOrExpression(out Expression right))
        {
            return false;
        }

        result.Value = right;
        result.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses a simple CASE expression: `CASE selector WHEN v THEN r ... [ELSE e] END`. Conditions
    /// and Results are parallel lists, and index i of each forms the i-th WHEN/THEN pair. For `CASE
    /// x WHEN 1 THEN 'a' WHEN 2 THEN 'b' ELSE 'c' END`, Selector is x, Conditions is [1, 2],
    /// Results is ['a', 'b'] and ElseResult is 'c'.
    /// </summary>
    private bool ParseCaseClause(out DbSimpleCaseExpression result)
    {
        result = new DbSimpleCaseExpression(LookAheadToken.TextRange);
        // CASE is consumed unchecked, and the selector expression is parsed right after it.
        Advance();
        if (!ParseOrExpression(out Expression caseExpression))
        {
            return false;
        }

        result.Selector = caseExpression;

        // The first WHEN/THEN pair is parsed outside the loop, so at least one pair is required.
        // `CASE x ELSE 1 END` fails here.
        if (!ConsumeToken(TokenId.When))
        {
            return false;
        }

        if (!ParseOrExpression(out Expression whenExpression))
        {
            return false;
        }

        result.Conditions.Add(whenExpression);

        if (!ConsumeToken(TokenId.Then))
        {
            return false;
        }

        if (!ParseOrExpression(out Expression thenExpression))
        {
            return false;
        }

        result.Results.Add(thenExpression);

        // Each further pair appends to both lists together, which keeps their counts equal for any
        // input that parses.
        while (CurrentTokenId() == TokenId.When)
        {
            Advance();
            if (!ParseOrExpression(out Expression loopWhenExpression))
            {
                return false;
            }

            result.Conditions.Add(loopWhenExpression);

            if (!ConsumeToken(TokenId.Then))
            {
                return false;
            }

            if (!ParseOrExpression(out Expression loopThenExpression))
            {
                return false;
            }

            result.Results.Add(loopThenExpression);
        }

        // ELSE is optional. Without it, ElseResult stays unset.
        if (CurrentTokenId() == TokenId.Else)
        {
            Advance();
            if (!ParseOrExpression(out Expression elseExpression))
            {
                return false;
            }

            result.ElseResult = elseExpression;
        }

        // END is required. A missing END fails the whole expression, even when every pair parsed.
        if (!ConsumeToken(TokenId.End))
        {
            return false;
        }

        result.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses a function-like expression. Special-register forms are CURRENT followed by a register
    /// keyword, SESSION_USER, SYSTEM_USER and USER; they take no parentheses and are flagged. ANY
    /// is delegated to ParseInValueList. Every other start is read as a qualified name followed by
    /// a parenthesised, comma-separated argument list, which may be empty. For `s.f(1, x)`,
    /// FunctionName is s.f and Parameters is [1, x]. For `f()`, Parameters is empty.
    /// </summary>
    private bool ParseFunctionCall(out ExpressionBase2 result)
    {
        // result stays null on every early failure. Callers must rely on the returned bool and not
        // on the out value.
        result = null;
        Token currentToken = LookAheadToken;
        // The start offset is saved before anything is consumed. The default branch then builds
        // its range from here with RangeFrom.
        int startOffset = currentToken.StartOffset;
        QualifiedName2 identifier;
        switch (CurrentTokenId())
        {
            case TokenId.Current:
                Advance();
                // SpecialRegisterTokenBits is indexed by token id, and a nonzero entry means the
                // token may follow CURRENT. On a miss the rule fails with CURRENT already
                // consumed.
                if (SpecialRegisterTokenBits[(int)LookAheadToken.Id] != 0)
                {
                    Advance();
                }
                else
                {
                    return false;
                }

                // The name and range come from the relative token span given to TokenRange and
                // CreateFromTokenSpan. They are not parsed as a qualified name.
                Db2StandardFunctionExpression register = new Db2StandardFunctionExpression(TokenRange(-1, 0))
                {
                    FunctionName = QualifiedName2.CreateFromTokenSpan(this, -1, 0)
                };
                // The keyword-only forms are flagged. The parenthesised default form never calls
                // SetFlagged.
                register.SetFlagged(true);
                result = register;
                // Returns immediately, so the EndOffset update at the end of the method is skipped
                // for this case. The node keeps the range it was built with.
                return true;
            case TokenId.Session_User:
                Advance();
                Db2StandardFunctionExpression sessionUser = new Db2StandardFunctionExpression(TokenRange(-1, 0))
                {
                    FunctionName = QualifiedName2.CreateFromCurrentToken(this)
                };
                sessionUser.SetFlagged(true);
                result = sessionUser;
                break;
            case TokenId.System_User:
                Advance();
                Db2StandardFunctionExpression systemUser = new Db2StandardFunctionExpression(TokenRange(-1, 0))
                {
                    FunctionName = QualifiedName2.CreateFromCurrentToken(this)
                };
                systemUser.SetFlagged(true);
                result = systemUser;
                break;
            case TokenId.User:
                Advance();
                Db2StandardFunctionExpression user = new Db2StandardFunctionExpression(TokenRange(-1, 0))
                {
                    FunctionName = QualifiedName2.CreateFromCurrentToken(this)
                };
                user.SetFlagged(true);
                result = user;
                break;
            case TokenId.Any:
                // ANY is not consumed here. ParseInValueList starts at it, and its InPredicate3
                // node becomes the result.
                if (!ParseInValueList(out InPredicate3 anyCall))
                {
                    return false;
                }

                result = anyCall;
                break;
            default:
                // When no qualified name can be parsed, a name is built with
                // QualifiedName2.CreateFromSemantic instead of failing. Parsing then goes on to
                // require the opening parenthesis.
                if (!ParseQualifiedName2(out identifier))
                {
                    identifier = QualifiedName2.CreateFromSemantic(this);
                }

                Db2StandardFunctionExpression function = new Db2StandardFunctionExpression(RangeFrom(startOffset))
                {
                    FunctionName = identifier
                };
                // Every non-keyword call needs parentheses. A bare name that is not a special
                // register fails here.
                if (!ConsumeToken(TokenId.OpenParen))
                {
                    return false;
                }

                // The argument list is entered only when the next token can start an expression.
                // That means a token marked in FirstTokenBitsC, EXISTS followed by an opening
                // parenthesis, a non-reserved word, or the start of a type. Otherwise only the
                // closing parenthesis is accepted, which is how `f()` parses.
                if (FirstTokenBitsC[(int)LookAheadToken.Id] != 0
                    || LookAheadSequence(new[] { TokenId.Exists, TokenId.OpenParen })
                    || IsNonReservedWord() || IsTypeStart())
                {
                    Expression expression;
                    if (!ParseOrExpression(out expression))
                    {
                        return false;
                    }

                    function.Parameters.Add(expression);
                    // Arguments are comma-separated. A trailing comma before the closing
                    // parenthesis fails, because ParseOrExpression finds no operand.
                    while (CurrentTokenId() == TokenId.Comma)
                    {
                        Advance();
                        Expression loopExpression;
                        if (!ParseOrExpression(out loopExpression))
                        {
                            return false;
                        }

                        function.Parameters.Add(loopExpression);
                    }
                }

                if (!ConsumeToken(TokenId.CloseParen))
                {
                    return false;
                }

                result = function;
                break;
        }

        // Every path that breaks out of the switch has set result, so this line covers all forms
        // except the CURRENT register, which returned earlier.
        result.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses a table constraint: optional `CONSTRAINT name`, then PRIMARY KEY or UNIQUE with a
    /// column list, CHECK with a parenthesised condition, or a foreign key, then optional
    /// constraint options. For `CONSTRAINT pk PRIMARY KEY (a, b)`, Name is pk, the type is
    /// PrimaryKey and KeyColumns is [a, b]. `UNIQUE (c)` leaves Name unset and gives type Unique
    /// with KeyColumns [c].
    /// </summary>
    private bool ParseTableConstraint(out TableConstraintNode2 result)
    {
        Token startToken = LookAheadToken;
        result = new TableConstraintNode2(startToken.TextRange);
        IdentifierExpression constraintName;
        // Without a CONSTRAINT prefix, Name stays unset and the constraint kind is read straight
        // away.
        if (CurrentTokenId() == TokenId.Constraint)
        {
            Advance();
            if (!ParseName(out constraintName))
            {
                return false;
            }

            result.Name = constraintName;
        }

        switch (CurrentTokenId())
        {
            case TokenId.Primary:
            case TokenId.Unique:
                // PRIMARY and UNIQUE share one outer case so they can share the column-list
                // parsing below. The inner switch only picks the type and, for PRIMARY, requires
                // KEY.
                switch (CurrentTokenId())
                {
                    case TokenId.Primary:
                        Advance();
                        if (!ConsumeToken(TokenId.Key))
                        {
                            return false;
                        }

                        result.SetConstraintType(TableConstraintType.PrimaryKey);
                        break;
                    case TokenId.Unique:
                        Advance();
                        result.SetConstraintType(TableConstraintType.Unique);
                        break;
                    default: return false;
                }

                if (!ConsumeToken(TokenId.OpenParen))
                {
                    return false;
                }

                // At least one key column is required. `UNIQUE ()` fails at ParseIdentifier.
                if (!ParseIdentifier(out IdentifierExpression firstName))
                {
                    return false;
                }

                result.KeyColumns.Add(firstName);
                while (CurrentTokenId() == TokenId.Comma)
                {
                    Advance();
                    if (!ParseIdentifier(out IdentifierExpression nextName))
                    {
                        return false;
                    }

                    result.KeyColumns.Add(nextName);
                }

                if (!ConsumeToken(TokenId.CloseParen))
                {
                    return false;
                }

                break;
            // The parentheses around a CHECK condition are consumed here. ParseCheckConstraint
            // sees only the inner condition.
            case TokenId.Check:
                Advance();
                result.SetConstraintType(TableConstraintType.Check);
                if (!ConsumeToken(TokenId.OpenParen))
                {
                    return false;
                }

                if (!ParseCheckConstraint(out CheckConstraint2 check))
                {
                    return false;
                }

                result.CheckCondition = check;
                if (!ConsumeToken(TokenId.CloseParen))
                {
                    return false;
                }

                break;
            case TokenId.Foreign:
                // FOREIGN is not consumed here. ParseForeignKey starts at it, and the type is set
                // only after it succeeds.
                if (!ParseForeignKey(out ForeignKeyNode reference))
                {
                    return false;
                }

                result.ColumnsAndReference = reference;
                result.SetConstraintType(TableConstraintType.ForeignKey);
                break;
            // Any other keyword fails. If a CONSTRAINT name was already parsed, the name and the
            // cursor stay advanced past it.
            default: return false;
        }

        // ConstraintOptionTokenBits is indexed by token id, and a nonzero entry starts the
        // trailing options. They are read by ParseStatementBlock and stored in Options. Without
        // such a token, Options stays unset.
        if (ConstraintOptionTokenBits[(int)LookAheadToken.Id] != 0)
        {
            if (!ParseStatementBlock(out ConstraintOptions attribute))
            {
                return false;
            }

            result.Options = attribute;
        }

        result.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Skips the leading token unchecked, then reads an optional FROM and a boundary. The boundary
    /// is either a parenthesised, comma-separated list of boundary values or a single value. It may
    /// be followed by EXCLUSIVE or INCLUSIVE. For `&lt;keyword&gt; FROM (1, 'a') INCLUSIVE`, Items
    /// is [1, 'a'] and the enabled flag is set. For `&lt;keyword&gt; 100 EXCLUSIVE`, Items is [100]
    /// and the required flag is set.
    /// </summary>
    private bool ParseRangeSpec(out FlaggedListNode3 result)
    {
        Token currentToken = LookAheadToken;
        result = new FlaggedListNode3(currentToken.TextRange);
        Advance();
        if (CurrentTokenId() == TokenId.From)
        {
            Advance();
        }

        // An opening parenthesis always selects the list form, so a parenthesised single value
        // becomes a one-item list.
        if (CurrentTokenId() == TokenId.OpenParen)
        {
            Advance();
            if (!ParseBoundaryValueSpec(out BoundarySpecItemNode firstBoundary))
            {
                return false;
            }

            result.Items.Add(firstBoundary);
            while (CurrentTokenId() == TokenId.Comma)
            {
                Advance();
                if (!ParseBoundaryValueSpec(out BoundarySpecItemNode nextBoundary))
                {
                    return false;
                }

                result.Items.Add(nextBoundary);
            }

            if (!ConsumeToken(TokenId.CloseParen))
            {
                return false;
            }
        }
        else if (FirstTokenBitsA[(int)LookAheadToken.Id] != 0
            || LookAheadSequence(new[] { TokenId.Exists, TokenId.OpenParen })
            || IsNonReservedWord() || IsTypeStart())
        {
            if (!ParseBoundaryValueSpec(out BoundarySpecItemNode boundary))
            {
                return false;
            }

            result.Items.Add(boundary);
        }
        else
        {
            return false;
        }

        // EXCLUSIVE and INCLUSIVE are optional and mutually exclusive here. When neither is
        // present, both flags keep their initial state, and any other token is left for the
        // caller.
        switch (CurrentTokenId())
        {
            case TokenId.Exclusive:
                Advance();
                result.SetRequired(true);
                break;
            case TokenId.Inclusive:
                Advance();
                result.SetEnabled(true);
                break;
        }

        result.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Skips the leading token unchecked, then requires SQLSTATE, with an optional VALUE word, and
    /// an expression stored in Head. An optional SQLCODE may follow with one or more
    /// comma-separated expressions stored in Items. For `&lt;keyword&gt; SQLSTATE VALUE x SQLCODE
    /// y, z`, Head is x and Items is [y, z]. Without SQLCODE, Items stays empty.
    /// </summary>
    private bool ParseGetDiagnostics(out ExpressionListNode result)
    {
        result = new ExpressionListNode(LookAheadToken.TextRange);
        Advance();
        if (!ConsumeToken(TokenId.Sqlstate))
        {
            return false;
        }

        if (CurrentTokenId() == TokenId.Value)
        {
            Advance();
        }

        if (!ParseOrExpression(out Expression stateValue))
        {
            return false;
        }

        result.Head = stateValue;
        // The SQLCODE values exist only after the SQLSTATE value, so this clause cannot appear on
        // its own.
        if (CurrentTokenId() == TokenId.Sqlcode)
        {
            Advance();
            if (!ParseOrExpression(out Expression codeValue))
            {
                return false;
            }

            result.Items.Add(codeValue);
            while (CurrentTokenId() == TokenId.Comma)
            {
                Advance();
                if (!ParseOrExpression(out Expression nextCodeValue))
                {
                    return false;
                }

                result.Items.Add(nextCodeValue);
            }
        }

        result.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses one statement, either labelled or chosen by its leading keyword, then consumes an
    /// optional trailing semicolon. Most keywords are handed to a sub-rule that starts at that
    /// keyword. GO is handled inline. SIGNAL and RESIGNAL share ParseSignalStatement. A token that
    /// matches no keyword is parsed as a fullselect when FullSelectTokenBits marks it; otherwise
    /// the statement fails. For `COMMIT;`, ParseWorkHold reads COMMIT, then the semicolon is
    /// consumed and the statement ends at it.
    /// </summary>
    private bool ParseStatement(out Statement result)
    {
        result = null;
        Token currentToken;
        bool conditionResult;
        // A label is a non-reserved word whose following token is a colon. The check runs before
        // keyword dispatch, so `loop1: LOOP ...` is handled by ParseLabeledStatement. A
        // non-reserved word without a colon falls through to the switch.
        if (IsNonReservedWord() && IsSecondTokenId(TokenId.Colon))
        {
            Statement statement;
            if (!ParseLabeledStatement(out statement))
            {
                return false;
            }

            result = statement;
        }
        else
        {
            switch (CurrentTokenId())
            {
                case TokenId.Create:
                    Statement createStatement;
                    if (!ParseCreateStatement(out createStatement))
                    {
                        return false;
                    }

                    result = createStatement;
                    break;
                case TokenId.Grant:
                    GrantStatement grantStatement;
                    if (!ParseGrantStatement(out grantStatement))
                    {
                        return false;
                    }

                    result = grantStatement;
                    break;
                case TokenId.Revoke:
                    GrantStatementNode revokeStatement;
                    if (!ParseRevokeStatement(out revokeStatement))
                    {
                        return false;
                    }

                    result = revokeStatement;
                    break;
                case TokenId.Transfer:
                    TransferStatement transferOfOwnershipStatement;
                    if (!ParseTransferStatement(out transferOfOwnershipStatement))
                    {
                        return false;
                    }

                    result = transferOfOwnershipStatement;
                    break;
                case TokenId.Go:
                    // GO takes no operands. It is consumed and the batch-terminator node covers
                    // exactly that token.
                    Advance();
                    currentToken = Token;
                    result = new BatchTerminatorStatement(currentToken.TextRange);
                    break;
                case TokenId.Comment:
                    CommentStatement comment;
                    if (!ParseCommentStatement(out comment))
                    {
                        return false;
                    }

                    result = comment;
                    break;
                case TokenId.Set:
                    SetStatement2 setStack;
                    if (!ParseSetStatement(out setStack))
                    {
                        return false;
                    }

                    result = setStack;
                    break;
                case TokenId.Begin:
                    CompoundStatement9 compoundStatement;
                    if (!ParseCompoundStatement(out compoundStatement))
                    {
                        return false;
                    }

                    result = compoundStatement;
                    break;
                case TokenId.If:
                    DbIfStatement ifStatement;
                    if (!ParseIfStatement(out ifStatement))
                    {
                        return false;
                    }

                    result = ifStatement;
                    break;
                case TokenId.Case:
                    CaseStatement3 statement;
                    if (!ParseCaseStatement(out statement))
                    {
                        return false;
                    }

                    result = statement;
                    break;
                case TokenId.While:
                    WhileNode whileStatement;
                    if (!ParseWhileStatement(out whileStatement))
                    {
                        return false;
                    }

                    result = whileStatement;
                    break;
                case TokenId.Loop:
                    LoopNode loopStatement;
                    if (!ParseLoopStatement(out loopStatement))
                    {
                        return false;
                    }

                    result = loopStatement;
                    break;
                case TokenId.Repeat:
                    RepeatStatement repeatStatement;
                    if (!ParseRepeatStatement(out repeatStatement))
                    {
                        return false;
                    }

                    result = repeatStatement;
                    break;
                case TokenId.For:
                    ForLoopStatement2 statement2;
                    if (!ParseForStatement(out statement2))
                    {
                        return false;
                    }

                    result = statement2;
                    break;
                case TokenId.Leave:
                    LeaveStatement leaveStatement;
                    if (!ParseNameTarget(out leaveStatement))
                    {
                        return false;
                    }

                    result = leaveStatement;
                    break;
                case TokenId.Iterate:
                    Db2GotoStatement iterateStatement;
                    if (!ParseOwnerClause(out iterateStatement))
                    {
                        return false;
                    }

                    result = iterateStatement;
                    break;
                case TokenId.Goto:
                    GotoNode gotoStatement;
                    if (!ParseLeaveStatement(out gotoStatement))
                    {
                        return false;
                    }

                    result = gotoStatement;
                    break;
                case TokenId.Return:
                    ReturnStatementNode2 returnStatement;
                    if (!ParseExpressionSource(out returnStatement))
                    {
                        return false;
                    }

                    result = returnStatement;
                    break;
                default:
                    // SIGNAL and RESIGNAL are tested before the second keyword switch. Both go to
                    // ParseSignalStatement, which starts at whichever keyword is present.
                    conditionResult = CurrentTokenId() == TokenId.Resignal || CurrentTokenId() == TokenId.Signal;
                    if (conditionResult)
                    {
                        SignalNode signalResignalStatement;
                        if (!ParseSignalStatement(out signalResignalStatement))
                        {
                            return false;
                        }

                        result = signalResignalStatement;
                        break;
                    }

                    // This second switch covers the remaining statement keywords. Its order
                    // relative to the first switch does not matter, because each keyword appears
                    // in only one case.
                    switch (CurrentTokenId())
                    {
                        case TokenId.Declare:
                            DeclareStatement declareVariable;
                            if (!ParseDeclareStatement(out declareVariable))
                            {
                                return false;
                            }

                            result = declareVariable;
                            break;
                        case TokenId.Get:
                            GetDiagnosticsStatement getDiagnosticsStatement;
                            if (!ParseGetDiagnostics(out getDiagnosticsStatement))
                            {
                                return false;
                            }

                            result = getDiagnosticsStatement;
                            break;
                        case TokenId.Open:
                            OpenCursorStatement openStatement;
                            if (!ParseProcedureCall(out openStatement))
                            {
                                return false;
                            }

                            result = openStatement;
                            break;
                        case TokenId.Fetch:
                            FetchCursorStatement fetchStatement;
                            if (!ParseIntoClause(out fetchStatement))
                            {
                                return false;
                            }

                            result = fetchStatement;
                            break;
                        case TokenId.Close:
                            CloseCursorStatement closeStatement;
                            if (!ParseDropTarget(out closeStatement))
                            {
                                return false;
                            }

                            result = closeStatement;
                            break;
                        case TokenId.Prepare:
                            PrepareStatement prepareStatement;
                            if (!ParseDataImportClause(out prepareStatement))
                            {
                                return false;
                            }

                            result = prepareStatement;
                            break;
                        case TokenId.Execute:
                            DynamicSqlStatement executeStatement;
                            if (!ParseExecuteStatement(out executeStatement))
                            {
                                return false;
                            }

                            result = executeStatement;
                            break;
                        case TokenId.Describe:
                            DescribeStatement describeStatement;
                            if (!ParseDescribeStatement(out describeStatement))
                            {
                                return false;
                            }

                            result = describeStatement;
                            break;
                        case TokenId.Commit:
                            CommitTransactionStatement commitStatement;
                            if (!ParseWorkHold(out commitStatement))
                            {
                                return false;
                            }

                            result = commitStatement;
                            break;
                        case TokenId.Rollback:
                            RollbackTranStatement rollbackStatement;
                            if (!ParseRollbackStatement(out rollbackStatement))
                            {
                                return false;
                            }

                            result = rollbackStatement;
                            break;
                        case TokenId.Savepoint:
                            Parser.TSQL.Base.SavepointStatement savepointStatement;
                            if (!ParseSavepointStatement(out savepointStatement))
                            {
                                return false;
                            }

                            result = savepointStatement;
                            break;
                        case TokenId.Release:
                            ReleaseStatement releaseSavepointStatement;
                            if (!ParseReleaseStatement(out releaseSavepointStatement))
                            {
                                return false;
                            }

                            result = releaseSavepointStatement;
                            break;
                        case TokenId.Lock:
                            LockStatement lockTableStatement;
                            if (!ParseLockStatement(out lockTableStatement))
                            {
                                return false;
                            }

                            result = lockTableStatement;
                            break;
                        case TokenId.Connect:
                            ConditionalStatement4 connectStatement;
                            if (!ParseResetOrSetUser(out connectStatement))
                            {
                                return false;
                            }

                            result = connectStatement;
                            break;
                        case TokenId.Disconnect:
                            DisconnectNode disconnectStatement;
                            if (!ParseDisconnectStatement(out disconnectStatement))
                            {
                                return false;
                            }

                            result = disconnectStatement;
                            break;
                        case TokenId.Terminate:
                            EmptyStatement2 terminateStatement;
                            if (!ParseKeywordOnly(out terminateStatement))
                            {
                                return false;
                            }

                            result = terminateStatement;
                            break;
                        case TokenId.Alter:
                            Statement alter;
                            if (!ParseCreateTableStatement(out alter))
                            {
                                return false;
                            }

                            result = alter;
                            break;
                        case TokenId.Drop:
                            DropObjectStatement dropStatement;
                            if (!ParseDropStatement(out dropStatement))
                            {
                                return false;
                            }

                            result = dropStatement;
                            break;
                        case TokenId.Truncate:
                            TruncateStatement2 truncateStatement;
                            if (!ParseTruncateStatement(out truncateStatement))
                            {
                                return false;
                            }

                            result = truncateStatement;
                            break;
                        case TokenId.Rename:
                            RenameStatement renameStatement;
                            if (!ParseRenameStatement(out renameStatement))
                            {
                                return false;
                            }

                            result = renameStatement;
                            break;
                        case TokenId.Insert:
                            InsertStatement2 insertStatement;
                            if (!ParseInsertStatement(out insertStatement))
                            {
                                return false;
                            }

                            result = insertStatement;
                            break;
                        case TokenId.Update:
                            Db2UpdateStatement updateStatement;
                            if (!ParseUpdateStatement(out updateStatement))
                            {
                                return false;
                            }

                            result = updateStatement;
                            break;
                        case TokenId.Delete:
                            DeleteStatement2 deleteStatement;
                            if (!ParseDeleteStatement(out deleteStatement))
                            {
                                return false;
                            }

                            result = deleteStatement;
                            break;
                        case TokenId.Merge:
                            MergeStatement4 mergeStatement;
                            if (!ParseMergeStatement(out mergeStatement))
                            {
                                return false;
                            }

                            result = mergeStatement;
                            break;
                        case TokenId.Call:
                            ProcedureCallStatement callStatement;
                            if (!ParseSpecifiedNameList(out callStatement))
                            {
                                return false;
                            }

                            result = callStatement;
                            break;
                        // A leading WITH goes to ParseStatementWithPrefix and not to the
                        // fullselect fallback.
                        case TokenId.With:
                            Statement cte;
                            if (!ParseStatementWithPrefix(out cte))
                            {
                                return false;
                            }

                            result = cte;
                            break;
                        default:
                            // The fullselect fallback comes last, so any keyword listed above
                            // takes precedence over it. A token not marked in FullSelectTokenBits
                            // fails the statement without being consumed.
                            conditionResult = FullSelectTokenBits[(int)LookAheadToken.Id] != 0;
                            if (conditionResult)
                            {
                                SubquerySelectStatement2 routine;
                                if (!ParseExpressionStatement(out routine))
                                {
                                    return false;
                                }

                                result = routine;
                            }
                            else
                            {
                                return false;
                            }

                            break;
                    }

                    break;
            }
        }

        // The semicolon is optional. A statement without one is accepted and ends at its own last
        // token. With one, the statement range grows to include it.
        conditionResult = CurrentTokenId() == TokenId.Semicolon;
        if (conditionResult)
        {
            Advance();
            result.EndOffset = Token.EndOffset;
        }

        result.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Collects statements until the next token is END, as tested by LookAheadIs2. END itself is
    /// not consumed, so the caller must consume it. If END comes first, the list is empty. The
    /// first failing statement stops the loop and returns false, with the statements parsed so far
    /// still in result.
    /// </summary>
    private bool ParseStatementList(out List<Statement> result)
    {
        result = new List<Statement>();
        while (!LookAheadIs2(TokenId.End))
        {
            Statement statement;
            if (!ParseStatement(out statement))
            {
                return false;
            }

            result.Add(statement);
        }

        return true;
    }

    /// <summary>
    /// Consumes exactly one token of any kind and wraps its text and range in a StringLiteralNode.
    /// It always returns true, so the caller must check the token id before calling.
    /// </summary>
    private bool ParseHostVariable(out StringLiteralNode result)
    {
        result = null;
        Advance();
        result = new StringLiteralNode(TokenText, Token.TextRange);
        result.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses one query block: SELECT with optional ALL or DISTINCT, the select list, then optional
    /// INTO, FROM, WHERE, GROUP and HAVING in that fixed order. For `SELECT DISTINCT a, b FROM t
    /// WHERE a &gt; 1`, the distinct flag is set, SelectList holds a and b, From holds t and Where
    /// holds `a &gt; 1`. A clause written out of order ends the block at that keyword and is left
    /// for the caller.
    /// </summary>
    private bool ParseQuerySpecification(out SelectBlockNode result)
    {
        Token currentToken = LookAheadToken;
        result = new SelectBlockNode(currentToken.TextRange);
        // Consumes SELECT unchecked.
        Advance();

        // ALL is consumed without changing the node, so `SELECT ALL a` and `SELECT a` give the
        // same node. Only DISTINCT sets a flag. Any other token leaves this switch untouched and
        // goes straight to the select list.
        switch (CurrentTokenId())
        {
            case TokenId.All:
            case TokenId.Distinct:
                switch (CurrentTokenId())
                {
                    case TokenId.All:
                        Advance();
                        break;
                    case TokenId.Distinct:
                        Advance();
                        result.SetDistinct(true);
                        break;
                    default: return false;
                }
                break;
        }

        if (!ParseItemList(out SelectListNode selectList))
        {
            return false;
        }

        result.SelectList = selectList;
        // INTO takes a qualified name here, stored in Into.
        if (CurrentTokenId() == TokenId.Into)
        {
            Advance();
            if (!ParseQualifiedName2(out QualifiedName2 otherTable))
            {
                return false;
            }

            result.Into = otherTable;
        }

        // FROM, WHERE and GROUP are left unconsumed for their sub-rules. FROM goes to
        // ParseGroupByClause, WHERE to ParseAssignedValue and GROUP to ParseValueList. HAVING is
        // consumed here, and its condition is a plain OR-level expression.
        if (CurrentTokenId() == TokenId.From)
        {
            if (!ParseGroupByClause(out FromClause2 fromClause))
            {
                return false;
            }

            result.From = fromClause;
        }

        if (CurrentTokenId() == TokenId.Where)
        {
            if (!ParseAssignedValue(out WhereClauseNode whereClause))
            {
                return false;
            }

            result.Where = whereClause;
        }

        if (CurrentTokenId() == TokenId.Group)
        {
            if (!ParseValueList(out GroupByStatement groupByClause))
            {
                return false;
            }

            result.GroupBy = groupByClause;
        }

        if (CurrentTokenId() == TokenId.Having)
        {
            Advance();
            if (!ParseOrExpression(out Expression having))
            {
                return false;
            }

            result.Having = having;
        }

        // Sets EndOffset through a local alias of result. The effect is the same as in the other
        // rules: the block ends at the last consumed token.
        SelectBlockNode id = result;
        currentToken = Token;
        id.EndOffset = currentToken.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses a definition read by ParseWrapperNode into Left, then an optional parenthesised list
    /// read by ParseKeyList into Right, then an optional EXTEND word that sets the private flag.
    /// For `&lt;definition&gt; (a, b) EXTEND`, Left and Right are both filled and the flag is set.
    /// Without the parenthesis, Right stays unset.
    /// </summary>
    private bool ParseTableExpression(out PairedOptionNode result)
    {
        result = new PairedOptionNode(LookAheadToken.TextRange);
        if (!ParseWrapperNode(out WrapperNode cteDefinition))
        {
            return false;
        }

        result.Left = cteDefinition;
        if (CurrentTokenId() == TokenId.OpenParen)
        {
            Advance();
            if (!ParseKeyList(out StatementListNode columnList))
            {
                return false;
            }

            result.Right = columnList;
            // Once the opening parenthesis is consumed, a closing parenthesis must follow the
            // list, or the rule fails.
            if (!ConsumeToken(TokenId.CloseParen))
            {
                return false;
            }
        }

        if (CurrentTokenId() == TokenId.Extend)
        {
            Advance();
            result.SetIsPrivate(true);
        }

        result.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Skips the leading token unchecked, then reads one or more comma-separated partition ranges
    /// and a closing parenthesis. Next come ALLOW or DISALLOW, which is required, then OVERFLOW,
    /// then an optional PCTFREE expression. For `... p1 STARTING 1 ENDING 10, p2 STARTING 11 ENDING
    /// 20) DISALLOW OVERFLOW PCTFREE 10`, Options holds two ranges, the type is DisallowOverflow
    /// and Expression is 10.
    /// </summary>
    private bool ParseStorageClause(out OverflowClauseNode result)
    {
        result = new OverflowClauseNode(LookAheadToken.TextRange);
        Advance();
        if (!ParsePartitionRange(out BetweenExpressionNode range))
        {
            return false;
        }

        result.Options.Add(range);
        // Each comma must be followed by a complete range. A trailing comma fails in
        // ParsePartitionRange at the name.
        while (CurrentTokenId() == TokenId.Comma)
        {
            Advance();
            if (!ParsePartitionRange(out BetweenExpressionNode loopRange))
            {
                return false;
            }

            result.Options.Add(loopRange);
        }

        if (!ConsumeToken(TokenId.CloseParen))
        {
            return false;
        }

        // The overflow choice is not optional. A closing parenthesis followed by anything other
        // than ALLOW or DISALLOW fails the clause.
        switch (CurrentTokenId())
        {
            case TokenId.Allow:
                Advance();
                result.SetOverflowType(OverflowType.AllowOverflow);
                break;
            case TokenId.Disallow:
                Advance();
                result.SetOverflowType(OverflowType.DisallowOverflow);
                break;
            default: return false;
        }

        if (!ConsumeToken(TokenId.Overflow))
        {
            return false;
        }

        // Without PCTFREE, Expression stays unset and the clause ends at OVERFLOW.
        if (CurrentTokenId() == TokenId.Pctfree)
        {
            Advance();
            if (!ParseOrExpression(out Expression pctFrees))
            {
                return false;
            }

            result.Expression = pctFrees;
        }

        result.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Skips the leading token unchecked, then reads an opening parenthesis, a qualified function
    /// name stored in First, and a parenthesised argument list with at least one expression stored
    /// in Values. An optional CARDINALITY clause stored in Second and a final closing parenthesis
    /// follow. For `&lt;keyword&gt;(s.f(1, 2))`, First is s.f and Values is [1, 2]. Unlike
    /// ParseFunctionCall, an empty argument list fails here.
    /// </summary>
    private bool ParseUnnestClause(out ValueListNode2 result)
    {
        result = new ValueListNode2(LookAheadToken.TextRange);
        Advance();
        if (!ConsumeToken(TokenId.OpenParen))
        {
            return false;
        }

        if (!ParseQualifiedName2(out QualifiedName2 functionName))
        {
            return false;
        }

        result.First = functionName;
        if (!ConsumeToken(TokenId.OpenParen))
        {
            return false;
        }

        if (!ParseOrExpression(out Expression value))
        {
            return false;
        }

        result.Values.Add(value);
        while (CurrentTokenId() == TokenId.Comma)
        {
            Advance();
            if (!ParseOrExpression(out Expression nextValue))
            {
                return false;
            }

            result.Values.Add(nextValue);
        }

        // This closing parenthesis closes the argument list. The one after the cardinality check
        // closes the outer opening parenthesis, so both parentheses are required.
        if (!ConsumeToken(TokenId.CloseParen))
        {
            return false;
        }

        // CARDINALITY is left for ParseCardinality to consume. It can appear only after the
        // argument list and before the outer closing parenthesis.
        if (CurrentTokenId() == TokenId.Cardinality)
        {
            if (!ParseCardinality(out UdfCardinalityNode cardinality))
            {
                return false;
            }

            result.Second = cardinality;
        }

        if (!ConsumeToken(TokenId.CloseParen))
        {
            return false;
        }

        result.EndOffset = Token.EndOffset;
        return true;
    }
}
