/*
 * Converts expression nodes of the multi-dialect Omni tree into the SQL Server tree through
 * TranslateExpression, a single type switch that hands each node kind to a dedicated converter of
 * this class. Some nodes are first rebuilt as other Omni nodes and then sent down the same path:
 * date and timestamp literals become casts, CHR becomes a char call and EXTRACT becomes DATEPART.
 * The remaining methods map single constructs: implicit cursor attributes, FETCH, FIRST_VALUE
 * windows, FOR XML/JSON clauses and foreign keys. The ToOmni methods run from the SQL Server tree
 * back to the Omni tree. The only state read here is the aliasRewriteActive flag, which decides
 * how ROWNUM is emitted.
 */
using System;
using System.Linq;
using Parser.Base;
using Parser.Omni;
using Parser.Omni.Ast;
using Parser.TSQL;
using Parser.TSQL.Base;

/// <summary>
/// Transpiler that converts an OmniSQL AST to a CoPPer SQL AST.
/// </summary>
internal partial class AstConverter
{
    /// <summary>
    /// Transpiles an OmniSQL expression to a CoPPer SQL expression.
    /// </summary>
    /// <param name="expression">OmniSQL expression to transpile.</param>
    /// <returns>The transpiled CoPPer SQL expression.</returns>
    internal SqlExpression TranslateExpression(Expression expression)
    {
        // Dispatches on the runtime node type. A null input maps to null, so optional children
        // such as a missing step number can be passed straight in. Binary string literals,
        // intervals and any unmatched type throw TranspilationNotImplementedException, and the
        // fallback message names the type. A plain function call first goes through
        // RewriteFunctionByName. If that returns a replacement, the replacement is translated
        // again from the top of this switch, so it may become any other node kind. Otherwise
        // ToInternalStandardFunction converts the call as written. For example, CHR(65) is rebuilt
        // as char(65) and re-entered here, so it takes that same function path.
        SqlExpression ret =
            expression switch
            {
                null => null,

                // equal to: var a = 1;
                AssignmentExpression assignmentExpression => ConvertAssignment(assignmentExpression),

                // BetweenExpression is to test whether a value is within a range.
                BetweenExpression betweenExpression => ToBaseBetweenExpression(betweenExpression),

                // like: 1 + 2  or field1 * field2 or field1 > 10, etc.
                BinaryExpression binaryExpression => ToBaseBinaryExpression(binaryExpression),

                // Oracle implicit cursor attributes.
                ImplicitCursorAttribute implicitCursorAttribute => TranslateCursorAttribute(implicitCursorAttribute),

                BinStringLiteral => throw new TranspilationNotImplementedException("BinStringLiteral cannot revisit here."),

                // the value is known as true or false, a boolean literal consists of true or false.
                BooleanLiteral booleanLiteral => ToBaseBooleanLiteral(booleanLiteral),

                // SQL Server only: CONTAINSTABLE(table, column, query [, top_n]).
                ContainsTableFunction containsTableFunction => ToTsqlContainsTableFunction(containsTableFunction),

                // collate some expression combined with a certain data type.
                ConvertFunction convertFunction => ToTsqlConvertFunction(convertFunction),

                // Get the position of a character in a certain string.
                CharIndexFunction charIndexFunction => ToBaseCharIndex(charIndexFunction),

                // EXISTS (subquery).
                ExistsPredicate existsPredicate => ConvertExistsPredicate(existsPredicate),

                FullName fullName => ToInternalFullName(fullName),

                // equal to cast(SQL Server).
                CastFunction castFunction => ToBaseCastFunction(castFunction),

                // this item is in a collection like (1, 3)
                CollectionItem collectionItem => BuildCollectionItemCall(collectionItem),

                // transpile date literal into cast(literal as date).
                DateLiteral dateLiteral => ToBaseCastFunction(
                    new CastFunction(dateLiteral.TextRange)
                    {
                        Expression = dateLiteral.Literal,
                        DataType = DataTypeDefinition.Build(OmniType.Date),
                    }),

                // transpile timestamp literal into cast(literal as timestamp).
                TimestampLiteral timestampLiteral => ToBaseCastFunction(
                    new CastFunction(timestampLiteral.TextRange)
                    {
                        Expression = timestampLiteral.Literal,
                        DataType = DataTypeDefinition.Build(OmniType.TimeStamp),
                    }),

                // `CHR` is an Oracle/MySQL-family SQL function that converts each argument to a character by its code.
                // It is mapped to `char()` in SQL Server.
                ChrFunction chrFunction => TranslateExpression(StandardFunctionExpression.Build("char", [chrFunction.Expression])),

                // The expression is combined with local or global variable.
                ChainedMethodCall chainedMethodCall => ToBaseChainedMethodCall(chainedMethodCall),

                // Get a hex string for a hex string literal.
                HexStringLiteral hexStringLiteral => ToTsqlHexString(hexStringLiteral),

                QuotedIdentifier quotedIdentifier => ToTsqlIdentifier(quotedIdentifier),

                // like var_name
                Identifier identifier => ToTsqlIdentifier(identifier),

                // Determine whether a value is in an SQL expression.
                InPredicate inExpression => ToTsqlInPredicate(inExpression),

                // just a good old normal integer, NOT A BIG INTEGER.
                IntegerLiteral integerLiteral => ToTsqlIntegerLiteral(integerLiteral),

                // interval is not an integer literal
                IntervalExpression => throw new TranspilationNotImplementedException("IntervalExpression is not the same as IntegerLiteral."),

                // null expression determination.
                IsNullExpression nullExpression => ToTsqlIsNull(nullExpression),

                // pattern match, same as SQL server.
                LikeExpression likeExpression => ToInternalLike(likeExpression),

                // NOT in any cases.
                NotExpression notExpression => ToInternalNot(notExpression),

                // the NULL literal
                NullExpression nullExpression => ToInternalNullExpression(nullExpression),

                // an expression with parentheses.
                ParenthesizedExpression parenthesizedExpression => ToBaseParenthesizedExpression(parenthesizedExpression),

                // A simple comparison of values or a nested query that contains any, some, or all.
                QuantifiedComparisonPredicate quantifiedComparisonPredicate => ToTsqlQuantifiedPredicate(quantifiedComparisonPredicate),

                // real literal is able to be represent with decimal type in SQL Server.
                RealLiteral realLiteral => ConvertRealLiteralToBase(realLiteral),

                // DISTINCT with x OVER ()
                DistinctOverFunction distinctOverFunction => ToInternalDistinctOver(distinctOverFunction),

                // the GROUPING aggregate function.
                GroupingFunction groupingFunction => ToTsqlGroupingFunction(groupingFunction),

                // the LEFT function in SQL Server.
                LeftFunction leftFunction => ToInternalLeft(leftFunction),

                // the RIGHT function in SQL Server.
                RightFunction rightFunction => ConvertRightFunctionToBase(rightFunction),

                // searched CASE expression
                SearchedCaseExpression searchedCaseExpression => ToInternalSearchedCase(searchedCaseExpression),

                // simple CASE expression, which is matched with specific expression like CASE Color WHEN 'Red' THEN 1 ELSE 2 END
                SimpleCaseExpression simpleCaseExpression => ToInternalSimpleCase(simpleCaseExpression),

                // just a good old normal string, char, varchar, etc.
                StringLiteral stringLiteral => ToBaseStringLiteral(stringLiteral),

                // subquery like (SELECT * FROM T) or ((SELECT * FROM T) UNION (SELECT * FROM T))
                Subquery subquery => ToTsqlSubqueryExpression(subquery),

                // the unary expression with a operator, LIKE -1, ~0, and NOT EXISTS (SELECT * FROM T)
                UnaryExpression unaryExpression => ToUnaryExpressionNode(unaryExpression),

                // ROW_NUMBER is an analytic function.
                RowNumberFunction rowNumberFunction => ConvertRowNumberFunctionToBase(rowNumberFunction),

                // RANK is an analytic function.
                RankFunction rankFunction => ConvertRankFunctionToBase(rankFunction),

                // DENSE_RANK is an analytic function.
                DenseRankFunction denseRankFunction => ToInternalDenseRank(denseRankFunction),

                // NTILE is an analytic function.
                NtileFunction ntileFunction => ToInternalNtile(ntileFunction),

                // LAG is an analytic function.
                LagFunction lagFunction => ToInternalLag(lagFunction),

                // LEAD is an analytic function.
                LeadFunction leadFunction => ToInternalLead(leadFunction),

                // FIRST_VALUE is an analytic function.
                FirstValueFunction firstValueFunction => TranslateFirstValueFunction(firstValueFunction),

                // LAST_VALUE is an analytic function.
                LastValueFunction lastValueFunction => ToInternalLastValue(lastValueFunction),

                // a call with a window, like SUM(x) OVER (...), goes the way of a set function, which
                // prints its OVER clause.
                StandardFunctionExpression { Over: not null } windowed => ToTsqlSetFunctionExpression(new SetFunctionExpression(windowed.TextRange)
                {
                    Name = windowed.Name.Obj,
                    Expressions = windowed.Parameters.Select(p => p.Expression).ToArray(),
                    Over = windowed.Over,
                }),

                // a normal function like INSTR('', '')
                StandardFunctionExpression standardFunctionExpression => RewriteFunctionByName(standardFunctionExpression) is { } tifExp
                    ? TranslateExpression(tifExp)
                    : ToInternalStandardFunction(standardFunctionExpression),

                ConversionFunction conversionFunction => ToTsqlConversionFunction(conversionFunction),

                // trim function in SQL Server.
                TrimFunction trimFunction => ToTsqlTrimFunction(trimFunction),

                // replace function in SQL Server.
                ReplaceFunction replaceFunction => ConvertReplaceFunctionToBase(replaceFunction),

                ExtractFunction extractFunction => TranslateExtractFunction(extractFunction),

                // a built-in function without parameters.
                BuiltInFunctionWithoutParameters builtInFunctionWithoutParameters => ToBaseBuiltInFunction(builtInFunctionWithoutParameters),

                // the special expression for NULL determination in SQL Server.
                IsDistinctFromExpression isDistinctFromExpression => ToTsqlIsDistinctFrom(isDistinctFromExpression),

                // a set function expression, like SUM(x), AVG(x), MIN(x), etc...
                SetFunctionExpression setFunctionExpression => ToTsqlSetFunctionExpression(setFunctionExpression),

                // an * in an SQL expression.
                StarExpression => FullyQualifiedNameNode.CreateFromObject("*"),

                // Oracle's ROWNUM.
                RownumExpression rnExpr => aliasRewriteActive
                ? ToTsqlSetFunctionExpression(BuildRownumOver(rnExpr.TextRange))
                : FullyQualifiedNameNode.CreateFromObject("rn"),

                _ => throw new TranspilationNotImplementedException($"Unknown expression {expression.GetType().Name}. It might be a subquery."),
            };

        // Every unmatched node type has already thrown, so the result comes from one of the
        // converters above or from a null input.
        return ret;
    }

    /// <summary>
    /// Builds the Omni form of row_number() OVER (ORDER BY (SELECT NULL)). TranslateExpression uses
    /// it for ROWNUM while aliasRewriteActive is set; when the flag is clear, ROWNUM becomes a bare
    /// reference to a name rn instead. SQL Server requires an ORDER BY inside the OVER clause of
    /// ROW_NUMBER. Ordering by a constant subquery satisfies that without imposing any row order.
    /// Every node built here takes the ROWNUM token's text range.
    /// </summary>
    private SetFunctionExpression BuildRownumOver(TextRange textRange)
    {
        // The argument list is empty, because ROW_NUMBER takes no arguments and gets its numbering
        // entirely from the OVER clause.
        return new SetFunctionExpression(textRange)
        {
            Name = Identifier.Build("row_number"),
            Expressions = [],
            Over = new OverClause(textRange)
            {
                OrderBy = new OrderByClause(textRange)
                {
                    Items =
                    [
                        new DescendableExpression(textRange)
                        {
                            // The single sort key is a subquery rather than a literal NULL,
                            // because SQL Server rejects constants as window ORDER BY items but
                            // accepts a subquery that returns one.
                            Expressions =
                            [
                                new Subquery(textRange)
                                {
                                    // This is a plain query block with no set operations, so
                                    // JoinedQueries stays empty.
                                    Type = Parser.Omni.SubqueryType.QueryBlock,
                                    JoinedQueries = [],
                                    // SELECT NULL
                                    QueryBlock = new QueryBlock(textRange)
                                    {
                                        SelectList = new SelectList(textRange)
                                        {
                                            Items =
                                            [
                                                new SelectListItem(textRange)
                                                {
                                                    // Every row gets the same NULL key, so this clause
                                                    // ranks no row ahead of another.
                                                    Expression = new NullExpression(textRange),
                                                    Type = Parser.Omni.Ast.ColumnExpressionType.Standard,
                                                },
                                            ],
                                        },
                                    },
                                },
                            ],
                        },
                    ],
                },
            },
        };
    }


    /// <summary>
    /// Transpiles an OmniSQL Oracle implicit cursor attribute into a SQL Server expression.
    /// %ROWCOUNT → @@ROWCOUNT; %FOUND → (@@ROWCOUNT &gt; 0); %NOTFOUND → (@@ROWCOUNT = 0);
    /// %ISOPEN → (1 = 0) (implicit cursors are always closed).
    /// </summary>
    /// <param name="attribute">OmniSQL implicit cursor attribute to transpile.</param>
    /// <returns>The transpiled CoPPer SQL expression.</returns>
    private SqlExpression TranslateCursorAttribute(ImplicitCursorAttribute attribute)
    {
        // Maps each implicit cursor attribute to an expression over @@ROWCOUNT, the row count of
        // the last statement. For example, SQL%NOTFOUND after an UPDATE that touched no rows
        // becomes @@ROWCOUNT = 0, which is true. The tests are built as comparison nodes because
        // SQL Server has no boolean literal, which is also why ISOPEN is the constant-false 1 = 0.
        // Any other attribute type throws.
        SqlExpression ret =
            attribute.Type switch
            {
                // countOfRowsByLastSql
                ImplicitCursorAttributeType.RowCount => FullyQualifiedNameNode.CreateFromObject("@@ROWCOUNT"),

                // (Sql(countOfRowsByLastSql) > 0)
                ImplicitCursorAttributeType.Found => BinaryExpression2.Create(FullyQualifiedNameNode.CreateFromObject("@@ROWCOUNT"), Parser.TSQL.Base.OperatorType.GreaterThan, NumericLiteral.FromValue(0)),

                // (Sql(countOfRowsByLastSql) == 0)
                ImplicitCursorAttributeType.NotFound => BinaryExpression2.Create(FullyQualifiedNameNode.CreateFromObject("@@ROWCOUNT"), Parser.TSQL.Base.OperatorType.Equality, NumericLiteral.FromValue(0)),

                // (1 == 0)
                ImplicitCursorAttributeType.IsOpen => BinaryExpression2.Create(NumericLiteral.FromValue(1), Parser.TSQL.Base.OperatorType.Equality, NumericLiteral.FromValue(0)),

                _ => throw new TranspilationNotImplementedException($"Unknown ImplicitCursorAttributeType {attribute.Type}.")
            };

        return ret;
    }

    /// <summary>
    /// Transpiles an OmniSQL EXTRACT function into a SQL Server DATEPART function.
    /// </summary>
    /// <param name="extractFunction">OmniSQL EXTRACT function to transpile.</param>
    /// <returns>The transpiled CoPPer SQL expression.</returns>
    internal SqlExpression TranslateExtractFunction(ExtractFunction extractFunction)
    {
        // Maps each EXTRACT field to a DATEPART keyword. The singular and plural forms of
        // millisecond and microsecond share one keyword, day of week becomes WEEKDAY and day of
        // year becomes DAYOFYEAR. An unlisted field throws TranspilationNotImplementedException.
        var extractType =
            extractFunction.Type switch
            {
                ExtractFunctionType.Year => "YEAR",
                ExtractFunctionType.Quarter => "QUARTER",
                ExtractFunctionType.Month => "MONTH",
                ExtractFunctionType.Week => "WEEK",
                ExtractFunctionType.Day => "DAY",
                ExtractFunctionType.Dow => "WEEKDAY",
                ExtractFunctionType.Doy => "DAYOFYEAR",
                ExtractFunctionType.Hour => "HOUR",
                ExtractFunctionType.Minute => "MINUTE",
                ExtractFunctionType.Second => "SECOND",
                ExtractFunctionType.Millisecond or ExtractFunctionType.Milliseconds => "MILLISECOND",
                ExtractFunctionType.Microsecond or ExtractFunctionType.Microseconds => "MICROSECOND",
                ExtractFunctionType.TimezoneHour => "TZOFFSET",

                _ => throw new TranspilationNotImplementedException($"Unknown extract type: {extractFunction.Type}.")
            };

        // Builds DATEPART(part, source) as an Omni call. The part goes in as a name node rather
        // than a string literal, matching the keyword argument DATEPART takes. For example,
        // EXTRACT(MONTH FROM hire_date) becomes DATEPART(MONTH, hire_date).
        var sfe = StandardFunctionExpression.Build(
            "DATEPART",
            [
                FullName.Build(extractType),
                extractFunction.FromExpression,
            ]);

        // Calls ToInternalStandardFunction directly rather than TranslateExpression, so this
        // DATEPART call skips the RewriteFunctionByName lookup that other plain function calls
        // get.
        SqlExpression datePart = ToInternalStandardFunction(sfe);

        // DATEPART(TZOFFSET, ...) gives minutes, so the timezone hour is that value divided by 60.
        return extractFunction.Type == ExtractFunctionType.TimezoneHour
            ? BinaryExpression2.Create(datePart, Parser.TSQL.Base.OperatorType.Division, new NumericLiteral("60", extractFunction.TextRange))
            : datePart;
    }

    /// <summary>
    /// Transpiles an OmniSQL FETCH CURSOR statement into an array of CoPPer SQL fetch parts.
    /// </summary>
    /// <param name="fetchCursor">OmniSQL FETCH CURSOR statement to transpile.</param>
    /// <returns>An array of transpiled CoPPer SQL fetch parts.</returns>
    internal FetchStatement[] TranslateFetchCursor(FetchCursor? fetchCursor)
    {
        // A missing FETCH yields an empty array rather than null.
        if (fetchCursor == null)
            // ReSharper disable once RedundantEmptyArrayCreationExpression
            return [];

        // Only the cursor identifier is set in the initializer. The absolute flag, the direction,
        // the step expression and the INTO targets are applied afterwards.
        var fp = new FetchStatement(fetchCursor.TextRange)
        {
            CursorExpression = ToTsqlIdentifier(fetchCursor.Cursor),
        };

        // The Omni Global flag is carried over as the absolute flag, and ToOmniFetchCursor reads
        // it back into Global, so the pair round-trips; the direction likewise.
        fp.SetIsAbsolute(fetchCursor.Global);
        fp.SetFetchMode(ToTsqlFetchMode(fetchCursor.Mode));
        // A null step number translates to null through the null arm of TranslateExpression,
        // leaving VariableNode empty.
        fp.VariableNode = TranslateExpression(fetchCursor.StepNumber);

        var ret0 = fp;

        // The property pattern rejects both a null and an empty INTO list, and either one leaves
        // Variables untouched.
        if (fetchCursor.IntoVariables is { Length: > 0 } vars)
        {
            // Each INTO target is cast to Identifier, so a target of any other node type makes the
            // cast throw InvalidCastException.
            foreach (var v in vars.Select(i => (Identifier)i))
                ret0.Variables.Add(ToTsqlIdentifier(v));
        }

        // When a FETCH is present, the result is always a one-element array.
        return
        [
            ret0,
        ];
    }

    /// <summary>
    /// Converts a CoPPer SQL fetch part into an OmniSQL FETCH CURSOR statement.
    /// </summary>
    /// <param name="fetchPart">The CoPPer SQL fetch part to convert.</param>
    /// <returns>The converted OmniSQL FETCH CURSOR statement.</returns>
    internal FetchCursor ToOmniFetchCursor(FetchStatement fetchPart)
    {
        // Reverses TranslateFetchCursor, so VariableNode goes back to StepNumber.
        var fc = new FetchCursor(fetchPart.TextRange)
        {
            StepNumber = ToOmniExpression(fetchPart.VariableNode),
        };

        // The cursor name comes from CursorExpression and falls back to OffsetExpression when that
        // is null.
        fc.Cursor = ToOmniIdentifier(fetchPart.CursorExpression ?? fetchPart.OffsetExpression);
        fc.Global = fetchPart.GetIsAbsolute();
        fc.Mode = ToOmniFetchMode(fetchPart.GetFetchMode());

        // An empty variable list gives an empty array, never null, so IntoVariables is always
        // assigned.
        var vs = fetchPart.Variables.Select(ToOmniIdentifier).ToArray();

        fc.IntoVariables = vs;

        return fc;
    }

    /// <summary>
    /// From a result column expression in a windowing function, create the call to the OmniSQL FIRST_VALUE analytical function.
    /// </summary>
    /// <param name="result">The result column expression.</param>
    /// <returns>A SetFunctionExpression representing the equivalent OmniSQL FIRST_VALUE function.</returns>
    internal SetFunctionExpression ToOmniSetFunctionExpression(ComparisonNode2 result)
    {
        // A FIRST_VALUE window is stored as a ComparisonNode2 whose Right holds the value argument
        // and whose Left holds the OVER clause. This is the layout TranslateFirstValueFunction
        // produces, and this method reads it back.
        var arg = ToOmniExpression(result.Right);

        if (arg == null)
        {
            // Without an argument no FIRST_VALUE call can be built, so conversion stops with
            // TranspilationException.
            throw new TranspilationException(
                "A result column expression in a window function must be specified for FIRST_VALUE.");
        }

        // The name is fixed to FIRST_VALUE whatever the node held, and the call carries exactly
        // one argument, the converted Right side.
        return new SetFunctionExpression(result.TextRange)
        {
            // must be FIRST_VALUE
            Name = Identifier.Build("FIRST_VALUE"),
            Over = ToOmniOverClause(result.Left),
            Expressions = [arg],
            Type = SetFunctionExpressionType.AggregateOrAnalytic,
        };
    }

    /// <summary>
    /// From an OmniSQL FIRST_VALUE analytical function, create a result column expression for use in a ranking function.
    /// </summary>
    /// <param name="firstValueFunction">The OmniSQL FIRST_VALUE analytical function expression.</param>
    /// <returns>The equivalent result column for windowing functions.</returns>
    internal ComparisonNode2 TranslateFirstValueFunction(FirstValueFunction firstValueFunction)
    {
        // Packs FIRST_VALUE into a ComparisonNode2, with the translated argument in Right and the
        // translated OVER clause in Left. ToOmniSetFunctionExpression unpacks this exact layout,
        // so the two parts must stay in these slots.
        return new ComparisonNode2(firstValueFunction.TextRange)
        {
            Right = TranslateExpression(firstValueFunction.Expression),
            Left = ToBaseOverClause(firstValueFunction.Over),
        };
    }

    /// <summary>
    /// Convert a CoPPer SQL FOR clause into an equivalent OmniSQL FOR clause.
    /// </summary>
    /// <param name="forClause">The CoPPer SQL FOR clause to convert.</param>
    /// <returns>An equivalent OmniSQL FOR clause.</returns>
    internal SqlServerForClause? ToOmniSqlServerForClause(ForClauseNode? forClause)
    {
        // A null clause gives null.
        if (forClause == null)
            return null;

        // The three string parts move from Source, Filter and Condition into ElementName, RootName
        // and TargetNameSpaceUri respectively, each through ToOmniStringLiteral.
        var sfc = new SqlServerForClause(forClause.TextRange)
        {
            ElementName = ToOmniStringLiteral(forClause.Source),
            RootName = ToOmniStringLiteral(forClause.Filter),
            TargetNameSpaceUri = ToOmniStringLiteral(forClause.Condition),
        };

        // The clause type, XML mode, JSON mode and each directive are mapped member by member
        // between the two enum families. Any value without an arm throws
        // ArgumentOutOfRangeException naming forClause, so a new enum member needs its own arm in
        // each switch.
        sfc.Type =
            forClause.GetForClauseType() switch
            {
                Parser.TSQL.Base.ForClauseType.Invalid => Parser.Omni.ForClauseType.Invalid,
                Parser.TSQL.Base.ForClauseType.Browse => Parser.Omni.ForClauseType.Browse,
                Parser.TSQL.Base.ForClauseType.Xml => Parser.Omni.ForClauseType.Xml,
                Parser.TSQL.Base.ForClauseType.Json => Parser.Omni.ForClauseType.Json,
                _ => throw new ArgumentOutOfRangeException(
                    nameof(forClause),
                    forClause.GetForClauseType(),
                    null),
            };

        // Invalid is carried over as Invalid rather than rejected, and the same holds for the JSON
        // mode below.
        sfc.XmlType =
            forClause.GetForClauseXml() switch
            {
                Parser.TSQL.Base.ForClauseXmlType.Invalid => Parser.Omni.ForClauseXmlType.Invalid,
                Parser.TSQL.Base.ForClauseXmlType.Auto => Parser.Omni.ForClauseXmlType.Auto,
                Parser.TSQL.Base.ForClauseXmlType.Path => Parser.Omni.ForClauseXmlType.Path,
                Parser.TSQL.Base.ForClauseXmlType.Explicit => Parser.Omni.ForClauseXmlType.Explicit,
                Parser.TSQL.Base.ForClauseXmlType.Raw => Parser.Omni.ForClauseXmlType.Raw,
                _ => throw new ArgumentOutOfRangeException(
                    nameof(forClause),
                    forClause.GetForClauseXml(),
                    null),
            };

        sfc.JsonType =
            forClause.GetForClauseJson() switch
            {
                Parser.TSQL.Base.ForClauseJsonType.Invalid => Parser.Omni.ForClauseJsonType.Invalid,
                Parser.TSQL.Base.ForClauseJsonType.Auto => Parser.Omni.ForClauseJsonType.Auto,
                Parser.TSQL.Base.ForClauseJsonType.Path => Parser.Omni.ForClauseJsonType.Path,
                _ => throw new ArgumentOutOfRangeException(
                    nameof(forClause),
                    forClause.GetForClauseJson(),
                    null
                ),
            };

        // Directives keep their order. An unknown directive throws with the offending value and a
        // message.
        sfc.XmlDirectives = forClause.XmlDirectives
            .Select(
                i => i switch
                {
                    Parser.TSQL.Base.ForXmlDirective.Invalid => Parser.Omni.ForXmlDirective.Invalid,
                    Parser.TSQL.Base.ForXmlDirective.XmlData => Parser.Omni.ForXmlDirective.XmlData,
                    Parser.TSQL.Base.ForXmlDirective.XmlSchema => Parser.Omni.ForXmlDirective.XmlSchema,
                    Parser.TSQL.Base.ForXmlDirective.Elements => Parser.Omni.ForXmlDirective.Elements,
                    Parser.TSQL.Base.ForXmlDirective.Type => Parser.Omni.ForXmlDirective.Type,
                    Parser.TSQL.Base.ForXmlDirective.Base64 => Parser.Omni.ForXmlDirective.Base64,
                    Parser.TSQL.Base.ForXmlDirective.Root => Parser.Omni.ForXmlDirective.Root,
                    _ => throw new ArgumentOutOfRangeException(nameof(forClause), i, "Unknown FOR XML directive.")
                })
            .ToArray();

        // JSON directives come from the node's Items list, each converted by ToJsonDirective.
        sfc.JsonDirectives = forClause.Items
            .Select(ToJsonDirective).ToArray();

        // Invalid and None both collapse to None. As a result, a clause whose ELEMENTS modifier
        // was Invalid comes back the same as one with no modifier.
        sfc.ElementsModifier =
            forClause.GetForClauseElements() switch
            {
                Parser.TSQL.Base.ForClauseElementsModifierType.Invalid or Parser.TSQL.Base.ForClauseElementsModifierType.None => Parser.Omni.ForClauseElementsModifierType.None,
                Parser.TSQL.Base.ForClauseElementsModifierType.XsInil => Parser.Omni.ForClauseElementsModifierType.XsInil,
                Parser.TSQL.Base.ForClauseElementsModifierType.Absent => Parser.Omni.ForClauseElementsModifierType.Absent,
                _ => throw new ArgumentOutOfRangeException(
                    nameof(forClause),
                    forClause.GetForClauseElements(),
                    null),
            };

        return sfc;
    }

    /// <summary>
    /// Transpile a foreign key of CoPPer SQL into the OmniSQL equivalent.
    /// </summary>
    /// <param name="foreignKey">The CoPPer SQL foreign key to transpile.</param>
    /// <returns>An OmniSQL foreign key.</returns>
    internal ForeignKey ToOmniForeignKey(ForeignKeyConstraint foreignKey)
    {
        // Columns are mapped in order, so the nth local column stays paired with the nth
        // referenced column built below.
        var fk = new ForeignKey(foreignKey.TextRange)
        {
            NotForReplication = foreignKey.IsNotForReplication(),

            Columns = foreignKey.Columns.Select(ToOmniIdentifier).ToArray(),
        };

        // An action equal to the enum default is treated as absent and left null. Any other value
        // is wrapped in a ForeignKeyAction whose Type comes from ToOmniReferentialActionType, and
        // each new action node takes TextRange.Empty.
        var refClause = new ReferencesClause(foreignKey.TextRange)
        {
            ReferencedTable = ToOmniFullName(foreignKey.ReferencedTable),
            ReferencedColumns = foreignKey.ReferencedColumns.Select(ToOmniIdentifier).ToArray(),

            DeleteAction =
                foreignKey.GetDeleteAction() == default
                ? null
                : new Parser.Omni.Ast.ForeignKeyAction(TextRange.Empty)
                {
                    Type = ToOmniReferentialActionType(foreignKey.GetDeleteAction()),
                },

            UpdateAction =
                foreignKey.GetUpdateAction() == default
                ? null
                : new Parser.Omni.Ast.ForeignKeyAction(TextRange.Empty)
                {
                    Type = ToOmniReferentialActionType(foreignKey.GetUpdateAction()),
                },
        };

        fk.References = refClause;

        return fk;
    }

    /// <summary>
    /// Transpile an OmniSQL foreign key into a CoPPer SQL foreign key.
    /// </summary>
    /// <param name="foreignKey">The OmniSQL foreign key to transpile.</param>
    /// <returns>A CoPPer SQL foreign key.</returns>
    internal ForeignKeyConstraint? TranslateForeignKey(ForeignKey? foreignKey)
    {
        // A null key gives null.
        if (foreignKey == null)
            return null;

        var fk = new ForeignKeyConstraint(foreignKey.TextRange);
        fk.SetNotForReplication(foreignKey.NotForReplication);

        // For a null Columns array the lifted comparison is false, so null and empty both skip the
        // loop and leave fk.Columns as created.
        if (foreignKey.Columns?.Length > 0)
        {
            foreach (var colName in foreignKey.Columns)
                fk.Columns.Add(ToTsqlIdentifier(colName));
        }

        var refClause = foreignKey.References;

        // Without a references clause the referenced table stays unset and no referenced columns
        // are added.
        if (refClause != null)
        {
            fk.ReferencedTable = ToInternalFullName(refClause.ReferencedTable);

            // This is the same null-or-empty guard as for the local columns, which keeps the two
            // lists in matching order.
            if (refClause.ReferencedColumns?.Length > 0)
            {
                foreach (var colName in refClause.ReferencedColumns)
                    fk.ReferencedColumns.Add(ToTsqlIdentifier(colName));
            }
        }

        return fk;
    }
}
