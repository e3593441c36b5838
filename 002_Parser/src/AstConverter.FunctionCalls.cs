/*
 * Converts between T-SQL parse nodes and the dialect-neutral model in both directions, using
 * paired ToInternal/ToOmni methods that copy each field into its counterpart slot. Most
 * conversions pass a null input straight through as null. Qualified names go through
 * ToOmniFullName and ToInternalFullName, which the full-text, XML and function conversions all
 * reuse. A T-SQL function call is tried as an XML cast, then as an XML exist test, and only then
 * kept as a standard function. Two string helpers parse cast type names, and
 * FindReferencedColumnIdentifier walks a resolved table definition to pick its key column.
 */
using System;
using System.Linq;
using Parser.Base;
using Parser.Omni.Ast;
using Parser.TSQL.Base;
using Util.Extensions;

// ReSharper disable ConvertToUsingDeclaration

internal partial class AstConverter
{
    /// <summary>
    /// Maps the parameter-type enum one to one, so a value added to the T-SQL enum and not listed
    /// here throws ArgumentOutOfRangeException. Secondary becomes Language and Primary becomes
    /// SearchCondition.
    /// </summary>
    internal FreeTextFunction ToOmniFreeTextFunction(FreeTextFunctionNode value) { var r = new FreeTextFunction(value.TextRange); r.ParameterType = value.GetFreeTextType() switch { Parser.TSQL.Base.FreeTextFunctionParameterType.Invalid => Parser.Omni.FreeTextFunctionParameterType.Invalid, Parser.TSQL.Base.FreeTextFunctionParameterType.ColumnList => Parser.Omni.FreeTextFunctionParameterType.ColumnList, Parser.TSQL.Base.FreeTextFunctionParameterType.SingleColumn => Parser.Omni.FreeTextFunctionParameterType.SingleColumn, Parser.TSQL.Base.FreeTextFunctionParameterType.Star => Parser.Omni.FreeTextFunctionParameterType.Star, _ => throw new ArgumentOutOfRangeException(nameof(value.GetFreeTextType), value.GetFreeTextType(), null) }; r.Columns = value.Items.Select(ToOmniFullName).ToArray(); r.Language = ToOmniExpression(value.Secondary); r.SearchCondition = ToOmniExpression(value.Primary); return r; }
    /// <summary>
    /// Bounds map by position: FirstBound is the search condition, SecondBound the language and
    /// ThirdBound the top-N limit.
    /// </summary>
    internal FreeTextTableFunction ToOmniFreeTextTableFunction(TableOptionsNode3 value) { return new FreeTextTableFunction(value.TextRange) { TableName = this.ToOmniFullName(value.Table), SearchCondition = ToOmniExpression(value.FirstBound), Language = ToOmniExpression(value.SecondBound), TopN = ToOmniExpression(value.ThirdBound), SelectList = value.Items.Select(ToOmniSelectListItem).ToArray() }; }

    internal TableSourceList ToInternalFromClause(FromClause fromClause)
    {
        if (fromClause == null)
            return null;

        var result = new TableSourceList(fromClause.TextRange);
        // Select is lazy here, so each item is converted when AddRange enumerates it.
        var filters = fromClause.Items.Select(ToTableReferenceModel);
        result.TableSources.AddRange(filters);
        return result;
    }

    /// <summary>
    /// Mirrors ToInternalFromClause, but copies the items into an array so the result does not
    /// depend on the source list later.
    /// </summary>
    internal FromClause ToOmniFromClause(TableSourceList filter)
    {
        if (filter == null)
            return null;

        var result = new FromClause(filter.TextRange)
        {
            Items = filter.TableSources.Select(ToFromClauseItem).ToArray()
        };
        return result;
    }

    internal FullName ToOmniFullName(FullyQualifiedNameNode value)
    {
        if (value == null)
            return null;

        // A schema is filled in only when a database is named without one: for MyDb..Orders,
        // Parent2 is MyDb, Parent becomes dbo and Obj is Orders.
        var parent = this.ToOmniIdentifier(value.SchemaIdentifier);

        if (parent == null && value.DatabaseIdentifier != null)
            parent = new Identifier(value.TextRange) { Name = "dbo" };

        var result = new FullName(value.TextRange)
        {
            Parent3 = this.ToOmniIdentifier(value.ServerIdentifier),
            Parent2 = this.ToOmniIdentifier(value.DatabaseIdentifier),
            Parent = parent,
            Obj = this.ToOmniIdentifier(value.ObjectIdentifier),
            Info = value.Info
        };
        return result;
    }

    internal FullyQualifiedNameNode ToInternalFullName(FullName value)
    {
        if (value == null)
            return null;

        // A one-part name in a variable context is emitted as a bare object identifier carrying
        // the variable prefix, rather than through the normal per-slot mapping.
        if (AllowBareIdentifiers() && value.Parent == null && value.Parent2 == null && value.Parent3 == null && IsVariableContext(value.Info))
        {
            var bothPartsMappedToName3 = new FullyQualifiedNameNode(value.TextRange);
            var objectName = new SimpleName(value.Obj.TextRange);
            objectName.Name = EnsureVariablePrefix(value.Obj?.Name);
            bothPartsMappedToName3.ObjectIdentifier = objectName;
            return bothPartsMappedToName3;
        }

        // Slots map back one to one: Parent3 to server, Parent2 to database, Parent to schema and
        // Obj to object.
        var result = new FullyQualifiedNameNode(value.TextRange)
        {
            ServerIdentifier = this.ToTsqlIdentifier(value.Parent3),
            DatabaseIdentifier = this.ToTsqlIdentifier(value.Parent2),
            SchemaIdentifier = this.ToTsqlIdentifier(value.Parent),
            ObjectIdentifier = this.ToTsqlIdentifier(value.Obj),
        };
        return result;
    }

    /// <summary>
    /// The node's slots are named differently from the model's: the table goes into Language, the
    /// search condition into SearchKey, the language into SearchValue, the limit into Options and
    /// the alias into Query. ToOmniFullTextSearchTableReference reads the same slots back, so the
    /// two methods must change together.
    /// </summary>
    internal FullTextSearchNode ToInternalFullTextSearchTableReference(FullTextSearchTableReference value)
    {
        var result = new FullTextSearchNode(value.TextRange)
        {
            Language = this.ToInternalFullName(value.Table),
            SearchKey = TranslateExpression(value.SearchCondition),
            SearchValue = TranslateExpression(value.Language),
            Options = TranslateExpression(value.Limit)
        };
        result.SetFunctionType(this.ToTsqlFullTextSearchFunctionType(value.Type));
        result.Query = this.ToTsqlIdentifier(value.Alias);
        foreach (var column in value.Columns)
            result.Columns.Add(this.ToInternalFullName(column));
        return result;
    }

    internal FullTextSearchTableReference ToOmniFullTextSearchTableReference(FullTextSearchNode value)
    {
        var result = new FullTextSearchTableReference(value.TextRange)
        {
            Table = this.ToOmniFullName(value.Language),
            SearchCondition = ToOmniExpression(value.SearchKey),
            Language = ToOmniExpression(value.SearchValue),
            Limit = ToOmniExpression(value.Options),
            Type = this.ToOmniFullTextSearchFunctionType(value.GetFunctionType()),
            Alias = this.ToOmniIdentifier(value.Query),
            KeyColumn = FindReferencedColumnIdentifier(value.Language)
        };
        foreach (var column in value.Columns)
            result.Columns.Add(this.ToOmniFullName(column));
        return result;
    }

    /// <summary>
    /// Information:
    /// CONTAINSTABLE (
    ///     { table | view } 
    ///     , { column_name | ( column_list ) | * }
    ///     , ' &lt; contains_search_condition &gt; '    
    ///     [ , LANGUAGE language_term ]
    ///     [ , top_n_by_rank ]
    /// )
    /// <br />
    /// FREETEXTTABLE (
    /// { table | view }
    /// , { column_name | ( column_list ) }
    /// , ' freetext_string '
    /// [ , LANGUAGE language_term]
    /// [ , top_n_by_rank ]
    /// )
    /// </summary>
    static Identifier FindReferencedColumnIdentifier(FullyQualifiedNameNode table)
    {
        // Finds a key column in the resolved table's definition: the first identity or increment
        // column wins, then a single-column primary key, and otherwise a column with Extra set,
        // but only if exactly one such column exists.
        var constraints = table?.Info?.EndReference?.Construct;
        if (constraints == null)
            return null;

        ColumnDefinitionNode2 idColumns = null;
        var idColumnCount = 0;
        // Items are tested in tree order and each is checked for identity before primary key, so
        // an earlier item that qualifies either way wins over a later one.
        foreach (var constraintSource in constraints.GetAllChildrenRecursivelyOfType<TableItem>())
        {
            if (constraintSource.DefaultValue is { } column)
            {
                var cName = column.Name?.Name;
                if (cName != null && column.IdentityOptions != null)
                    return new Identifier(TextRange.Empty) { Name = cName };
            }

            if (constraintSource.Options is { } constraint)
            {
                if (constraint.GetConstraintType() == Parser.TSQL.Base.TableConstraintType.PrimaryKey)
                {
                    // A composite primary key, with a Columns count other than 1, gives no key
                    // here, so the search continues.
                    if (constraint.Columns is { Count: 1 } cs && cs[0] is { Constraint: { } c })
                        if (c.ObjectIdentifier?.Name is { } cName)
                            return new Identifier(TextRange.Empty) { Name = cName };
                }
            }


            // Columns with Extra set are only counted here. With two such columns and no identity
            // or single-column key, idColumnCount is 2 and the method returns null.
            if (constraintSource.DefaultValue is { } c2)
            {
                if (c2.Extra != null)
                {
                    idColumns = c2;
                    idColumnCount++;
                }
            }
        }

        if (idColumnCount == 1)
        {
            var cName = idColumns?.Name?.Name;
            if (cName != null)
                return new Identifier(TextRange.Empty) { Name = cName };
        }

        return null;
    }

    /// <summary>
    /// The model's Distinct flag is stored in the node's negation flag, and
    /// ToOmniFunctionCallParameter reads it back from there.
    /// </summary>
    internal WrappedNode6 ToInternalFunctionCallParameter(Parser.Omni.Ast.FunctionCallParameter value)
    {
        var result = new WrappedNode6(value.TextRange);
        result.SetNegated(value.Distinct);
        result.Operand = TranslateExpression(value.Expression);
        return result;
    }

    internal Parser.Omni.Ast.FunctionCallParameter ToOmniFunctionCallParameter(WrappedNode6 value)
    {
        var result = new Parser.Omni.Ast.FunctionCallParameter(value.TextRange)
        {
            Distinct = value.IsNegated(),
            Expression = ToOmniExpression(value.Operand)
        };
        return result;
    }

    /// <summary>
    /// Order matters: the XML cast and exist builders return null when the call does not match
    /// their shape, and the ?? chain then falls through to a standard function.
    /// </summary>
    internal Parser.Omni.Ast.Expression ConvertFunctionExpression(QueryOptionsNode value) { return BuildXmlCastFunction(value) ?? (Parser.Omni.Ast.Expression)BuildXmlExistsFunction(value) ?? ToOmniStandardFunction(value); }

    private Parser.Omni.Ast.XmlExistsFunction BuildXmlExistsFunction(QueryOptionsNode value)
    {
        // Recognises col.exist(xquery): the method name sits in the object slot, so the column and
        // its qualifiers sit one slot higher.
        if (value.Name.GetObjectName4()?.EqualsSimple("exist") != true)
            return null;

        if (!(value.Options is { Count: 1 } ps && ps[0] is { Operand: { } xQuery }))
            return null;

        // When the call is not classified as an XML method, it is refused if classified as a
        // variable, column, parameter, constant or literal XML method, and otherwise accepted only
        // with a quoted string literal argument.
        if (!(value.Name?.Info is { Type: ContextType.XmlMethod }))
        {
            if (value.Name.Info is { Type: ContextType.VariableOrColumnXmlMethod or ContextType.ParameterOrConstantOrLiteralXmlMethod })
                return null;

            if (xQuery is not QuotedStringLiteral)
                return null;
        }

        var name = ToOmniFullName(value.Name);
        // Every part moves down one slot to drop the method name: for t.col.exist('/a'), Parent is
        // col and Parent2 is t, so the row becomes Obj col with Parent t.
        if (!(name?.Parent is { } columnName))
            return null;

        var row = new FullName(value.Name.TextRange)
        {
            Obj = columnName,
            Parent = name.Parent2,
            Parent2 = name.Parent3,
        };

        return new Parser.Omni.Ast.XmlExistsFunction(value.TextRange)
        {
            XQuery = ToOmniExpression(xQuery),
            PassingClause = new XmlPassingClause(TextRange.Empty)
            {
                ByValue = true,
                Items = new[] { new AliasedExpression(TextRange.Empty)
                {
                    Expression = row,
                } }
            }
        };
    }

    private Parser.Omni.Ast.XmlCastFunction BuildXmlCastFunction(QueryOptionsNode value)
    {
        if (value.Name.GetObjectName4()?.EqualsSimple("query") != true)
            return null;

        // Needs exactly two arguments, an XPath and a quoted string literal naming the target
        // type, as in col.query('/a', 'int').
        if (!(value.Options is { Count: 2 } ps && ps[0] is { Operand: { } xPath } && ps[1] is { Operand: QuotedStringLiteral dataType }))
            return null;

        if (!(value.Name?.Info is { Type: ContextType.XmlMethod }))
        {
            if (value.Name.Info is { Type: ContextType.VariableOrColumnXmlMethod or ContextType.ParameterOrConstantOrLiteralXmlMethod })
                return null;

            // Without XML-method context, the type literal must also name a type that
            // IsKnownSqlTypeName accepts.
            if (xPath is not QuotedStringLiteral || !IsKnownSqlTypeName(dataType.GetName()))
                return null;
        }

        var name = ToOmniFullName(value.Name);
        if (!(name?.Parent is { } columnName))
            return null;

        var row = new FullName(value.Name.TextRange)
        {
            Obj = columnName,
            Parent = name.Parent2,
            Parent2 = name.Parent3,
        };

        return new Parser.Omni.Ast.XmlCastFunction(value.TextRange)
        {
            Expression = row,
            XPath = ToOmniExpression(xPath),
            DataType = ParseDataTypeDefinition(dataType.GetName())
        };
    }

    /// <summary>
    /// Strips one leading N or n, the quotes and any argument list, then compares the uppercase
    /// name with a fixed list plus names from StringResolver. Example: N'decimal(10,2)' becomes
    /// decimal(10,2), then DECIMAL, and is accepted.
    /// </summary>
    static bool IsKnownSqlTypeName(string literalValue)
    {
        var trimmed = literalValue.Trim();
        if (trimmed.StartsWith("N") || trimmed.StartsWith("n"))
            trimmed = trimmed.Substring(1);
        trimmed = trimmed.Trim('\'').Trim();
        // When there is no parenthesis, the whole trimmed text is taken as the type name.
        var functionName = trimmed.IndexOf('(') is var openParen and >= 0 ? trimmed.Substring(0, openParen) : trimmed;
        var typeName = functionName.Trim().ToUpperInvariant();
        return typeName is
            "BIGINT" or "BIT" or "DATE" or "DATETIME" or "DATETIME2" or "DECIMAL" or "FLOAT" or "INT" or "MONEY" or "NCHAR" or "NVARCHAR" or "SMALLINT" or "TIME" or "TINYINT" or "UNIQUEIDENTIFIER" or "CHAR" or "VARCHAR" or "VARBINARY"
            || typeName == StringResolver.GetString(-322566339)
            || typeName == StringResolver.GetString(-322534834)
            || typeName == StringResolver.GetString(-322534260)
            || typeName == StringResolver.GetString(-322554274)
            || typeName == StringResolver.GetString(-322534001)
            || typeName == StringResolver.GetString(-322533927)
            || typeName == StringResolver.GetString(-322534113);
    }

    /// <summary>
    /// Normalises the literal the same way as IsKnownSqlTypeName, then splits off the text between
    /// the first parentheses. Example: 'decimal(10, 2)' gives type name decimal and args 10, 2, so
    /// Decimal with precision 10 and scale 2.
    /// </summary>
    static DataTypeDefinition ParseDataTypeDefinition(string dataType)
    {
        var normalized = dataType.Trim();
        if (normalized.StartsWith("N") || normalized.StartsWith("n"))
            normalized = normalized.Substring(1);
        normalized = normalized.Trim('\'').Trim();
        var typeName = normalized;
        string args = null;
        var openParen = normalized.IndexOf('(');
        if (openParen >= 0)
        {
            var closeParen = normalized.IndexOf(')', openParen);
            typeName = normalized.Substring(0, openParen).Trim();
            // Without a closing parenthesis, the arguments run to the end of the string.
            args = normalized.Substring(openParen + 1, (closeParen >= 0 ? closeParen : normalized.Length) - openParen - 1).Trim();
        }
        var type = typeName.ToUpperInvariant() switch
        {
            "BIGINT" => OmniType.BigInt,
            "BIT" => OmniType.Bit,
            "DATE" => OmniType.Date,
            "DATETIME" => OmniType.DateTime,
            "DATETIME2" => OmniType.DateTime2,
            "DECIMAL" => OmniType.Decimal,
            "FLOAT" => OmniType.Float,
            "INT" => OmniType.Int,
            "MONEY" => OmniType.Money,
            "CHAR" => OmniType.Char,
            "NCHAR" => OmniType.NChar,
            "NVARCHAR" => OmniType.NVarchar,
            "SMALLINT" => OmniType.SmallInt,
            "TIME" => OmniType.Time,
            "TINYINT" => OmniType.TinyInt,
            "UNIQUEIDENTIFIER" => OmniType.UniqueIdentifier,
            "VARCHAR" => OmniType.Varchar,
            "VARBINARY" => OmniType.VarBinary,
            var t when t == StringResolver.GetString(-322566339) => OmniType.Int,
            var t when t == StringResolver.GetString(-322534834) => OmniType.Decimal,
            var t when t == StringResolver.GetString(-322554274) => OmniType.Float,
            var t when t == StringResolver.GetString(-322534001) => OmniType.Money,
            var t when t == StringResolver.GetString(-322534260) => OmniType.VarBinary,
            var t when t == StringResolver.GetString(-322534223) => OmniType.VarBinary,
            _ => OmniType.Varchar,
        };

        var res = new DataTypeDefinition(TextRange.Empty) { Type = type };
        // An argument list of NULL, or one that is empty, leaves precision and scale unset. A part
        // that does not parse as an integer is skipped without error.
        if (!String.IsNullOrEmpty(args) && !args.EqualsSimple("NULL"))
        {
            var parts = args.Split(',');
            if (Int32.TryParse(parts[0].Trim(), out var precision))
                res.Precision = new IntegerLiteral(precision.ToString(), TextRange.Empty);
            if (parts.Length > 1 && Int32.TryParse(parts[1].Trim(), out var scale))
                res.Scale = new IntegerLiteral(scale.ToString(), TextRange.Empty);
        }

        return res;
    }

    /// <summary>
    /// StaticClassName maps to Value, and a null class name stays null. The function Type is not
    /// carried over to the node.
    /// </summary>
    internal virtual QueryOptionsNode ToInternalStandardFunction(Parser.Omni.Ast.StandardFunctionExpression value) { var result = new QueryOptionsNode(value.TextRange) { Name = ToInternalFullName(value.Name), Value = value.StaticClassName == null ? null : ToTsqlIdentifier(value.StaticClassName) }; result.Options.AddRange(value.Parameters.Select(ToInternalFunctionCallParameter)); return result; }

    internal Parser.Omni.Ast.StandardFunctionExpression ToOmniStandardFunction(QueryOptionsNode value)
    {
        // A getschema call becomes query wrapping an inner query that takes the original
        // arguments. Any static class name on the call is not kept.
        if (value.Name?.GetObjectName4()?.EqualsSimple("getschema") == true)
        {
            return new Parser.Omni.Ast.StandardFunctionExpression(value.TextRange)
            {
                Name = Parser.Omni.Ast.FullName.Build("query"),
                Type = Parser.Omni.FunctionType.Standard,
                Parameters = new[]
                {
                    Parser.Omni.Ast.FunctionCallParameter.Build(new Parser.Omni.Ast.StandardFunctionExpression(value.TextRange)
                    {
                        Name = Parser.Omni.Ast.FullName.Build("query"),
                        Type = Parser.Omni.FunctionType.Standard,
                        Parameters = value.Options.Select(ToOmniFunctionCallParameter).ToArray()
                    })
                }
            };
        }

        return new Parser.Omni.Ast.StandardFunctionExpression(value.TextRange)
        {
            Name = ToOmniFullName(value.Name),
            StaticClassName = value.Value == null ? null : ToOmniIdentifier(value.Value),
            Parameters = value.Options.Select(ToOmniFunctionCallParameter).ToArray(),
            Type = Parser.Omni.FunctionType.Standard
        };
    }

    /// <summary>
    /// Renames the function in place when its object name has an entry in FunctionAliases. A
    /// missing or empty name is left unchanged.
    /// </summary>
    protected virtual void ApplyFunctionAlias(QueryOptionsNode source)
    {
        var name = source.Name?.ObjectIdentifier?.Name; if (name is not { Length: > 0 }) return;
        if (FunctionAliases.TryGetValue(name, out var replacement)) source.Name.ObjectIdentifier.Name = replacement;
    }
}
