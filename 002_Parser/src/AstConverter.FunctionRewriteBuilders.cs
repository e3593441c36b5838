/*
 * Rewrites parsed non-standard function calls into standard expression trees, and maps goto, grant
 * and group-by statements between the Omni types and the Parser.TSQL types. Each Build helper
 * checks the call's argument count and shape with a pattern and returns null when they do not fit;
 * otherwise it assembles CASE expressions, subqueries, casts, binary operators or other calls from
 * the arguments. Every new node reuses the source call's TextRange. Several helpers share the
 * builders BuildSearchedCase, CreateFromClause and BuildSingleArgFromClause. All function, column
 * and alias names come from StringResolver rather than literals.
 */
using System;
using System.Linq;
using Parser.Base;
using Parser.Omni;
using Parser.Omni.Ast;

internal partial class AstConverter
{
    #region Built-in Functions

    /// <summary>
    /// Needs exactly two non-null arguments a and b. It yields CASE WHEN (a = b) OR (a IS NULL AND
    /// b IS NULL) THEN 1 ELSE 0, so two NULLs give 1 where plain equality would give NULL.
    /// </summary>
    private static Expression BuildNullSafeEquals(StandardFunctionExpression s)
    {
        var rt = s.TextRange;
        if (s.Parameters is [{ Expression: { } a }, { Expression: { } b }])
        {
            var eq = new BinaryExpression(rt)
            {
                LeftExpression = a,
                RightExpression = b,
                OperatorType = OperatorType.Equality,
            };
            // Both IsNull nodes and the equality share the same argument nodes, so the result tree
            // refers to a and b more than once.
            var both = new BinaryExpression(rt)
            {
                LeftExpression = new IsNullExpression(rt) { Expression = a },
                RightExpression = new IsNullExpression(rt) { Expression = b },
                OperatorType = OperatorType.And,
            };
            var combined = new BinaryExpression(rt)
            {
                LeftExpression = eq,
                RightExpression = both,
                OperatorType = OperatorType.Or,
            };
            return BuildSearchedCase(combined, rt);
        }

        return null;
    }

    /// <summary>
    /// For one argument d it produces outer(inner(name, d), integer literal), where the caller's
    /// name becomes a FullName and is the first argument of the inner call. Any other argument
    /// count gives null.
    /// </summary>
    private static Expression BuildQualifiedFunctionCall(StandardFunctionExpression s, string name)
    {
        if (s.Parameters is [{ Expression: { } d }])
        {
            var inner = StandardFunctionExpression.Build(StringResolver.GetString(-322439045), [
                FullName.Build(name),
                d,
            ]);
            return StandardFunctionExpression.Build(StringResolver.GetString(-322439062), [inner, new IntegerLiteral(StringResolver.GetString(-322439071), s.TextRange)]);
        }

        return null;
    }

    /// <summary>
    /// For one argument v it yields call(FullName, string literal, v) % integer literal. The
    /// FullName text is the same resolved string that UnquoteAndUpper returns by default.
    /// </summary>
    private static Expression BuildModuloOfFunction(StandardFunctionExpression s)
    {
        var rt = s.TextRange;
        if (s.Parameters is [{ Expression: { } value }])
        {
            var call = StandardFunctionExpression.Build(StringResolver.GetString(-322564569), [
                FullName.Build(StringResolver.GetString(-322564522)),
                new StringLiteral(StringResolver.GetString(-322438247), rt),
                value,
            ]);
            return new BinaryExpression(rt)
            {
                LeftExpression = call,
                RightExpression = new IntegerLiteral(StringResolver.GetString(-322438268), rt),
                OperatorType = OperatorType.Modulo,
            };
        }

        return null;
    }

    /// <summary>
    /// For one argument it builds a CASE with two WHENs, each an IN test against six resolved
    /// strings: the first list gives 1 and the second gives 0. ElseResult is null, so a value in
    /// neither list makes the CASE return SQL NULL.
    /// </summary>
    private Expression BuildSearchedCaseFromArgument(StandardFunctionExpression s)
    {
        var builder = new InPredicateBuilder();
        // Both IN predicates come from the one builder, and its expression and range are assigned
        // before either predicate is built.
        if (s.Parameters is [{ Expression: { } a }])
        {
            builder.expression = a;
            builder.range = s.TextRange;
            return new SearchedCaseExpression(builder.range)
            {
                Expressions =
                [
                    builder.BuildInPredicate([
                        StringResolver.GetString(-322527991),
                        StringResolver.GetString(-322438212),
                        StringResolver.GetString(-322529662),
                        StringResolver.GetString(-322438220),
                        StringResolver.GetString(-322525934),
                        StringResolver.GetString(-322539946),
                    ]),
                    builder.BuildInPredicate([
                        StringResolver.GetString(-322523257),
                        StringResolver.GetString(-322438228),
                        StringResolver.GetString(-322526474),
                        StringResolver.GetString(-322438236),
                        StringResolver.GetString(-322525755),
                        StringResolver.GetString(-322505773),
                    ]),
                ],
                Results = [
                    LiteralFactory.CreateIntegerOne(builder.range),
                    LiteralFactory.CreateIntegerZero(builder.range),
                ],
                ElseResult = null,
            };
        }

        return null;
    }

    /// <summary>
    /// Only the first argument is cast to Date. The `..` pattern accepts any number of further
    /// arguments and drops them; no arguments gives null.
    /// </summary>
    private static Expression BuildDateCast(StandardFunctionExpression s)
    {
        if (s.Parameters is [{ Expression: { } a }, ..])
        {
            return new CastFunction(s.TextRange)
            {
                Expression = a,
                DataType = new(s.TextRange) { Type = OmniType.Date },
            };
        }

        return null;
    }

    /// <summary>
    /// For one argument it yields a scalar subquery, SELECT call(*) FROM function-table(source),
    /// with no joined queries.
    /// </summary>
    private static Expression BuildSelectAllSubquery(StandardFunctionExpression s)
    {
        var rt = s.TextRange;
        if (s.Parameters is [{ Expression: { } source }])
        {
            var selectList = new SelectList(rt)
            {
                Items = [
                    new(rt)
                    {
                        Expression = StandardFunctionExpression.Build(StringResolver.GetString(-322438180), [new StarExpression(rt)]),
                        Type = ColumnExpressionType.Standard,
                    },
                ],
            };
            var query = new QueryBlock(rt)
            {
                SelectList = selectList,
                From = BuildSingleArgFromClause(source, rt),
            };
            return new Subquery(rt)
            {
                Type = SubqueryType.QueryBlock,
                JoinedQueries = [],
                QueryBlock = query,
            };
        }

        return null;
    }

    /// <summary>
    /// For arguments (value, source) it yields CASE WHEN EXISTS (SELECT 1 FROM
    /// function-table(source) WHERE column = value) THEN 1 ELSE 0. The column name in the WHERE is
    /// the same resolved string that BuildRangeSubquery selects.
    /// </summary>
    private static Expression BuildExistsPredicate(StandardFunctionExpression s)
    {
        var rt = s.TextRange;
        if (s.Parameters is [{ Expression: { } value }, { Expression: { } source }])
        {
            var selectList = new SelectList(rt)
            {
                Items = [
                    new(rt)
                    {
                        Expression = LiteralFactory.CreateIntegerOne(rt),
                        Type = ColumnExpressionType.Standard,
                    },
                ],
            };
            var query = new QueryBlock(rt)
            {
                SelectList = selectList,
                From = BuildSingleArgFromClause(source, rt),
                Where = new(rt)
                {
                    Expression = new BinaryExpression(rt)
                    {
                        LeftExpression = FullName.Build(StringResolver.GetString(-322506442)),
                        RightExpression = value,
                        OperatorType = OperatorType.Equality,
                    },
                },
            };
            var subquery = new Subquery(rt)
            {
                Type = SubqueryType.QueryBlock,
                JoinedQueries = [],
                QueryBlock = query,
            };
            return BuildSearchedCase(new ExistsPredicate(rt) { Query = subquery }, rt);
        }

        return null;
    }

    /// <summary>
    /// Wraps one argument in a FROM clause over a fixed table function and alias, as used by the
    /// select-all and exists subqueries.
    /// </summary>
    private static FromClause BuildSingleArgFromClause(Expression a, TextRange rt) =>
        CreateFromClause(StringResolver.GetString(-322438192), [a], StringResolver.GetString(-322438205), rt);

    /// <summary>
    /// For three arguments (a, b, c) it yields SELECT column FROM function-table(a, b, integer
    /// literal) alias WHERE otherColumn = c. Fewer or more arguments give null.
    /// </summary>
    private static Expression BuildRangeSubquery(StandardFunctionExpression s)
    {
        var rt = s.TextRange;
        if (s.Parameters is [{ Expression: { } a }, { Expression: { } b }, { Expression: { } c }])
        {
            var selectList = new SelectList(rt)
            {
                Items = [
                    new(rt)
                    {
                        Expression = FullName.Build(StringResolver.GetString(-322506442)),
                        Type = ColumnExpressionType.Standard,
                    },
                ],
            };
            var query = new QueryBlock(rt)
            {
                SelectList = selectList,
                From = CreateFromClause(StringResolver.GetString(-322438154), [a, b, new IntegerLiteral(StringResolver.GetString(-322539946), rt)], StringResolver.GetString(-322438171), rt),
                Where = new(rt)
                {
                    Expression = new BinaryExpression(rt)
                    {
                        LeftExpression = FullName.Build(StringResolver.GetString(-322438376)),
                        RightExpression = c,
                        OperatorType = OperatorType.Equality,
                    },
                },
            };
            return new Subquery(rt)
            {
                Type = SubqueryType.QueryBlock,
                JoinedQueries = [],
                QueryBlock = query,
            };
        }

        return null;
    }

    /// <summary>
    /// Builds a FROM clause that holds exactly one item: a function table reference that calls
    /// functionName with the given parameters. The alias is generated from columnOrAlias, and null
    /// is passed as the second argument to Alias.Generate.
    /// </summary>
    private static FromClause CreateFromClause(string functionName, Expression[] parameters, string columnOrAlias, TextRange rt)
    {
        var from = new FromClause(rt);
        from.Items = [
            new FromClauseItem(rt)
            {
                Type = FromClauseItemType.TableReference,
                TableReference = new TableReference(rt)
                {
                    Type = TableReferenceType.Function,
                    Function = new FunctionTableReference(rt)
                    {
                        Function = StandardFunctionExpression.Build(functionName, parameters),
                        Alias = Alias.Generate(Identifier.Build(columnOrAlias), null),
                    },
                },
            },
        ];
        return from;
    }

    /// <summary>
    /// For one argument v it yields call(CAST(v AS Float), realA / realB). The division is built as
    /// a tree of two real literals and is left for the database to evaluate.
    /// </summary>
    private static Expression BuildFloatQuotient(StandardFunctionExpression s)
    {
        var rt = s.TextRange;
        if (s.Parameters is [{ Expression: { } value }])
        {
            var cast = new CastFunction(rt)
            {
                Expression = value,
                DataType = new(rt) { Type = OmniType.Float },
            };
            var op = new BinaryExpression(rt)
            {
                LeftExpression = new RealLiteral(StringResolver.GetString(-322438390), rt),
                RightExpression = new RealLiteral(StringResolver.GetString(-322438400), rt),
                OperatorType = OperatorType.Division,
            };
            return StandardFunctionExpression.Build(StringResolver.GetString(-322564482), [cast, op]);
        }

        return null;
    }

    /// <summary>
    /// Maps a two-argument call straight onto one binary operator, for example f(x, y) with
    /// Addition becomes x + y. Both arguments must have non-null expressions.
    /// </summary>
    private static Expression BuildBinaryOperation(StandardFunctionExpression s, OperatorType operatorType)
    {
        if (s.Parameters is [{ Expression: { } a }, { Expression: { } b }])
        {
            return new BinaryExpression(s.TextRange)
            {
                LeftExpression = a,
                RightExpression = b,
                OperatorType = operatorType,
            };
        }

        return null;
    }

    /// <summary>
    /// The second argument must be a StringLiteral node. Its quotes are trimmed and its text is
    /// wrapped between a resolved prefix and suffix to form a new literal, and the first argument
    /// passes through unchanged. A literal 'abc' becomes prefix + abc + suffix.
    /// </summary>
    private Expression BuildQuotedStringCall(StandardFunctionExpression s)
    {
        if (s.Parameters is [{ Expression: { } a }, { Expression: StringLiteral b }])
        {
            var c = new StringLiteral(StringResolver.GetString(-322564494) + b.ValueText.Trim('\'') + StringResolver.GetString(-322503847), s.TextRange);
            return StandardFunctionExpression.Build(StringResolver.GetString(-322564504), [a, c]);
        }

        return null;
    }

    /// <summary>
    /// Shared by the predicate rewrites: CASE WHEN op THEN 1 ELSE 0, which turns a boolean
    /// condition into an integer value.
    /// </summary>
    private static SearchedCaseExpression BuildSearchedCase(Expression op, TextRange rt)
    {
        return new(rt)
        {
            Expressions = [op],
            Results = [LiteralFactory.CreateIntegerOne(rt)],
            ElseResult = LiteralFactory.CreateIntegerZero(rt),
        };
    }

    /// <summary>
    /// The pattern [var a] matches any single parameter, even one whose Expression is null, and
    /// passes it straight to the new call.
    /// </summary>
    private static Expression BuildSingleArgCall(StandardFunctionExpression s)
    {
        if (s.Parameters is not [var a])
        {
            return null;
        }

        return StandardFunctionExpression.Build(StringResolver.GetString(-322438960), [a.Expression]);
    }

    /// <summary>
    /// Rewrites f(x) as call(x, 0) and rejects any other argument count.
    /// </summary>
    private static Expression BuildCallWithDefault(StandardFunctionExpression s)
    {
        if (s.Parameters is not [var a])
        {
            return null;
        }

        return StandardFunctionExpression.Build(StringResolver.GetString(-322567829), [a.Expression, LiteralFactory.CreateIntegerZero(s.TextRange)]);
    }

    /// <summary>
    /// Turns call(op, w1, t1, w2, t2, ..., [else]) into a searched CASE of op = wi THEN ti. With 6
    /// parameters, pairCount = 5 / 2 = 2 and 5 % 2 = 1, so the last parameter is the ELSE. With 5
    /// parameters, pairCount = 2 and 4 % 2 = 0, so there is no ELSE. The op node is shared by every
    /// WHEN comparison.
    /// </summary>
    private static SearchedCaseExpression BuildSimpleCase(StandardFunctionExpression s)
    {
        if (s.Parameters is null or { Length: < 3 })
        {
            return null;
        }

        var op = s.Parameters[0].Expression;
        var pairCount = (s.Parameters.Length - 1) / 2;
        var whens = new Expression[pairCount];
        var thens = new Expression[pairCount];
        for (var i = 0; i < pairCount; i++)
        {
            var whenIndex = 1 + i * 2;
            var thenIndex = whenIndex + 1;
            whens[i] = new BinaryExpression(s.TextRange)
            {
                LeftExpression = op,
                RightExpression = s.Parameters[whenIndex].Expression,
                OperatorType = OperatorType.Equality,
            };
            thens[i] = s.Parameters[thenIndex].Expression;
        }

        var @else = (s.Parameters.Length - 1) % 2 == 1
            ? s.Parameters[^1].Expression
            : null;

        return new SearchedCaseExpression(s.TextRange)
        {
            Expressions = whens,
            Results = thens,
            ElseResult = @else,
        };
    }

    /// <summary>
    /// The pattern does not require non-null expressions, so null arguments end up in the Modulo
    /// node unchanged.
    /// </summary>
    private static BinaryExpression BuildModulo(StandardFunctionExpression s)
    {
        if (s.Parameters is not [var a, var b])
        {
            return null;
        }

        return new BinaryExpression(s.TextRange)
        {
            LeftExpression = a.Expression,
            RightExpression = b.Expression,
            OperatorType = OperatorType.Modulo,
        };
    }

    /// <summary>
    /// Accepts only one or two parameters, so null, empty and three or more give null.
    /// </summary>
    private static StandardFunctionExpression BuildTrimmedCall(StandardFunctionExpression s)
    {
        if (s.Parameters is null or [] or [_, _, _, ..])
        {
            return null;
        }

        // The datepart-style form applies when the second argument is a string literal, or when
        // there is a single argument that IsDateTimeExpression accepts. In both cases it yields
        // call(FullName(unit), arg0), and the lone date-time case uses the same default unit text
        // that UnquoteAndUpper falls back to.
        var isStringLiteral = s.Parameters is [_, { Expression: StringLiteral }];
        var isDateTime = IsDateTimeExpression(s.Parameters[0].Expression);
        if (isStringLiteral || (isDateTime && s.Parameters is [_]))
        {
            var value = isStringLiteral
                ? UnquoteAndUpper(((StringLiteral)s.Parameters[1].Expression).ValueText)
                : StringResolver.GetString(-322564522);
            return StandardFunctionExpression.Build(StringResolver.GetString(-322439008), [
                FullName.Build(value),
                s.Parameters[0].Expression,
            ]);
        }

        // Otherwise it builds call(arg0, arg1 or 0, 1): a single non-date x becomes call(x, 0, 1),
        // and call(x, y) becomes call(x, y, 1).
        var b = s.Parameters.Length == 2
            ? s.Parameters[1].Expression
            : LiteralFactory.CreateIntegerZero(s.TextRange);
        var c = LiteralFactory.CreateIntegerOne(s.TextRange);
        return StandardFunctionExpression.Build(StringResolver.GetString(-322567829), [
            s.Parameters[0].Expression,
            b,
            c,
        ]);
    }

    private static Expression BuildLeftPad(StandardFunctionExpression s) =>
        BuildPad(s, true);

    private static Expression BuildRightPad(StandardFunctionExpression s) =>
        BuildPad(s, false);

    /// <summary>
    /// Takes (d, n) or (d, n, p), with p defaulting to a resolved string literal. Two inner calls
    /// are built, pn = f(p, n) and dn = g(d, n). For left padding (isAdd true) the result is h(pn +
    /// dn, n); for right padding it is g(dn + pn, n), which reuses g as the outer call.
    /// </summary>
    private static Expression BuildPad(StandardFunctionExpression s, bool isAdd)
    {
        if (s.Parameters is null or { Length: < 2 or > 3 })
        {
            return null;
        }

        var d = s.Parameters[0].Expression;
        var n = s.Parameters[1].Expression;
        var p = s.Parameters.Length == 3
            ? s.Parameters[2].Expression
            : new StringLiteral(StringResolver.GetString(-322438346), s.TextRange);
        var pn = StandardFunctionExpression.Build(StringResolver.GetString(-322438356), [p, n]);
        var dn = StandardFunctionExpression.Build(StringResolver.GetString(-322439062), [d, n]);
        var left = new BinaryExpression(s.TextRange)
        {
            LeftExpression = isAdd ? pn : dn,
            RightExpression = isAdd ? dn : pn,
            OperatorType = OperatorType.Addition,
        };

        return StandardFunctionExpression.Build(isAdd ? StringResolver.GetString(-322439126) : StringResolver.GetString(-322439062), [left, n]);
    }

    /// <summary>
    /// Returns null for a qualified name, meaning Name.Parent is set, and for fewer than two
    /// arguments. Otherwise it swaps the first two arguments and keeps the rest in order, so f(a,
    /// b, c) becomes call(b, a, c).
    /// </summary>
    private static StandardFunctionExpression BuildSwappedArguments(StandardFunctionExpression s)
    {
        if (s.Name?.Parent != null)
        {
            return null;
        }

        if (s.Parameters is null or { Length: < 2 })
        {
            return null;
        }

        var p = new Expression[s.Parameters.Length];
        p[0] = s.Parameters[1].Expression;
        p[1] = s.Parameters[0].Expression;
        for (var i = 2; i < s.Parameters.Length; i++)
        {
            p[i] = s.Parameters[i].Expression;
        }

        return StandardFunctionExpression.Build(StringResolver.GetString(-322439110), p);
    }

    private static BinaryExpression BuildBitwiseAnd(StandardFunctionExpression s)
    {
        // The var patterns let null argument expressions through, unlike the { } patterns used
        // elsewhere.
        if (s.Parameters is not [{ Expression: var b }, { Expression: var c }])
        {
            return null;
        }

        return new BinaryExpression(s.TextRange)
        {
            LeftExpression = b,
            RightExpression = c,
            OperatorType = OperatorType.BitwiseAnd,
        };
    }

    /// <summary>
    /// Normalizes a date-part literal. It strips one pair of surrounding single quotes only if both
    /// are present and the length is at least 2, then upper-cases with the invariant culture. Each
    /// group of accepted spellings maps to one canonical resolved name, and any unrecognized text
    /// falls back to the same default name.
    /// </summary>
    private static string UnquoteAndUpper(string value)
    {
        var trimmed = value is { Length: >= 2 } && value.StartsWith('\'') && value.EndsWith('\'')
            ? value[1..^1]
            : value;
        var upper = trimmed.ToUpperInvariant();

        // Local helper that compares the upper-cased text with each resolved string in turn and
        // returns true on the first match.
        bool Matches(params int[] ids) => ids.Any(id => upper == StringResolver.GetString(id));

        if (Matches(-322438308, -322567698, -322438275, -322438493, -322438459))
        {
            return StringResolver.GetString(-322567698);
        }

        // "Q", "W" and "J" are compared as literals before or alongside their resolved
        // alternatives. Checks run top to bottom, so the first matching group wins.
        if (upper == "Q")
        {
            return StringResolver.GetString(-322566989);
        }

        if (Matches(-322438286, -322438304, -322438439, -322567707))
        {
            return StringResolver.GetString(-322567707);
        }

        if (upper == "W" || Matches(-322438503, -322438514))
        {
            return StringResolver.GetString(-322567003);
        }

        if (upper == "J" || Matches(-322438521, -322438468, -322564522, -322438449))
        {
            return StringResolver.GetString(-322564522);
        }

        if (Matches(-322438317, -322438330, -322438475))
        {
            return StringResolver.GetString(-322567911);
        }

        if (Matches(-322438293))
        {
            return StringResolver.GetString(-322567924);
        }

        if (Matches(-322438486))
        {
            return StringResolver.GetString(-322567935);
        }

        return StringResolver.GetString(-322564522);
    }

    #endregion

    #region Goto

    /// <summary>
    /// The label name is carried as the statement's Value after identifier conversion. The result
    /// is a one-element array.
    /// </summary>
    internal ExpressionStatement3[] ConvertGoto(Goto statement)
    {
        var result = new ExpressionStatement3(statement.TextRange)
        {
            Value = ToTsqlIdentifier(statement.LabelName),
        };

        return [result];
    }

    /// <summary>
    /// Reverses ConvertGoto by turning the statement's Value back into an Omni identifier for the
    /// label.
    /// </summary>
    internal Goto RestoreGoto(ExpressionStatement3 statement)
    {
        var result = new Goto(statement.TextRange)
        {
            LabelName = ToOmniIdentifier(statement.Value),
        };

        return result;
    }

    #endregion

    #region Grant

    /// <summary>
    /// Because &amp;&amp; binds tighter than ||, the guard throws when the type is Invalid, or when
    /// it is SpecificPrivileges with null or empty Permissions, or when ToPrincipals is null or
    /// empty. For example, AllPrivileges with no permissions but one principal passes.
    /// </summary>
    internal PrivilegeStatement3[] ConvertGrant(Grant grant)
    {
        if (grant.Type == PrivilegesType.Invalid || grant.Type == PrivilegesType.SpecificPrivileges && (grant.Permissions?.Length ?? 0) == 0 || (grant.ToPrincipals?.Length ?? 0) == 0)
        {
            throw new TranspilationNotImplementedException(StringResolver.GetString(-322510142), StringResolver.GetString(-322438407));
        }

        var result = new PrivilegeStatement3(grant.TextRange);

        // SecurableClass is stored as Securable, Securable as Grantor and As as GrantedBy, and
        // each becomes null when its source is null. RestoreGrant reads them back the same way.
        result.Securable = grant.SecurableClass != null
            ? new SecurableClassNode(grant.SecurableClass.TextRange)
            : null;
        result.Grantor = grant.Securable != null
            ? ToInternalFullName(grant.Securable)
            : null;
        result.GrantedBy = grant.As != null
            ? ToInternalFullName(grant.As)
            : null;

        // The two PrivilegesType enums are mapped value by value, and any other value throws
        // ArgumentOutOfRangeException.
        result.SetPrivileges(grant.Type switch
        {
            PrivilegesType.Invalid => Parser.TSQL.Base.PrivilegesType.Invalid,
            PrivilegesType.AllPrivileges => Parser.TSQL.Base.PrivilegesType.AllPrivileges,
            PrivilegesType.SpecificPrivileges => Parser.TSQL.Base.PrivilegesType.SpecificPrivileges,
            _ => throw new ArgumentOutOfRangeException(StringResolver.GetString(-322507368), grant.Type, null),
        });
        result.SetWithGrantOption(grant.WithGrantOption);
        // Permissions and principals are converted element by element and appended in source
        // order.
        if (grant.Permissions != null)
        {
            result.Columns.AddRange(grant.Permissions.Select(ToBasePermission));
        }
        result.Grantees.AddRange(grant.ToPrincipals.Select(ToInternalFullName));

        return [result];
    }

    /// <summary>
    /// Reverses ConvertGrant: Grantor goes back to Securable and GrantedBy to As. SecurableClass is
    /// derived from statement.Securable, and Columns and Grantees become arrays in their existing
    /// order.
    /// </summary>
    internal Grant RestoreGrant(PrivilegeStatement3 statement)
    {
        var result = new Grant(statement.TextRange)
        {
            SecurableClass = ToOmniSecurableClass(statement.Securable),
            Securable = ToOmniFullName(statement.Grantor),
            As = ToOmniFullName(statement.GrantedBy),
            Type = statement.GetPrivileges() switch
            {
                Parser.TSQL.Base.PrivilegesType.Invalid => PrivilegesType.Invalid,
                Parser.TSQL.Base.PrivilegesType.AllPrivileges => PrivilegesType.AllPrivileges,
                Parser.TSQL.Base.PrivilegesType.SpecificPrivileges => PrivilegesType.SpecificPrivileges,
                _ => throw new ArgumentOutOfRangeException(StringResolver.GetString(-322507368), statement.GetPrivileges(), null),
            },
            WithGrantOption = statement.GetWithGrantOption(),
            Permissions = statement.Columns.Select(ToOmniPermission).ToArray(),
            ToPrincipals = statement.Grantees.Select(ToOmniFullName).ToArray(),
        };

        return result;
    }

    #endregion

    #region GroupByClause

    /// <summary>
    /// A null clause gives null. Otherwise the clause type is always set to NonAnsi and each item
    /// is converted in order by ToTsqlGroupByItem.
    /// </summary>
    internal GroupByClause2 ConvertGroupBy(GroupByClause clause)
    {
        if (clause == null)
        {
            return null;
        }

        var result = new GroupByClause2(clause.TextRange);

        result.SetClauseType(Parser.TSQL.Base.GroupByClauseType.NonAnsi);
        result.Items.AddRange(clause.Items.Select(ToTsqlGroupByItem));

        return result;
    }

    #endregion
}
