/*
 * Maps a parsed function call to a replacement expression tree. RewriteFunctionByName upper-cases
 * the call's name, compares it with a fixed sequence of resolved names and passes the node to the
 * first builder that matches. Each builder checks the argument count and shape it needs and
 * returns null when they do not fit, which is the same value returned for unrecognised names, so
 * null means no replacement was produced. Builders reuse the original argument expressions inside
 * new casts, searched CASE expressions, binary operators and renamed calls, and stamp new nodes
 * with the call's TextRange. SwapArguments alone changes the node in place instead of returning a
 * new one.
 */
using Parser.Base;
using Parser.Omni;
using Parser.Omni.Ast;
using System;
using System.Collections.Generic;

internal partial class AstConverter
{
    /// <summary>
    /// Returns the replacement for node, or null when the name is missing, unmatched, or rejected
    /// by the chosen builder's argument checks. The checks run top to bottom and the first match
    /// returns, so if two ids resolved to the same text the earlier line would take the call.
    /// </summary>
    internal Expression RewriteFunctionByName(StandardFunctionExpression node)
    {
        // The null-conditional chain turns a missing name part or object into null, which the next
        // check treats like an empty name.
        string? functionName = node.Name?.Obj?.Name;
        if (string.IsNullOrEmpty(functionName))
        {
            // An unnamed call gets the same null as an unrecognised one.
            return null;
        }

        // Invariant upper-casing makes matching case-insensitive and independent of the current
        // culture. Matches compares with ordinal ==, so each resolved name must already be in that
        // upper-case form to match.
        string upperName = functionName.ToUpperInvariant();
        bool Matches(int id) => upperName == StringResolver.GetString(id);

        if (Matches(-322561057)) return BuildSimpleCase(node);
        if (Matches(-322561166)) return BuildModulo(node);
        if (Matches(-322561383)) return BuildTrimmedCall(node);
        if (Matches(-322561355)) return BuildLeftPad(node);
        if (Matches(-322561341)) return BuildRightPad(node);
        if (Matches(-322561520)) return BuildBitwiseAnd(node);
        if (Matches(-322561255)) return BuildSwappedArguments(node);
        if (Matches(-322566294)) return RewriteWithDefaultArgument(node);
        if (Matches(-322566501)) return RewriteWithDefaultArgumentAlt(node);
        if (Matches(-322566336)) return RewriteAsDivisionResult(node);
        if (Matches(-322566520)) return RewriteComparisonEquality(node);
        if (Matches(-322566577)) return RewriteWithPatternCheck(node);
        if (Matches(-322566530)) return RewriteGreaterThanComparison(node);
        if (Matches(-322566314)) return RewriteConcatAsVarchar(node);
        if (Matches(-322566471)) return BuildNullSafeEquals(node);
        if (Matches(-322566281)) return BuildFloatQuotient(node);
        if (Matches(-322566324)) return BuildBinaryOperation(node, OperatorType.BitwiseOr);
        if (Matches(-322566363)) return BuildBinaryOperation(node, OperatorType.BitwiseXor);
        // Two ids lead to one builder, so either resolved name is accepted; the same pattern
        // repeats below.
        if (Matches(-322438765) || Matches(-322566543)) return BuildQuotedStringCall(node);
        if (Matches(-322566490) || Matches(-322438732)) return BuildSelectAllSubquery(node);
        if (Matches(-322566441)) return BuildRangeSubquery(node);
        if (Matches(-322438706)) return BuildExistsPredicate(node);
        if (Matches(-322438854)) return BuildQualifiedFunctionCall(node, StringResolver.GetString(-322567707));
        if (Matches(-322438806)) return BuildQualifiedFunctionCall(node, StringResolver.GetString(-322566952));
        if (Matches(-322438870)) return BuildModuloOfFunction(node);
        if (Matches(-322566460)) return BuildSearchedCaseFromArgument(node);
        if (Matches(-322561586)) return BuildDateCast(node);
        if (Matches(-322438822)) return RewriteConvertToBinary(node);
        if (Matches(-322566411) || Matches(-322438661)) return UnwrapSingleArgument(node);
        if (Matches(-322566430)) return RewriteWithFullNameArgument(node, StringResolver.GetString(-322439008));
        if (Matches(-322438838)) return RewriteWithFullNameArgument(node, StringResolver.GetString(-322567071));
        // Four names share this branch. Two of them are renamed to one of the others before
        // rebuilding, and the rest keep their own upper-cased name. For example, a call matching
        // id -322438749 is rebuilt under the name resolved from -322564532.
        if (Matches(-322564569) || Matches(-322438749) || Matches(-322564532) || Matches(-322439012))
        {
            string newName;
            if (upperName == StringResolver.GetString(-322438749))
            {
                newName = StringResolver.GetString(-322564532);
            }
            else if (upperName == StringResolver.GetString(-322439012))
            {
                newName = StringResolver.GetString(-322564569);
            }
            else
            {
                newName = upperName;
            }

            return RewriteWithFirstStringAsName(node, newName);
        }
        // Six names go to RewriteWithRenamedFunction, which receives the upper-cased name itself
        // so it can place that name in the call as its first argument.
        if (Matches(-322567924) || Matches(-322567935) || Matches(-322567911) || Matches(-322567003) || Matches(-322566966) || Matches(-322566989)) return RewriteWithRenamedFunction(node, upperName);
        if (Matches(-322566637)) return RewriteToVarchar(node);
        // SwapArguments always returns null, so the dispatcher reports no replacement even when
        // the node's parameters have just been reordered in place.
        if (Matches(-322561972)) return SwapArguments(node);
        if (Matches(-322560624)) return RewriteToTrim(node);
        if (Matches(-322438790)) return RewriteToTypedCast(node, OmniType.Float, false);
        if (Matches(-322439032)) return RewriteToTypedCast(node, OmniType.Float, true);
        if (Matches(-322566656) || Matches(-322566607) || Matches(-322561617)) return RewriteToDecimalCast(node, false);
        if (Matches(-322438684) || Matches(-322438895) || Matches(-322438988)) return RewriteToDecimalCast(node, true);
        if (Matches(-322567829)) return BuildCallWithDefault(node);
        if (Matches(-322566562)) return RewriteNullIf(node);
        if (Matches(-322566560)) return BuildSingleArgCall(node);
        if (Matches(-322561088)) return RewriteIifToSearchedCase(node);

        // Unrecognised names fall through to null, leaving the node as it was.
        return null;
    }

    /// <summary>
    /// Needs exactly three arguments. It builds a one-branch searched CASE whose condition is that
    /// the first argument is not null (IsNullExpression with Not set), giving the second argument
    /// when that holds and the third otherwise. The CASE and its condition share the call's
    /// TextRange.
    /// </summary>
    private static SearchedCaseExpression RewriteIifToSearchedCase(StandardFunctionExpression node)
    {
        var parameters = node.Parameters;
        if (parameters == null || parameters.Length != 3)
        {
            return null;
        }

        var textRange = node.TextRange;
        return new SearchedCaseExpression(textRange) { Expressions = [new IsNullExpression(textRange) { Expression = parameters[0].Expression, Not = true }], Results = [parameters[1].Expression], ElseResult = parameters[2].Expression };
    }

    /// <summary>
    /// Needs exactly two arguments. The condition compares the function resolved from -322564522
    /// applied to the first argument with the same function applied to the -322438960 function of
    /// the first argument. When they are equal, the result wraps BuildArgumentCall's output in
    /// -322438960; otherwise BuildArgumentCall's output is returned directly.
    /// </summary>
    private static Expression RewriteNullIf(StandardFunctionExpression node)
    {
        var parameters = node.Parameters;
        if (parameters == null || parameters.Length != 2)
        {
            return null;
        }

        // pair.Second holds the first argument and pair.First the second. Assigning both fields
        // lets the local be passed by ref to BuildArgumentCall below.
        ExpressionPair pair;
        pair.Second = parameters[0].Expression;
        pair.First = parameters[1].Expression;
        var textRange = node.TextRange;

        var condition = new BinaryExpression(textRange)
        {
            LeftExpression = StandardFunctionExpression.Build(StringResolver.GetString(-322564522), new Expression[] { pair.Second }),
            RightExpression = StandardFunctionExpression.Build(StringResolver.GetString(-322564522), new Expression[] { StandardFunctionExpression.Build(StringResolver.GetString(-322438960), new Expression[] { pair.Second }) }),
            OperatorType = OperatorType.Equality,
        };

        // BuildArgumentCall runs twice, so the result branch and the else branch each get a node
        // built from the same pair.
        return new SearchedCaseExpression(textRange) { Expressions = [condition], Results = [StandardFunctionExpression.Build(StringResolver.GetString(-322438960), new Expression[] { BuildArgumentCall(ref pair) })], ElseResult = BuildArgumentCall(ref pair) };
    }

    /// <summary>
    /// Accepts one or two arguments. A second argument is checked only when it is a string literal,
    /// and it must equal the resolved -322438974 text, ignoring case. A second argument of any
    /// other expression kind passes unchecked and is dropped. The output is a CONVERT of the first
    /// argument to VarBinary, with length and style literals taken from resolved strings.
    /// </summary>
    private static Expression RewriteConvertToBinary(StandardFunctionExpression node)
    {
        var parameters = node.Parameters;
        if (parameters == null || parameters.Length > 2 || parameters.Length == 0)
        {
            return null;
        }

        if (parameters.Length == 2)
        {
            // Trim('\'') strips every leading and trailing single quote, so a literal stored as
            // 'x' compares as x.
            if (parameters[1].Expression is StringLiteral literal && !literal.ValueText.Trim('\'').Equals(StringResolver.GetString(-322438974), StringComparison.OrdinalIgnoreCase))
            {
                return null;
            }
        }

        var textRange = node.TextRange;
        return new ConvertFunction(textRange) { DataType = new DataTypeDefinition(textRange) { Type = OmniType.VarBinary, Precision = new IntegerLiteral(StringResolver.GetString(-322438920), textRange) }, Expression = parameters[0].Expression, Style = new IntegerLiteral(StringResolver.GetString(-322438929), textRange) };
    }

    /// <summary>
    /// Returns the sole argument itself, dropping the call. Any other count, or a null argument,
    /// gives null.
    /// </summary>
    private static Expression UnwrapSingleArgument(StandardFunctionExpression node)
    {
        var parameters = node.Parameters;
        if (parameters != null && parameters.Length == 1 && parameters[0]?.Expression != null)
        {
            return parameters[0].Expression;
        }

        return null;
    }

    /// <summary>
    /// Needs exactly two arguments. The first is read as a name by GetFunctionNameText and rebuilt
    /// as a FullName, and the second passes through unchanged under newname. For example, a first
    /// argument of 'day' becomes newname(DAY, arg2).
    /// </summary>
    private static Expression RewriteWithFullNameArgument(StandardFunctionExpression node, string newname)
    {
        var parameters = node.Parameters;
        if (parameters != null && parameters.Length == 2)
        {
            string? entity = GetFunctionNameText(parameters[0].Expression);

            if (entity == null)
            {
                return null;
            }

            return StandardFunctionExpression.Build(newname, new Expression[] { FullName.Build(entity), parameters[1].Expression });
        }
        return null;
    }

    /// <summary>
    /// Needs at least two arguments with a string literal first. The literal's unquoted,
    /// upper-cased text becomes a FullName, and the remaining arguments follow in their original
    /// order. Unlike RewriteWithFullNameArgument, a name or identifier as the first argument yields
    /// null.
    /// </summary>
    private static Expression RewriteWithFirstStringAsName(StandardFunctionExpression node, string newname)
    {
        var parameters = node.Parameters;
        if (parameters != null && parameters.Length >= 2)
        {
            if (parameters[0].Expression is StringLiteral literal0)
            {
                List<Expression> expressions = new List<Expression>() { FullName.Build(literal0.ValueText.Trim('\'').ToUpperInvariant()) };
                for (int i = 1; i < parameters.Length; i++)
                {
                    expressions.Add(parameters[i].Expression);
                }
                return StandardFunctionExpression.Build(newname, expressions.ToArray());
            }
        }
        return null;
    }

    /// <summary>
    /// Turns a one-argument call F(x) into the -322567071 function called as (F, x), with the
    /// call's own name as a FullName. The -322567003 name is the exception and is replaced by the
    /// -322438937 text instead.
    /// </summary>
    private static Expression RewriteWithRenamedFunction(StandardFunctionExpression node, string name)
    {
        var parameters = node.Parameters;
        if (parameters == null || parameters.Length != 1 || parameters[0]?.Expression == null)
        {
            return null;
        }

        var expression = parameters[0].Expression;
        string argumentName;
        if (name == StringResolver.GetString(-322567003))
        {
            argumentName = StringResolver.GetString(-322438937);
        }
        else
        {
            argumentName = name;
        }

        return StandardFunctionExpression.Build(StringResolver.GetString(-322567071), new Expression[] { FullName.Build(argumentName), expression });
    }

    /// <summary>
    /// Reads a name from a string literal with its quotes stripped, from a FullName's object name,
    /// or from an identifier, upper-cased with the invariant culture. Any other expression kind, or
    /// a missing name, gives null, which callers treat as rejection.
    /// </summary>
    private static string? GetFunctionNameText(Expression? expression)
    {
        if (expression is StringLiteral literal)
        {
            return literal.ValueText.Trim('\'').ToUpperInvariant();
        }
        else if (expression is FullName fullname)
        {
            return fullname.Obj?.Name?.ToUpperInvariant();
        }
        else if (expression is Identifier identifier)
        {
            return identifier.Name?.ToUpperInvariant();
        }

        return null;
    }

    /// <summary>
    /// One argument becomes a CAST to Varchar. Its length literal is the resolved -322438920 text,
    /// the same one RewriteConvertToBinary uses.
    /// </summary>
    private static Expression RewriteToVarchar(StandardFunctionExpression node)
    {
        var parameters = node.Parameters;
        if (parameters != null && parameters.Length == 1 && parameters[0]?.Expression != null)
        {
            var expression = parameters[0].Expression;
            var textRange = node.TextRange;
            var dataType = new DataTypeDefinition(textRange) { Type = OmniType.Varchar, Precision = new IntegerLiteral(StringResolver.GetString(-322438920), textRange) };
            return new CastFunction(textRange) { Expression = expression, DataType = dataType };
        }

        return null;
    }

    /// <summary>
    /// Swaps the parameters only when there are exactly two and neither is null, by assigning a new
    /// array to node.Parameters; the caller keeps the now-reordered node. With any other count or a
    /// null entry, nothing changes.
    /// </summary>
    private static Expression SwapArguments(StandardFunctionExpression node)
    {
        if (node.Parameters != null && node.Parameters.Length == 2)
        {
            var param1 = node.Parameters[0];
            var param2 = node.Parameters[1];
            if (param1 != null && param2 != null)
            {
                node.Parameters = new FunctionCallParameter[] { param2, param1 };
            }
        }

        return null;
    }

    /// <summary>
    /// Two non-null arguments become a TrimFunction that removes the characters given by the second
    /// argument from both ends of the first.
    /// </summary>
    private static Expression RewriteToTrim(StandardFunctionExpression node)
    {
        var parameters = node.Parameters;
        if (parameters != null && parameters.Length == 2 && parameters[0]?.Expression != null && parameters[1]?.Expression != null)
        {
            var expression = parameters[0].Expression;
            var charactersToTrim = parameters[1].Expression;
            var textRange = node.TextRange;
            return new TrimFunction(textRange) { Expression = expression, CharactersToTrim = charactersToTrim, Type = TrimType.Both };
        }

        return null;
    }

    /// <summary>
    /// Builds a Decimal CAST, or a try-cast when isTry is set. With only the value, precision 38
    /// and scale 0 apply. A second argument must be an integer literal that parses as int, or the
    /// call is rejected. A third argument sets the scale only when it is such a literal; otherwise
    /// scale stays 0, and any arguments after the third are ignored. For example, (x, 10, 2) gives
    /// DECIMAL(10,2) and (x, 10, y) gives DECIMAL(10,0).
    /// </summary>
    private static Expression RewriteToDecimalCast(StandardFunctionExpression node, bool isTry)
    {
        var parameters = node.Parameters;
        if (parameters == null || parameters.Length == 0)
        {
            return null;
        }

        var textRange = node.TextRange;
        int precision = 38;
        int scale = 0;
        if (parameters.Length >= 2)
        {
            // TryParse sets precision to 0 when it fails, but the return that follows means that
            // value is never used.
            if (parameters[1].Expression is not IntegerLiteral precisionLiteral || !int.TryParse(precisionLiteral.ValueText, out precision))
            {
                return null;
            }

            if (parameters.Length >= 3 && parameters[2].Expression is IntegerLiteral scaleLiteral && int.TryParse(scaleLiteral.ValueText, out int parsedScale))
            {
                scale = parsedScale;
            }
        }

        // Precision and scale are rewritten as new IntegerLiteral nodes from the parsed ints, so a
        // literal written 010 comes out as 10.
        var dataType = new DataTypeDefinition(textRange) { Type = OmniType.Decimal, Precision = new IntegerLiteral(precision.ToString(), textRange), Scale = new IntegerLiteral(scale.ToString(), textRange) };
        return new CastFunction(textRange) { Expression = parameters[0].Expression, DataType = dataType, IsTry = isTry };
    }

    /// <summary>
    /// One argument becomes a CAST or try-cast to type, with no precision or scale set.
    /// </summary>
    private static Expression RewriteToTypedCast(StandardFunctionExpression node, OmniType type, bool isTry)
    {
        var parameters = node.Parameters;
        if (parameters != null && parameters.Length == 1 && parameters[0]?.Expression != null)
        {
            var expression = parameters[0].Expression;
            var textRange = node.TextRange;
            var dataType = new DataTypeDefinition(textRange) { Type = type };
            return new CastFunction(textRange) { Expression = expression, DataType = dataType, IsTry = isTry };
        }

        return null;
    }

    /// <summary>
    /// Wraps the sole argument in the -322439146 function, adding an integer zero as its second
    /// argument.
    /// </summary>
    private static Expression RewriteWithDefaultArgument(StandardFunctionExpression node)
    {
        var parameters = node.Parameters;
        if (parameters != null && parameters.Length == 1 && parameters[0]?.Expression != null)
        {
            return StandardFunctionExpression.Build(StringResolver.GetString(-322439146), new Expression[] { parameters[0].Expression, LiteralFactory.CreateIntegerZero(node.TextRange) });
        }

        return null;
    }

    /// <summary>
    /// Same shape as RewriteWithDefaultArgument, but uses the -322439159 function.
    /// </summary>
    private static Expression RewriteWithDefaultArgumentAlt(StandardFunctionExpression node)
    {
        var parameters = node.Parameters;
        if (parameters != null && parameters.Length == 1 && parameters[0]?.Expression != null)
        {
            return StandardFunctionExpression.Build(StringResolver.GetString(-322439159), new Expression[] { parameters[0].Expression, LiteralFactory.CreateIntegerZero(node.TextRange) });
        }

        return null;
    }

    /// <summary>
    /// Two arguments x and y become f1(x / f2(y, 0), 0). Here f2 is the function used by
    /// RewriteWithDefaultArgumentAlt and f1 the one used by RewriteWithDefaultArgument, and each
    /// gets zero as its second argument.
    /// </summary>
    private static Expression RewriteAsDivisionResult(StandardFunctionExpression node)
    {
        var parameters = node.Parameters;
        if (parameters != null && parameters.Length == 2 && parameters[0]?.Expression != null && parameters[1]?.Expression != null)
        {
            var expression0 = parameters[0].Expression;
            var expression1 = parameters[1].Expression;
            var textRange = node.TextRange;
            var division = new BinaryExpression(textRange)
            {
                LeftExpression = expression0,
                RightExpression = StandardFunctionExpression.Build(StringResolver.GetString(-322439159), new Expression[] { expression1, LiteralFactory.CreateIntegerZero(textRange) }),
                OperatorType = OperatorType.Division,
            };
            return StandardFunctionExpression.Build(StringResolver.GetString(-322439146), new Expression[] { division, LiteralFactory.CreateIntegerZero(textRange) });
        }

        return null;
    }

    /// <summary>
    /// Two arguments a and b are passed to BuildSearchedCase as the condition g(b, a) = 1, where g
    /// is resolved from -322439110. The arguments go to g in reversed order.
    /// </summary>
    private static Expression RewriteComparisonEquality(StandardFunctionExpression node)
    {
        var parameters = node.Parameters;
        if (parameters != null && parameters.Length == 2 && parameters[0]?.Expression != null && parameters[1]?.Expression != null)
        {
            var expression0 = parameters[0].Expression;
            var expression1 = parameters[1].Expression;
            var textRange = node.TextRange;
            var comparison = new BinaryExpression(textRange)
            {
                LeftExpression = StandardFunctionExpression.Build(StringResolver.GetString(-322439110), new Expression[] { expression1, expression0 }),
                RightExpression = LiteralFactory.CreateIntegerOne(textRange),
                OperatorType = OperatorType.Equality,
            };
            return BuildSearchedCase(comparison, textRange);
        }

        return null;
    }

    /// <summary>
    /// Two arguments a and b give the condition h(a, k(b)) = b, with h and k resolved from
    /// -322439126 and -322546681. The same b node instance appears twice in the resulting tree.
    /// </summary>
    private static Expression RewriteWithPatternCheck(StandardFunctionExpression node)
    {
        var parameters = node.Parameters;
        if (parameters != null && parameters.Length == 2 && parameters[0]?.Expression != null && parameters[1]?.Expression != null)
        {
            var expression0 = parameters[0].Expression;
            var expression1 = parameters[1].Expression;
            var textRange = node.TextRange;
            var call = StandardFunctionExpression.Build(StringResolver.GetString(-322439126), new Expression[] { expression0, StandardFunctionExpression.Build(StringResolver.GetString(-322546681), new Expression[] { expression1 }) });
            return BuildSearchedCase(new BinaryExpression(textRange) { LeftExpression = call, RightExpression = expression1, OperatorType = OperatorType.Equality }, textRange);
        }

        return null;
    }

    /// <summary>
    /// Same shape as RewriteComparisonEquality, with the arguments reversed into g, but the
    /// condition tests g(b, a) &gt; 0 instead of = 1.
    /// </summary>
    private static Expression RewriteGreaterThanComparison(StandardFunctionExpression node)
    {
        var parameters = node.Parameters;
        if (parameters != null && parameters.Length == 2 && parameters[0]?.Expression != null && parameters[1]?.Expression != null)
        {
            var expression0 = parameters[0].Expression;
            var expression1 = parameters[1].Expression;
            var textRange = node.TextRange;
            var comparison = new BinaryExpression(textRange)
            {
                LeftExpression = StandardFunctionExpression.Build(StringResolver.GetString(-322439110), new Expression[] { expression1, expression0 }),
                RightExpression = LiteralFactory.CreateIntegerZero(textRange),
                OperatorType = OperatorType.GreaterThan,
            };
            return BuildSearchedCase(comparison, textRange);
        }

        return null;
    }

    /// <summary>
    /// One argument x becomes outer(CONVERT(VARCHAR(n), inner(literal, x), style)). Here n is the
    /// -322439102 text, style is the same -322438929 text RewriteConvertToBinary uses, and the
    /// string literal is built from the -322439090 text.
    /// </summary>
    private static Expression RewriteConcatAsVarchar(StandardFunctionExpression node)
    {
        var parameters = node.Parameters;
        if (parameters != null && parameters.Length == 1 && parameters[0]?.Expression != null)
        {
            var expression = parameters[0].Expression;
            var textRange = node.TextRange;
            var call = StandardFunctionExpression.Build(StringResolver.GetString(-322439074), new Expression[] { new StringLiteral(StringResolver.GetString(-322439090), textRange), expression });
            var convert = new ConvertFunction(textRange) { DataType = new DataTypeDefinition(textRange) { Type = OmniType.Varchar, Precision = new IntegerLiteral(StringResolver.GetString(-322439102), textRange) }, Expression = call, Style = new IntegerLiteral(StringResolver.GetString(-322438929), textRange) };
            return StandardFunctionExpression.Build(StringResolver.GetString(-322562328), new Expression[] { convert });
        }

        return null;
    }
}
