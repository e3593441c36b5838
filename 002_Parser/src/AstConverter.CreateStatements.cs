/*
 * Maps statement and expression nodes between the neutral Omni tree and the T-SQL tree, with one
 * method for each direction of each construct. The ToTsql methods mostly return arrays, so one
 * neutral statement can become several dialect statements; Continue, for example, can gain an IF
 * wrapper. The ToOmni methods return a single node. Names, identifiers, expressions, data types
 * and nested statements are handed to shared helpers on this partial class, such as
 * ToOmniFullName, ToInternalFullName, TranslateExpression and TranspileStatements. Several pairs
 * keep neutral fields in T-SQL members with unrelated names, so each method must read back exactly
 * the members its partner writes.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Parser.Base;
using Statement             = Parser.TSQL.Base.Ast.Statement;
using OmniStatement         = Parser.Omni.Ast.Statement;

internal partial class AstConverter
{
    /// <summary>
    /// Takes the comment text from Target and the optional object name from Text2, so a comment on
    /// no named object still converts.
    /// </summary>
    internal Parser.Omni.Ast.Comment ToOmniComment(CommentStatement2 ast){
        Parser.Omni.Ast.Comment retNode = new Parser.Omni.Ast.Comment(ast.TextRange);

        retNode.Type = ast.GetCommentType();
        
        retNode.CommentLiteral = this.ToOmniStringLiteral(ast.Target);

        // A null Text2 gives a nameless comment instead of passing null to the full-name
        // converter.
        retNode.Name = ast.Text2 != null ?
            this.ToOmniFullName(ast.Text2) :
            null;

        return retNode;
    }

    /// <summary>
    /// Reverses ToOmniComment by writing the literal back to Target and the name to Text2, so a
    /// round trip keeps both in the same members; the single node is wrapped in an array to match
    /// the statement-list result shape.
    /// </summary>
    internal CommentStatement2[] ToTsqlComment(Parser.Omni.Ast.Comment ast){
        var ret = new CommentStatement2(ast.TextRange);

        ret.SetCommentType(ast.Type);
        ret.Target = this.ToBaseStringLiteral(ast.CommentLiteral);
        ret.Text2 = ast.Name != null ? 
            this.ToInternalFullName(ast.Name) :
            null;

        var result = ret;

        return [result];
    }

    /// <summary>
    /// Only the transaction name is carried across; nothing else on the T-SQL commit node reaches
    /// the neutral node.
    /// </summary>
    internal Parser.Omni.Ast.CommitTran ToOmniCommitTran(CommitTransaction ast){
        return new Parser.Omni.Ast.CommitTran(ast.TextRange)
        {
            Transaction = ToOmniIdentifier(ast.Name)
        };
    }

    internal CommitTransaction[] ToTsqlCommitTran(Parser.Omni.Ast.CommitTran ast){

        var ret = new CommitTransaction(ast.TextRange)
        {
            Name = ToTsqlIdentifier(ast.Transaction)
        };

        var result = ret;

        return [result];
    }

    /// <summary>
    /// Copies each known parameter kind to the neutral enum value of the same name; any other value
    /// throws ArgumentOutOfRangeException, so a kind without a mapping cannot pass through
    /// unnoticed.
    /// </summary>
    internal Parser.Omni.Ast.ContainsFunction ToOmniContainsFunction(ContainsPredicate ast){
        // The member pairing is not by name: the search condition comes from FirstOperand, the
        // language from SecondOperand, the property from SearchColumns and its name from
        // SearchTerm, while Columns keeps the order of Arguments.
        return new Parser.Omni.Ast.ContainsFunction(ast.TextRange)
        {
            ParameterType = ast.GetFunctionParameterType() switch 
            {
                Parser.TSQL.Base.ContainsFunctionParameterType.Invalid      => Parser.Omni.ContainsFunctionParameterType.Invalid,
                Parser.TSQL.Base.ContainsFunctionParameterType.ColumnList   => Parser.Omni.ContainsFunctionParameterType.ColumnList,
                Parser.TSQL.Base.ContainsFunctionParameterType.SingleColumn => Parser.Omni.ContainsFunctionParameterType.SingleColumn,
                Parser.TSQL.Base.ContainsFunctionParameterType.Property     => Parser.Omni.ContainsFunctionParameterType.Property,
                Parser.TSQL.Base.ContainsFunctionParameterType.Star         => Parser.Omni.ContainsFunctionParameterType.Star,
                _ => throw new ArgumentOutOfRangeException(nameof(ast), ast.GetFunctionParameterType(), null)
            },
            Columns   = ast.Arguments.Select(this.ToOmniFullName).ToArray(),
            Property  = this.ToOmniIdentifier(ast.SearchColumns),
            PropertyName = this.ToOmniStringLiteral(ast.SearchTerm),
            Language  = ToOmniExpression(ast.SecondOperand),
            SearchCondition = ToOmniExpression(ast.FirstOperand),
        };
    }

    /// <summary>
    /// Stores a CONTAINSTABLE call in an IndexDefinition2: the table name in Owner, the search
    /// condition in Filegroup, the language in PartitionScheme, top-N in Compression and the select
    /// list in IndexColumns. ToOmniContainsTableFunction reads the same members, so a change to one
    /// side must be made on the other. Unlike most methods here, it returns a bare node, not an
    /// array.
    /// </summary>
    internal IndexDefinition2 ToTsqlContainsTableFunction(Parser.Omni.Ast.ContainsTableFunction ast){
        var ret = new IndexDefinition2(ast.TextRange)
        {
            Owner = this.ToInternalFullName(ast.TableName),
            Filegroup = TranslateExpression(ast.SearchCondition),
            PartitionScheme = TranslateExpression(ast.Language),
            Compression  = TranslateExpression(ast.TopN),
        };

        // Select-list items are appended in their neutral order.
        ret.IndexColumns.AddRange(ast.SelectList.Select(this.ToInternalSelectListItem));

        return ret;
    }

    internal Parser.Omni.Ast.ContainsTableFunction ToOmniContainsTableFunction(IndexDefinition2 ast){
        return new Parser.Omni.Ast.ContainsTableFunction(ast.TextRange)
        {
            TableName = this.ToOmniFullName(ast.Owner),
            SearchCondition = ToOmniExpression(ast.Filegroup),
            Language = ToOmniExpression(ast.PartitionScheme),
            TopN  = ToOmniExpression(ast.Compression),
            SelectList = ast.IndexColumns.Select(this.ToOmniSelectListItem).ToArray()
        };
    }

    /// <summary>
    /// A CONTINUE with a WHEN condition becomes an IF whose THEN branch is a plain statement. When
    /// TranslateExpression gives null, the plain statement is returned alone. Example: CONTINUE
    /// WHEN x &gt; 5 yields IF (x &gt; 5) followed by the plain statement.
    /// </summary>
    internal Statement[] ToTsqlContinue(Parser.Omni.Ast.Continue ast){
        PlainStatement stmt = new PlainStatement(ast.TextRange);

        var expr = TranslateExpression(ast.WhenCondition);

        if (expr != null)
        {
            // The same PlainStatement object is the THEN branch, and both nodes share the source
            // TextRange.
            return [new IfElseStatement(ast.TextRange){
                Condition = expr, 
                ThenStatement  = stmt
            }];
        }

        return[stmt];
    }

    /// <summary>
    /// Every PlainStatement becomes a Continue with no condition; a WHEN condition is not recovered
    /// from an enclosing IF here.
    /// </summary>
    internal Parser.Omni.Ast.Continue ToOmniContinue(PlainStatement ast){
        return new Parser.Omni.Ast.Continue(ast.TextRange);
    }

    /// <summary>
    /// Rewrites neutral conversion functions as a convert or try_convert call whose first argument
    /// is the conversion function's name, built as a FullName. Example: TO_NUMBER(x, fmt) with no
    /// default-on-error value gives convert(to_number, x, fmt). When a default is set, the name
    /// becomes try_convert, and the default value is only tested for null; it is not passed on.
    /// </summary>
    internal SqlExpression ToTsqlConversionFunction(Parser.Omni.Ast.ConversionFunction ast){

        // Interval conversions and any unlisted type throw TranspilationNotImplementedException
        // before any node is built.
        var function = ast.Type switch
        {
            Parser.Omni.ConversionFunctionType.ToDate            => "to_date",
            Parser.Omni.ConversionFunctionType.ToTimestamp       => "to_timestamp",
            Parser.Omni.ConversionFunctionType.ToTimestampTz     => "to_timestamp_tz",
            Parser.Omni.ConversionFunctionType.ToNumber          => "to_number",
            Parser.Omni.ConversionFunctionType.ToBinaryDouble    => "to_binary_double",
            Parser.Omni.ConversionFunctionType.ToBinaryFloat     => "to_binary_float",
            Parser.Omni.ConversionFunctionType.ToDsInterval      => throw new TranspilationNotImplementedException("'ToDsInterval' is not supported.", null),
            Parser.Omni.ConversionFunctionType.ToYMinInterval    => throw new TranspilationNotImplementedException("'ToYMinInterval' is not supported.", null),
            _ => throw new TranspilationNotImplementedException($"'{ast.Type}' ain't handled.", null)
        };
        
        var functionName = ast.DefaultOnConversionError != null ? "try_convert" : "convert";

        var typeName = Parser.Omni.Ast.FullName.Build(function);
        var format = ast.Format;
        // The format is appended only when present, so the call has either two or three arguments.
        var parameters = 
            format != null ?
                new Parser.Omni.Ast.Expression[]{ typeName, ast.Expression, format } :
                new Parser.Omni.Ast.Expression[]{ typeName, ast.Expression };

        // The call is assembled as a neutral standard function and then sent through
        // ToInternalStandardFunction, so the T-SQL output follows that function path.
        return ToInternalStandardFunction(Parser.Omni.Ast.StandardFunctionExpression.Build(functionName, parameters));
    }

    /// <summary>
    /// Keeps CONVERT(type, expr, style) in a PredicateExpression, with the data type in Selector,
    /// the expression in WhenValue and the style in ElseValue. ToOmniConvertFunction reads these
    /// same three members back. The try form becomes a TryConvertFunction, as ConvertSpecificFunction
    /// reads it.
    /// </summary>
    internal TypedNodeBase ToTsqlConvertFunction(Parser.Omni.Ast.ConvertFunction ast){
        if (ast.IsTry)
        {
            return new TryConvertFunction(ast.TextRange)
            {
                Source = ToBaseDataType(ast.DataType),
                Left = TranslateExpression(ast.Expression),
                Right = TranslateExpression(ast.Style)
            };
        }

        return new PredicateExpression(ast.TextRange)
        {
           Selector   = ToBaseDataType(ast.DataType),
           WhenValue  = TranslateExpression(ast.Expression),
           ElseValue  = TranslateExpression(ast.Style)
        };
    }

    internal Parser.Omni.Ast.ConvertFunction ToOmniConvertFunction(PredicateExpression ast){
        return new Parser.Omni.Ast.ConvertFunction(ast.TextRange)
        {
            DataType = ToOmniDataType(ast.Selector),
            Expression = ToOmniExpression(ast.WhenValue),
            Style = ToOmniExpression(ast.ElseValue)
        };
    }

    /// <summary>
    /// The body must be exactly one neutral Block; an empty body or several statements throws
    /// ArgumentException. The converted block must yield a single StatementBlock3, enforced by
    /// Guard.EnsureSingleElementOfType. That block goes into FunctionOptions, and the return
    /// variable goes into ExecuteAs, matching what ToOmniCreateFunction reads.
    /// </summary>
    internal CreateFunctionStatement[] ToTsqlCreateFunction(Parser.Omni.Ast.CreateFunction ast){
        if(ast.BodyStatements is not [Parser.Omni.Ast.Block block])
            throw new ArgumentException("Expects a block here");

        var statements = ToBaseBlock(block);
        var bodyBlock = Guard.EnsureSingleElementOfType<StatementBlock3>(statements, null);

        var retNode = new CreateFunctionStatement(ast.TextRange)
        {
            FunctionName = this.ToInternalFullName(ast.Name),
            ReturnType = this.ToBaseDataType(ast.ReturnType),
            ExecuteAs = ToVariableReference(ast.ReturnVariable),
            FunctionOptions = bodyBlock
        };

        // Parameters are appended in declaration order.
        retNode.Parameters.AddRange(ast.Parameters.Select(this.ToTsqlParameter));

        var result = retNode;

        return[result];
    }

    private Parser.Omni.Ast.CreateFunction ToOmniCreateFunction(CreateFunctionStatement ast){
        List<Parser.Omni.Ast.CreateFunctionItem> items = new ();

        // Options are read from ReturnColumns. Encryption throws, EXECUTE AS becomes a neutral
        // item, and every other option is dropped without error.
        foreach(FunctionOptionsNode option in ast.ReturnColumns) {
            switch(option.GetOption()){
                case Parser.TSQL.Base.FunctionOptionType.Encryption:
                    throw new TranspilationNotImplementedException("Function encryption is not supported", null);
                case Parser.TSQL.Base.FunctionOptionType.ExecuteAs:
                    // The item is ExecuteAsCaller only when the execute-as type is Caller. Any
                    // other type, or a null Options, gives ExecuteAsSecurityDefiner.
                    items.Add(new Parser.Omni.Ast.CreateFunctionItem(option.TextRange){
                        FunctionItemType = option.Options?.GetExecuteAsType() == Parser.TSQL.Base.ExecuteAsType.Caller ? 
                            Parser.Omni.Ast.CreateFunctionItemType.SecurityInvoker : 
                            Parser.Omni.Ast.CreateFunctionItemType.SecurityDefiner
                    });
                    break;
                // These options have no neutral item here and are skipped on purpose, as the
                // default case is.
                case Parser.TSQL.Base.FunctionOptionType.InlineOff:
                    break;
                case Parser.TSQL.Base.FunctionOptionType.InlineOn:
                    break;
                case Parser.TSQL.Base.FunctionOptionType.NativeCompilation:
                    break;
                case Parser.TSQL.Base.FunctionOptionType.ReturnsNullOnNullInput:
                    break;
                case Parser.TSQL.Base.FunctionOptionType.SchemaBinding:
                    break;
                default:
                    break;
            }
        }
        
        // The body comes from FunctionOptions, falling back to Declaration; when both are null the
        // body is an empty array. The function type is Table only when the return data type is
        // Table and Scalar otherwise, and because GetDataType is called on it, ReturnType must not
        // be null.
        var retNode = new Parser.Omni.Ast.CreateFunction(ast.TextRange)
        {
           Name = this.ToOmniFullName(ast.FunctionName),
           ReturnVariable = this.ToOmniIdentifier(ast.ExecuteAs),
           Parameters = ast.Parameters.Select(this.ToOmniParameter).ToArray(),
           BodyStatements = ((Parser.TSQL.Base.Ast.Statement)ast.FunctionOptions ?? ast.Declaration) is var body && body != null ? 
                new Parser.Omni.Ast.Statement[]{ConvertStatement2(body)} : 
                [],
            ReturnType = this.ToOmniDataType(ast.ReturnType),
            Type = ast.ReturnType.GetDataType() == Parser.TSQL.Base.DataType.Table ? 
                Parser.Omni.CreateFunctionType.ReturnsTable : 
                Parser.Omni.CreateFunctionType.ReturnsType,
            CreateFunctionItems = items.ToArray()
        };

        var result = retNode;
        return result;
    }

    /// <summary>
    /// Only the login name is carried, stored in the Name of a general CreateStatementNode;
    /// ToOmniCreateLogin reads it back from there.
    /// </summary>
    internal CreateStatementNode[] ToTsqlCreateLogin(Parser.Omni.Ast.CreateLogin ast){
        var retNode = new CreateStatementNode(ast.TextRange)
        {
            Name = this.ToTsqlIdentifier(ast.Login),
        };

        var result = retNode;

        return [result];
    }

    internal Parser.Omni.Ast.CreateLogin ToOmniCreateLogin(CreateStatementNode ast){
        return new Parser.Omni.Ast.CreateLogin(ast.TextRange)
        {
            Login = this.ToOmniIdentifier(ast.Name)
        };
    }

    /// <summary>
    /// Parameters and body statements keep source order; each body statement goes through
    /// TranspileStatements and may expand into several T-SQL statements, all flattened into
    /// Statements.
    /// </summary>
    internal CreateProcedureStatement[] ToTsqlCreateProcedure(Parser.Omni.Ast.CreateProcedure ast){
        var retNode = new CreateProcedureStatement(ast.TextRange)
        {
            ProcedureName = this.ToInternalFullName(ast.Name)
        };

        retNode.ProcedureParameters.AddRange(ast.Parameters.Select(this.ToTsqlParameter));
        retNode.Statements.AddRange(ast.BodyStatements.SelectMany(TranspileStatements));

        return [retNode];
    }

    /// <summary>
    /// SecurityDefiner is true only when an option list exists and holds an EXECUTE AS item whose
    /// type is Self. A null Options or a null ExecuteAsType gives false.
    /// </summary>
    internal Parser.Omni.Ast.CreateProcedure ToOmniCreateProcedure(CreateProcedureStatement ast){
        var retNode = new Parser.Omni.Ast.CreateProcedure(ast.TextRange)
        {
            Name = this.ToOmniFullName(ast.ProcedureName),
            Parameters = ast.ProcedureParameters.Select(this.ToOmniParameter).ToArray(),
            BodyStatements = ast.Statements.Select(ConvertStatement2).ToArray(),
            SecurityDefiner = ast.Options?.Items.Any(o => o.GetProcedureOption() == Parser.TSQL.Base.ProcedureOptionType.ExecuteAs && o.Options?.GetExecuteAsType() == Parser.TSQL.Base.ExecuteAsType.Self) ?? false
        };

        return retNode;
    }

    /// <summary>
    /// Puts the role name in ThenStatement and the authorization name in ElseStatement of a
    /// TwoBranchStatement; ToOmniCreateRole reads the same two members.
    /// </summary>
    internal TwoBranchStatement[] ToTsqlCreateRole(Parser.Omni.Ast.CreateRole ast){
        TwoBranchStatement retNode = new TwoBranchStatement(ast.TextRange)
        {
            ThenStatement  = this.ToTsqlIdentifier(ast.Name),
            ElseStatement = this.ToTsqlIdentifier(ast.AuthorizationName)
        };

        var result = retNode;

        return [result];
    }

    internal Parser.Omni.Ast.CreateRole ToOmniCreateRole(TwoBranchStatement ast){
        return new Parser.Omni.Ast.CreateRole(ast.TextRange)
        {
            Name = this.ToOmniIdentifier(ast.ThenStatement),
            AuthorizationName = this.ToOmniIdentifier(ast.ElseStatement)
        };
    }

    /// <summary>
    /// A null input gives an empty array, so callers that flatten results simply get no statement.
    /// The schema and owner names go to Left and Right of a PairStatement.
    /// </summary>
    internal Statement[] ToTsqlCreateSchema(Parser.Omni.Ast.CreateSchema? ast){
        if (ast == null)
        {
            return [];
        }

        var retNode = new PairStatement(ast.TextRange)
        {
            Left  = ToTsqlIdentifier(ast.SchemaName),
            Right = ToTsqlIdentifier(ast.OwnerName)
        };

        var result = retNode;

        return [result];
    }

    /// <summary>
    /// A null input returns null, matching the empty result of ToTsqlCreateSchema.
    /// </summary>
    internal Parser.Omni.Ast.CreateSchema ToOmniCreateSchema(PairStatement ast){
        if(ast == null){
            return null;
        }

        return new Parser.Omni.Ast.CreateSchema(ast.TextRange)
        {
            SchemaName = ToOmniIdentifier(ast.Left),
            OwnerName  = ToOmniIdentifier(ast.Right)
        };
    }

    /// <summary>
    /// A null input gives an empty array. Options are converted only when the array is non-empty;
    /// each neutral option may expand into several SequenceOptions, all appended to OptionList in
    /// order.
    /// </summary>
    internal CreateSequenceStatement2[] ToTsqlCreateSequence(Parser.Omni.Ast.CreateSequence ast){
        if (ast == null)
        {
            return [];
        }

        var retNode = new CreateSequenceStatement2(ast.TextRange)
        {
            SequenceName = this.ToInternalFullName(ast.Name)
        };

        // Process options
        if (ast.Options != null && ast.Options.Length > 0)
        {
            foreach (var option in ToTsqlSequenceOptions(ast.Options))
            {
                retNode.OptionList.Add(option);
            }
        }

        var result = retNode;

        return [result];
    }

    /// <summary>
    /// Flattens the results of ToSequenceOptions into one array, keeping the order of the options.
    /// </summary>
    private SequenceOptions[] ToTsqlSequenceOptions(Parser.Omni.Ast.CreateSequenceOptions[] ast)
    {
        return ast
        .SelectMany(ToSequenceOptions)
        .ToArray();
    }

    /// <summary>
    /// Each T-SQL option maps back to exactly one neutral option. When ToSequenceOptions yields
    /// other than one item for an option, the count after a round trip differs from the original.
    /// </summary>
    internal Parser.Omni.Ast.CreateSequence ToOmniCreateSequence(CreateSequenceStatement2 ast)
    {
        if (ast == null)
        {
            return null;
        }

        return new Parser.Omni.Ast.CreateSequence(ast.TextRange)
        {
            Name    = ToOmniFullName(ast.SequenceName),
            Options = ast.OptionList.Select(ToOmniSequenceOptions).ToArray()
        };
    }

    /// <summary>
    /// Both the synonym and its target are multi-part names converted with ToInternalFullName.
    /// </summary>
    internal CreateSynonymStatement[] ToTsqlCreateSynonym(Parser.Omni.Ast.CreateSynonym ast){
        var retNode = new CreateSynonymStatement(ast.TextRange)
        {
            SynonymName = this.ToInternalFullName(ast.Name),
            TargetName = this.ToInternalFullName(ast.OriginalName)
        };

        var result = retNode;

        return [result];
    }

    internal Parser.Omni.Ast.CreateSynonym ToOmniCreateSynonym(CreateSynonymStatement ast){
        return new Parser.Omni.Ast.CreateSynonym(ast.TextRange)
        {
            Name = this.ToOmniFullName(ast.SynonymName),
            OriginalName = this.ToOmniFullName(ast.TargetName)
        };
    }

    /// <summary>
    /// A null input gives an empty array. The target table name is stored in Owner, which is
    /// distinct from the trigger's own Name.
    /// </summary>
    internal CreateTriggerStatement[] ToTsqlCreateTrigger(Parser.Omni.Ast.CreateTrigger ast){

        if (ast == null)
        {
            return [];
        }

        var retNode = new CreateTriggerStatement(ast.TextRange)
        {
            Name = this.ToInternalFullName(ast.Name),
            Owner = this.ToInternalFullName(ast.TableName),
        };

        // The scope maps by name, and an unknown scope falls back to Object instead of throwing.
        retNode.SetTriggerOnType(ast.On switch
        {
            Parser.Omni.TriggerOnType.Object    => Parser.TSQL.Base.TriggerOnType.Object,
            Parser.Omni.TriggerOnType.Database  => Parser.TSQL.Base.TriggerOnType.Database,
            Parser.Omni.TriggerOnType.AllServer => Parser.TSQL.Base.TriggerOnType.AllServer,
            _ => Parser.TSQL.Base.TriggerOnType.Object
        });

        // Before maps to For, and an unknown time maps to Invalid instead of throwing.
        retNode.SetTriggerType(ast.Time switch
        {
            Parser.Omni.TriggerActionTime.Before    => Parser.TSQL.Base.TriggerType.For,
            Parser.Omni.TriggerActionTime.After     => Parser.TSQL.Base.TriggerType.After,
            Parser.Omni.TriggerActionTime.InsteadOf => Parser.TSQL.Base.TriggerType.InsteadOf,
            _ => Parser.TSQL.Base.TriggerType.Invalid
        });

        // Each neutral body statement may yield several T-SQL statements, which are appended in
        // order.
        if (ast.Body != null && ast.Body.Length > 0)
        {
            foreach (var op in ast.Body)
            {
                foreach (var stmt in this.TranspileStatements(op))
                {
                    retNode.BodyStatements.Add(stmt);
                }
            }
        }

        // Each event becomes its own TriggerEvent2 in Attributes. Because events are plain enum
        // values, every TriggerEvent2 uses the trigger's TextRange. Unknown events map to Invalid.
        if (ast.Events != null && ast.Events.Length > 0)
        {
            foreach (var evt in ast.Events)
            {
                var triggerEvent = new TriggerEvent2(ast.TextRange);
                triggerEvent.SetEventType(evt switch
                {
                    Parser.Omni.TriggerEventType.Insert   => Parser.TSQL.Base.TriggerEventType.Insert,
                    Parser.Omni.TriggerEventType.Update   => Parser.TSQL.Base.TriggerEventType.Update,
                    Parser.Omni.TriggerEventType.Delete   => Parser.TSQL.Base.TriggerEventType.Delete,
                    _ => Parser.TSQL.Base.TriggerEventType.Invalid
                });
                retNode.Attributes.Add(triggerEvent);
            }
        }

        var result = retNode;

        return [result];
    }
}
