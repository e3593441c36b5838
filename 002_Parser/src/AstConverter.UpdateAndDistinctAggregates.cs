/*
 * Converts statements between the Omni tree and the T-SQL tree in both directions, one method pair
 * per construct: update and its SET items, update statistics, USE, WAITFOR, WHILE, WHERE, WINDOW,
 * unpivot and unary expressions. The converters call each other and shared helpers such as
 * TranslateExpression, ToOmniExpression and the identifier and full-name converters, so nested
 * nodes are converted recursively. Omni-to-T-SQL statement converters return arrays because one
 * statement may become several. ExpandDistinctAggregates is a separate Omni-to-Omni rewrite. It
 * moves qualifying distinct aggregates into a derived table that computes them as window
 * functions, and the outer query then reads those computed columns.
 */
using System.Collections.Generic;
using System.Linq;

internal partial class AstConverter
{
    /// <summary>
    /// Returns the single converted statement when there is one input; otherwise wraps every input
    /// in one StatementBlock3 whose range spans all inputs. The single-input path keeps only the
    /// first result of ConvertStatement, while the block path flattens every result of
    /// TranspileStatements.
    /// </summary>
    private Parser.TSQL.Base.Ast.Statement CombineStatements([System.Diagnostics.CodeAnalysis.NotNull()] Parser.Omni.Ast.Statement[] a)
    {
        if (a.Length == 1)
        {
            return ConvertStatement(a[0])[0];
        }
        StatementBlock3 b = new StatementBlock3(Parser.Base.Helper.NodesRange(a));
        b.Statements.AddRange(a.SelectMany(nfStat => TranspileStatements(nfStat)));
        return b;
    }
    /// <summary>
    /// The alias is built only when First is present; Second, if set, becomes its sole column name,
    /// otherwise the column list is empty.
    /// </summary>
    public Parser.Omni.Ast.FunctionTableReference ToOmniFunctionTableReference(TripleOperandNode a)
    {
        return new Parser.Omni.Ast.FunctionTableReference(a.TextRange)
        {
            Function = this.ToOmniStandardFunction(a.Target),
            Alias = a.First == null ? null : new Parser.Omni.Ast.Alias(a.TextRange)
            {
                Identifier = this.ToOmniIdentifier(a.First),
                Columns = a.Second == null ? System.Array.Empty<Parser.Omni.Ast.Identifier>() : [this.ToOmniIdentifier(a.Second)]
            }
        };
    }
    /// <summary>
    /// The operand is translated before the operator is mapped. An operator outside Positive,
    /// Negative and BitwiseNot throws ArgumentOutOfRangeException.
    /// </summary>
    internal UnaryExpression3 ToUnaryExpressionNode(Parser.Omni.Ast.UnaryExpression a)
    {
        UnaryExpression3 b = new UnaryExpression3(a.TextRange)
        {
            Operand = TranslateExpression(a.Expression)
        };
        b.SetOperatorType(a.OperatorType switch
        {
            Parser.Omni.UnaryOperatorType.Positive => Parser.TSQL.Base.UnaryOperatorType.Positive,
            Parser.Omni.UnaryOperatorType.Negative => Parser.TSQL.Base.UnaryOperatorType.Negative,
            Parser.Omni.UnaryOperatorType.BitwiseNot => Parser.TSQL.Base.UnaryOperatorType.BitwiseNot,
            _ => throw new System.ArgumentOutOfRangeException(StringResolver.GetString(-322518241), a.OperatorType, null)
        });
        return b;
    }
    /// <summary>
    /// Mirror of ToUnaryExpressionNode; the same three operators map back one to one, and any other
    /// value throws.
    /// </summary>
    internal Parser.Omni.Ast.UnaryExpression ToOmniUnaryExpression(UnaryExpression3 a)
    {
        return new Parser.Omni.Ast.UnaryExpression(a.TextRange)
        {
            Expression = ToOmniExpression(a.Operand),
            OperatorType = a.GetOperatorType() switch
            {
                Parser.TSQL.Base.UnaryOperatorType.Positive => Parser.Omni.UnaryOperatorType.Positive,
                Parser.TSQL.Base.UnaryOperatorType.Negative => Parser.Omni.UnaryOperatorType.Negative,
                Parser.TSQL.Base.UnaryOperatorType.BitwiseNot => Parser.Omni.UnaryOperatorType.BitwiseNot,
                _ => throw new System.ArgumentOutOfRangeException(StringResolver.GetString(-322518241), a.GetOperatorType(), null)
            }
        };
    }
    /// <summary>
    /// BlockNode is reused as the unpivot carrier: Header holds the value column, Footer the pivot
    /// column and Entries the unpivoted columns, in source order.
    /// </summary>
    internal BlockNode ToUnpivotClauseNode(Parser.Omni.Ast.UnpivotClause a)
    {
        BlockNode b = new BlockNode(a.TextRange)
        {
            Header = this.ToTsqlIdentifier(a.ValueColumn),
            Footer = this.ToInternalFullName(a.PivotColumn)
        };
        b.Entries.AddRange(a.Columns.Select(y => this.ToInternalFullName(y)));
        return b;
    }
    /// <summary>
    /// Rebuilds the Omni clause from the BlockNode layout. The FOR and IN sub-clauses are
    /// synthesized with empty text ranges because the T-SQL node has no separate nodes for them.
    /// </summary>
    internal Parser.Omni.Ast.UnpivotClause ToOmniUnpivotClause(BlockNode a)
    {
        // Nulls are dropped both before and after conversion, so Columns and the IN items hold
        // only converted names.
        Parser.Omni.Ast.FullName[] c = a.Entries.Where(y => y != null).Select(y => this.ToOmniFullName(y)).Where(y => y != null).ToArray();
        Parser.Omni.Ast.FullName? d = this.ToOmniFullName(a.Footer);
        // Only the object part of the pivot column's full name becomes the FOR column; with no
        // pivot column the FOR list is empty.
        Parser.Omni.Ast.Identifier? h = d?.Obj;
        Parser.Omni.Ast.PivotForClause k = new Parser.Omni.Ast.PivotForClause(Parser.Base.TextRange.Empty)
        {
            Columns = h == null ? System.Array.Empty<Parser.Omni.Ast.Identifier>() : [h]
        };
        // Each remaining column yields one IN item carrying that column's own text range.
        Parser.Omni.Ast.UnpivotInClause z = new Parser.Omni.Ast.UnpivotInClause(Parser.Base.TextRange.Empty)
        {
            Items = [.. c.Select(v => new Parser.Omni.Ast.UnpivotInItem(v.TextRange)
            {
                Columns = v.Obj is { } column ? [column] : []
            })]
        };
        return new Parser.Omni.Ast.UnpivotClause(a.TextRange)
        {
            ValueColumn = this.ToOmniIdentifier(a.Header),
            PivotColumn = d,
            Columns = c,
            UnpivotFor = k,
            UnpivotIn = z
        };
    }
    internal UnpivotClause2 ToUnpivotedTableNode(Parser.Omni.Ast.UnpivotedTable a)
    {
        return new UnpivotClause2(a.TextRange)
        {
            First = this.ConvertTableReference(a.TableReference),
            Second = this.ToUnpivotClauseNode(a.Clause)
        };
    }
    internal Parser.Omni.Ast.UnpivotedTable ToOmniUnpivotedTable(UnpivotClause2 a)
    {
        return new Parser.Omni.Ast.UnpivotedTable(a.TextRange)
        {
            TableReference = this.ToOmniTableReference(a.First),
            Clause = this.ToOmniUnpivotClause(a.Second)
        };
    }
    internal Parser.Omni.Ast.UpdateFunction ToOmniUpdateFunction(WrappedNode5 a)
    {
        return new Parser.Omni.Ast.UpdateFunction(a.TextRange)
        {
            Column = this.ToOmniFullName(a.Inner7)
        };
    }
    /// <summary>
    /// Compound assignments are expanded into a plain assignment of a binary expression. For
    /// example, "col += 5" becomes "col = col + 5": the target becomes the left operand and the
    /// operator comes from ToOmniOperatorType. Any item type other than MethodCall or Operator
    /// throws.
    /// </summary>
    internal Parser.Omni.Ast.SetClauseItem ToOmniSetClauseItem(UpdateSetItemNode a)
    {
        switch (a.GetUpdateSetItemType())
        {
            case Parser.TSQL.Base.UpdateSetItemType.MethodCall:
                return new Parser.Omni.Ast.SetClauseItem(a.TextRange)
                {
                    Type = Parser.Omni.SetAssignItemType.MethodCall,
                    FunctionCall = this.ToOmniStandardFunction(a.Target)
                };
            case Parser.TSQL.Base.UpdateSetItemType.Operator:
                // A missing expression skips the expansion and produces an item with an empty
                // Expressions array.
                Parser.Omni.Ast.Expression? omni_expr = a.Expression != null ? ToOmniExpression(a.Expression) : null;
                if (a.GetAssignmentOperatorType() != Parser.TSQL.Base.AssignmentOperatorType.Assignment && omni_expr != null)
                {
                    omni_expr = new Parser.Omni.Ast.BinaryExpression(a.TextRange)
                    {
                        LeftExpression = ToOmniExpression(a.Value),
                        OperatorType = ToOmniOperatorType(a.GetAssignmentOperatorType()),
                        RightExpression = omni_expr
                    };
                }
                return new Parser.Omni.Ast.SetClauseItem(a.TextRange)
                {
                    Type = Parser.Omni.SetAssignItemType.ColumnExpression,
                    OperatorType = Parser.Omni.AssignmentOperatorType.Assignment,
                    TargetNames = [this.ToOmniFullName(a.Value)],
                    Expressions = omni_expr == null ? System.Array.Empty<Parser.Omni.Ast.Expression>() : [omni_expr]
                };
        }
        throw new System.ArgumentOutOfRangeException();
    }
    /// <summary>
    /// Maps each compound assignment operator to the matching binary operator; any other value
    /// yields Addition.
    /// </summary>
    private static Parser.Omni.OperatorType ToOmniOperatorType(Parser.TSQL.Base.AssignmentOperatorType a)
    {
        return a switch
        {
            Parser.TSQL.Base.AssignmentOperatorType.AdditionAssignment => Parser.Omni.OperatorType.Addition,
            Parser.TSQL.Base.AssignmentOperatorType.SubtractionAssignment => Parser.Omni.OperatorType.Subtraction,
            Parser.TSQL.Base.AssignmentOperatorType.MultiplicationAssignment => Parser.Omni.OperatorType.Multiplication,
            Parser.TSQL.Base.AssignmentOperatorType.DivisionAssignment => Parser.Omni.OperatorType.Division,
            Parser.TSQL.Base.AssignmentOperatorType.ModuloAssignment => Parser.Omni.OperatorType.Modulo,
            Parser.TSQL.Base.AssignmentOperatorType.AndAssignment => Parser.Omni.OperatorType.BitwiseAnd,
            Parser.TSQL.Base.AssignmentOperatorType.XorAssignment => Parser.Omni.OperatorType.BitwiseXor,
            Parser.TSQL.Base.AssignmentOperatorType.OrAssignment => Parser.Omni.OperatorType.BitwiseOr,
            _ => Parser.Omni.OperatorType.Addition
        };
    }
    /// <summary>
    /// Returns an empty array for null input. The UpdateStatement2 property names do not match
    /// their contents: Filter holds the target table, With the TOP clause, Return the FROM clause,
    /// Values the WHERE clause, OrderBy the OUTPUT clause and Hints the SET items. ToOmniUpdate
    /// reads them back under the same mapping.
    /// </summary>
    internal UpdateStatement2[] ToUpdateNodes(Parser.Omni.Ast.Update? a)
    {
        if (a == null)
            return System.Array.Empty<UpdateStatement2>();
        // An update with a rowset target has no conversion here and is rejected.
        if (a.Rowset != null)
            throw new Parser.Base.TranspilationNotImplementedException(StringResolver.GetString(-322442739));
        UpdateStatement2 c = new UpdateStatement2(a.TextRange)
        {
            Sources = this.ToWithModel(a.With),
            Filter = this.ToInternalFullName(a.Table?.Name),
            With = this.ConvertTop(a.Top),
            Return = this.ToInternalFromClause(a.From),
            Values = this.ToWhereClauseNode(a.Where),
            OrderBy = this.ToBaseOutputClause(a.Output),
            QueryOption = this.ToBaseOptionClause(a.Option)
        };
        // A missing SET clause is treated as having no items.
        foreach (Parser.Omni.Ast.SetClauseItem b in a.SetAssignments?.Items ?? System.Array.Empty<Parser.Omni.Ast.SetClauseItem>())
        {
            // Each SET item must assign exactly one expression to exactly one target. Multi-column
            // assignments are rejected with a TranspilationException.
            if (b.TargetNames.Length != 1 || b.Expressions.Length != 1)
                throw new Parser.Base.TranspilationException(StringResolver.GetString(-322441834));
            UpdateSetItemNode item = new UpdateSetItemNode(b.TextRange);
            item.SetUpdateSetItemType(Parser.TSQL.Base.UpdateSetItemType.Operator);
            item.Value = this.ToInternalFullName(b.TargetNames[0]);
            item.Expression = TranslateExpression(b.Expressions[0]);
            item.SetAssignmentOperatorType(this.ToTsqlAssignmentOperatorType(b.OperatorType));
            c.Hints.Add(item);
        }
        // When the update names an alias but has no FROM clause, the alias becomes the update
        // target and a FROM clause is built from the real table name plus that alias. This happens
        // only when both the table name and the alias conversions succeed; otherwise the plain
        // table name assigned above stays in place.
        if ((a.AliasTableName is { } d) && a.From == null)
        {
            Parser.Omni.Ast.FullName? e = a.Table?.Name;
            if (e != null)
            {
                if (this.ToTsqlIdentifier(d) is { } f && NodeExtensions.ToIdentifier(f) is { } g)
                {
                    c.Filter = g;
                    c.Return = BuildTableNameAlias(e, this.ToTsqlIdentifier(d), a.TextRange);
                }
            }
        }
        return [c];
    }
    /// <summary>
    /// Inverse of ToUpdateNodes under the same property mapping. In the other direction, Top feeds
    /// Rowset, With feeds Top, and Output supplies the table hints.
    /// </summary>
    internal Parser.Omni.Ast.Update ToOmniUpdate(UpdateStatement2 a)
    {
        // Without a target table no Omni update can be built; the message chosen depends on
        // whether Top is set.
        if (a.Filter == null)
        {
            throw new Parser.Base.TranspilationNotImplementedException(a.Top != null ? StringResolver.GetString(-322441753) : StringResolver.GetString(-322441781));
        }
        return new Parser.Omni.Ast.Update(a.TextRange)
        {
            With = this.ToWithClause(a.Sources),
            Rowset = this.ConvertRowsetFunctionLimitedFromBase(a.Top),
            Table = new Parser.Omni.Ast.NameWithDescendants(a.Filter.TextRange)
            {
                Name = this.ToOmniFullName(a.Filter)
            },
            SetAssignments = new Parser.Omni.Ast.SetClause(a.TextRange)
            {
                Items = [.. a.Hints.Select(y => this.ToOmniSetClauseItem(y))]
            },
            Top = this.ToOmniTop(a.With),
            From = this.ToOmniFromClause(a.Return),
            Where = this.ToOmniWhereClause(a.Values),
            Output = this.ToOmniOutputClause(a.OrderBy),
            Option = this.ToOmniOptionClause(a.QueryOption),
            Hints = a.Output?.Items.Select(y => this.ToOmniTableHintLimited(y)).ToArray() ?? System.Array.Empty<Parser.Omni.Ast.TableHintLimited>()
        };
    }
    /// <summary>
    /// Both update-statistics converters carry only the table name, in a one-element result array.
    /// </summary>
    internal ContainerStatement[] ToUpdateStatisticsNode(Parser.Omni.Ast.UpdateStatisticsStatement a)
    {
        return [new ContainerStatement(a.TextRange)
        {
            TargetName = this.ToInternalFullName(a.Table)
        }];
    }
    internal Parser.Omni.Ast.UpdateStatisticsStatement ToOmniUpdateStatistics(ContainerStatement a)
    {
        return new Parser.Omni.Ast.UpdateStatisticsStatement(a.TextRange)
        {
            Table = this.ToOmniFullName(a.TargetName)
        };
    }
    /// <summary>
    /// USE converts in both directions through TableActionStatement, whose Action holds the
    /// database identifier.
    /// </summary>
    internal Parser.Omni.Ast.UseDatabase ToOmniUseDatabase(TableActionStatement a)
    {
        return new Parser.Omni.Ast.UseDatabase(a.TextRange)
        {
            Name = this.ToOmniIdentifier(a.Action)
        };
    }
    internal TableActionStatement[] ToUseDatabaseNodes(Parser.Omni.Ast.UseDatabase a)
    {
        return [new TableActionStatement(a.TextRange)
        {
            Action = this.ToTsqlIdentifier(a.Name)
        }];
    }
    
    /// <summary>
    /// Controls ToVariableReference: with the default false, variables are converted as ordinary
    /// identifiers, and an override returning true makes them prefixed SimpleName nodes.
    /// </summary>
    protected virtual bool AllowBareIdentifiers()
    {
        return false;
    }
    
    /// <summary>
    /// Null or empty input yields the prefix string alone. A name whose first character is not '@'
    /// gets the prefix prepended, and a name already starting with '@' is returned unchanged.
    /// </summary>
    internal static string EnsureVariablePrefix(string? a)
    {
        return string.IsNullOrEmpty(a) ? StringResolver.GetString(-322441981) : a[0] != '@' ? StringResolver.GetString(-322441981) + a : a;
    }
    
    /// <summary>
    /// Uses the type of EndReference when present, otherwise the context's own type; a null context
    /// yields false.
    /// </summary>
    internal static bool IsVariableContext(Parser.Base.Binding.ContextInfo? a)
    {
        var type = (a?.EndReference ?? a)?.Type;
        return type is Parser.Base.ContextType.Variable or Parser.Base.ContextType.PackageVariable or Parser.Base.ContextType.PackageConstant or Parser.Base.ContextType.Parameter or Parser.Base.ContextType.FunctionReturnVariable or Parser.Base.ContextType.Constant;
    }
    /// <summary>
    /// Returns null exactly when the input is null. The prefixed form is built only when
    /// AllowBareIdentifiers returns true.
    /// </summary>
    [return: System.Diagnostics.CodeAnalysis.NotNullIfNotNull(nameof(a))]
    internal SimpleName? ToVariableReference([System.Diagnostics.CodeAnalysis.NotNullIfNotNull(nameof(a))] Parser.Omni.Ast.Identifier? a)
    {
        if (a == null)
        {
            return null;
        }
        
        if (!AllowBareIdentifiers())
        {
            return this.ToTsqlIdentifier(a);
        }
        
        var sqlParameter = new SimpleName(a.TextRange);
        sqlParameter.Name = EnsureVariablePrefix(a.Name);
        return sqlParameter;
    }
    /// <summary>
    /// BinaryOperandNode carries a table variable source, with the variable name on the left and
    /// its alias on the right; ToOmniVariableTableSource reads the same slots back.
    /// </summary>
    internal BinaryOperandNode ToVariableTableSourceNode(Parser.Omni.Ast.VariableTableSource a)
    {
        return new BinaryOperandNode(a.TextRange)
        {
            LeftOperand = this.ToTsqlIdentifier(a.Name),
            RightOperand = this.ToTsqlIdentifier(a.Alias)
        };
    }
    internal Parser.Omni.Ast.VariableTableSource ToOmniVariableTableSource(BinaryOperandNode a)
    {
        return new Parser.Omni.Ast.VariableTableSource(a.TextRange)
        {
            Name = this.ToOmniIdentifier(a.LeftOperand),
            Alias = this.ToOmniIdentifier(a.RightOperand)
        };
    }
    /// <summary>
    /// Attribute types outside the three handled cases throw ArgumentOutOfRangeException.
    /// </summary>
    internal Parser.Omni.Ast.ViewAttribute ToOmniViewAttribute(ViewAttributeNode a)
    {
        return new Parser.Omni.Ast.ViewAttribute(a.TextRange)
        {
            Type = a.GetAttributeType() switch
            {
                Parser.TSQL.Base.ViewAttributeType.SchemaBinding => Parser.Omni.ViewAttributeType.SchemaBinding,
                Parser.TSQL.Base.ViewAttributeType.Encryption => Parser.Omni.ViewAttributeType.Encryption,
                Parser.TSQL.Base.ViewAttributeType.ViewMetadata => Parser.Omni.ViewAttributeType.ViewMetadata,
                _ => throw new System.ArgumentOutOfRangeException(StringResolver.GetString(-322507368), a.GetAttributeType(), null)
            }
        };
    }
    /// <summary>
    /// The delay expression is translated once. A Time wait stores it in Condition, and every other
    /// type, including Invalid, stores it in Target; ToOmniWaitFor reads the same slot, so a round
    /// trip keeps the value.
    /// </summary>
    internal WaitForStatement[] ToWaitForNodes(Parser.Omni.Ast.WaitFor a)
    {
        SqlExpression delay = TranslateExpression(a.Delay);

        Parser.TSQL.Base.WaitForType type = a.Type switch
        {
            Parser.Omni.WaitForType.Invalid => Parser.TSQL.Base.WaitForType.Invalid,
            Parser.Omni.WaitForType.Delay => Parser.TSQL.Base.WaitForType.Delay,
            Parser.Omni.WaitForType.Time => Parser.TSQL.Base.WaitForType.Time,
            _ => throw new System.ArgumentOutOfRangeException(StringResolver.GetString(-322507368), a.Type, null)
        };

        WaitForStatement statement = new WaitForStatement(a.TextRange);
        statement.SetWaitForType(type);

        if (type == Parser.TSQL.Base.WaitForType.Time)
            statement.Condition = delay;
        else
            statement.Target = delay;

        return new WaitForStatement[] { statement };
    }

    internal Parser.Omni.Ast.WaitFor ToOmniWaitFor(WaitForStatement a)
    {
        return new Parser.Omni.Ast.WaitFor(a.TextRange)
        {
            Delay = ToOmniExpression(a.GetWaitForType() == Parser.TSQL.Base.WaitForType.Time ? a.Condition : a.Target),
            Type = a.GetWaitForType() switch
            {
                Parser.TSQL.Base.WaitForType.Invalid => Parser.Omni.WaitForType.Invalid,
                Parser.TSQL.Base.WaitForType.Delay => Parser.Omni.WaitForType.Delay,
                Parser.TSQL.Base.WaitForType.Time => Parser.Omni.WaitForType.Time,
                _ => throw new System.ArgumentOutOfRangeException(StringResolver.GetString(-322507368), a.GetWaitForType(), null)
            }
        };
    }

    /// <summary>
    /// Returns null for null input. Expression, the global-cursor flag and the cursor name are all
    /// copied, so either WHERE form survives conversion. The global flag is kept through
    /// SetIsExpression and the cursor name through Extra.
    /// </summary>
    [return: System.Diagnostics.CodeAnalysis.NotNullIfNotNull(nameof(a))]
    internal WhereClause2? ToWhereClauseNode([System.Diagnostics.CodeAnalysis.NotNullIfNotNull(nameof(a))] Parser.Omni.Ast.WhereClause? a)
    {
        if (a == null)
            return null;
        WhereClause2 b = new WhereClause2(a.TextRange);
        b.Expression = TranslateExpression(a.Expression);
        b.SetIsExpression(a.GlobalCursor);
        b.Extra = this.ToTsqlIdentifier(a.CursorName);
        return b;
    }
    [return: System.Diagnostics.CodeAnalysis.NotNullIfNotNull(nameof(a))]
    internal Parser.Omni.Ast.WhereClause? ToOmniWhereClause([System.Diagnostics.CodeAnalysis.NotNullIfNotNull(nameof(a))] WhereClause2? a)
    {
        if (a == null)
            return null;
        // A missing expression signals the CURRENT OF cursor form; otherwise it is an ordinary
        // expression filter and the cursor fields are left unset.
        return a.Expression == null
            ? new Parser.Omni.Ast.WhereClause(a.TextRange)
            {
                CursorName = this.ToOmniIdentifier(a.Extra),
                GlobalCursor = a.GetIsExpression(),
                Type = Parser.Omni.WhereType.CurrentOfCursor
            }
            : new Parser.Omni.Ast.WhereClause(a.TextRange)
            {
                Expression = ToOmniExpression(a.Expression),
                Type = Parser.Omni.WhereType.Expression
            };
    }
    /// <summary>
    /// The loop body array is collapsed into one statement by CombineStatements. The reverse
    /// direction wraps that single converted body back into a one-element array.
    /// </summary>
    internal ConditionalStatement7[] ToWhileNodes(Parser.Omni.Ast.While a)
    {
        return [new ConditionalStatement7(a.TextRange)
        {
            Condition = TranslateExpression(a.Expression),
            ThenStatement = CombineStatements(a.Statements)
        }];
    }
    internal Parser.Omni.Ast.While ToOmniWhile(ConditionalStatement7 a)
    {
        return new Parser.Omni.Ast.While(a.TextRange)
        {
            Expression = ToOmniExpression(a.Condition),
            Statements = [ConvertStatement2(a.ThenStatement)]
        };
    }

    /// <summary>
    /// Returns null for null input; entries are converted in order, one window item each.
    /// </summary>
    [return: System.Diagnostics.CodeAnalysis.NotNullIfNotNull(nameof(a))]
    internal Parser.Omni.Ast.WindowClause? ToOmniWindowClause([System.Diagnostics.CodeAnalysis.NotNullIfNotNull(nameof(a))] EntryListNode2? a)
    {
        if (a == null)
        {
            return null;
        }
        var omni_win = new Parser.Omni.Ast.WindowClause(a.TextRange);
        foreach (var aItem in a.Entries)
        {
            omni_win.Items.Add(this.ToOmniWindowClauseItem(aItem));
        }

        return omni_win;
    }
    /// <summary>
    /// ColumnDefinitionNode is reused for a named window. ColumnName holds the window name, and
    /// DataType, Collation and DefaultValue hold the three OVER parts passed to BuildOverClause.
    /// </summary>
    private Parser.Omni.Ast.WindowClauseItem ToOmniWindowClauseItem(ColumnDefinitionNode a)
    {
        return new Parser.Omni.Ast.WindowClauseItem(a.TextRange)
        {
            WindowName = this.ToOmniIdentifier(a.ColumnName),
            Definition = BuildOverClause(a.DataType, a.Collation, a.DefaultValue, a.TextRange)
        };
    }

    [return: System.Diagnostics.CodeAnalysis.NotNullIfNotNull(nameof(a))]
    internal EntryListNode2? ToWindowClauseNode([System.Diagnostics.CodeAnalysis.NotNullIfNotNull(nameof(a))] Parser.Omni.Ast.WindowClause? a)
    {
        if (a == null)
        {
            return null;
        }
        var window = new EntryListNode2(a.TextRange);
        foreach (var aItem in a.Items)
        {
            window.Entries.Add(this.ToWindowClauseItemNode(aItem));
        }
        return window;
    }

    /// <summary>
    /// Stores the Source, Condition and Alias of the converted OVER clause in the reused
    /// ColumnDefinitionNode slots; if the conversion yields null, all three are null.
    /// </summary>
    private ColumnDefinitionNode ToWindowClauseItemNode(Parser.Omni.Ast.WindowClauseItem a)
    {
        FourPartNode? node = this.ToBaseOverClause(a.Definition);
        return new ColumnDefinitionNode(a.TextRange)
        {
            ColumnName = this.ToTsqlIdentifier(a.WindowName),
            DataType = node?.Source,
            Collation = node?.Condition,
            DefaultValue = node?.Alias
        };
    }

    /// <summary>
    /// Rewrites a query whose select list holds qualifying distinct aggregates into an outer query
    /// over a derived table. The input block is returned unchanged when the list is empty, when no
    /// item qualifies, when the block has GROUP BY, HAVING, INTO, WINDOW or a hierarchical clause,
    /// or when GetSingleTableAlias finds no single alias.
    /// </summary>
    private static Parser.Omni.Ast.QueryBlock ExpandDistinctAggregates(Parser.Omni.Ast.QueryBlock a)
    {
        Parser.Omni.Ast.SelectListItem[]? items = a.SelectList?.Items;
        if (items == null || items.Length == 0)
            return a;
        
        List<(Parser.Omni.Ast.SelectListItem SelectItem, Parser.Omni.Ast.SetFunctionExpression Setter, string Key)> s = new();

        foreach (Parser.Omni.Ast.SelectListItem aSelectItem in items)
        {
            if (aSelectItem.Expression is Parser.Omni.Ast.SetFunctionExpression bSetter && IsDistinctAggregate(bSetter))
            {
                // The signature is built with the current count of collected items, and it is used
                // below to decide which items share one computed column.
                s.Add((aSelectItem, bSetter, BuildArgumentSignature(bSetter, s.Count)));
            }
        }
        // s.Key has to be unique and denote full value so it could be reused within the same SLC despite of different aliases
        if (s.Count == 0)
            return a;
        
        if (a.GroupBy != null || a.Having != null || a.Into != null || a.Window != null || a.HierarchicalQueryClause != null)
            return a;

        // This alias is reused for the derived table, so outer references qualified with the
        // original alias still resolve.
        Parser.Omni.Ast.Identifier? firstDerivedTableAlias = GetSingleTableAlias(a.From);
        if (firstDerivedTableAlias == null)
            return a;

        var tr = a.TextRange;
        Dictionary<string, Parser.Omni.Ast.Identifier> fullValueAliases = new();
        List<(Parser.Omni.Ast.Identifier Alias, Parser.Omni.Ast.SetFunctionExpression Setter)> additionalSetFunctions = new();

        // Each distinct key gets one generated alias, numbered by order of first appearance: the
        // first key gets suffix 0 and the next new key suffix 1. Items sharing a key reuse the
        // first alias and add no further inner column.
        foreach (var (selectListItem, f, keyValue) in s)
        {
            if (!fullValueAliases.ContainsKey(keyValue))
            {
                var additionalSetFunctionAlias = Parser.Omni.Ast.Identifier.Build($"{StringResolver.GetString(-322441925)}{additionalSetFunctions.Count}");
                fullValueAliases[keyValue] = additionalSetFunctionAlias;
                additionalSetFunctions.Add((additionalSetFunctionAlias, f));
            }
        }

        // The inner select list is a star, so all source columns pass through, followed by one
        // windowed aggregate column per distinct key.
        var innerSlc = new List<Parser.Omni.Ast.SelectListItem>
        {
            new(tr)
            {
                Expression = new Parser.Omni.Ast.StarExpression(tr),
                Type = Parser.Omni.Ast.ColumnExpressionType.Standard
            }
        };
        foreach (var (additionalAlias, setter) in additionalSetFunctions)
        {
            innerSlc.Add(new Parser.Omni.Ast.SelectListItem(tr)
            {
                Expression = BuildWindowedFunction(setter, tr),
                Alias = Parser.Omni.Ast.Alias.Generate(additionalAlias),
                Type = Parser.Omni.Ast.ColumnExpressionType.Standard
            });
        }

        // The inner block keeps the original FROM and WHERE, so filtering happens before the
        // window functions are computed.
        Parser.Omni.Ast.QueryBlock innerBlock = new(tr)
        {
            SelectList = new Parser.Omni.Ast.SelectList(tr){ Items = innerSlc.ToArray() },
            From = a.From,
            Where = a.Where
        };

        Parser.Omni.Ast.FromClause outerFrom = new(tr)
        {
            Items = [
                new Parser.Omni.Ast.FromClauseItem(tr)
                {
                    Type = Parser.Omni.FromClauseItemType.TableReference,
                    TableReference = new Parser.Omni.Ast.TableReference(tr)
                    {
                        Type = Parser.Omni.TableReferenceType.DerivedTable,
                        DerivedTable = new Parser.Omni.Ast.DerivedTable(tr)
                        {
                            Type = Parser.Omni.DerivedTableType.Subquery,
                            Alias = new Parser.Omni.Ast.Alias(tr)
                            {
                                Identifier = firstDerivedTableAlias
                            },
                            Subquery = new Parser.Omni.Ast.Subquery(tr)
                            {
                                Type = Parser.Omni.SubqueryType.QueryBlock,
                                JoinedQueries = System.Array.Empty<Parser.Omni.Ast.JoinedQueryBlock>(),
                                QueryBlock = innerBlock
                            }
                        },
                    },
                },
            ],
        };

        // Reference equality keys the map on the exact select item objects found above, so two
        // items that compare equal but are separate objects stay apart.
        Dictionary<Parser.Omni.Ast.SelectListItem, (Parser.Omni.Ast.SetFunctionExpression Setter, string Key)> lookup = new(ReferenceEqualityComparer.Instance);
        foreach (var (selectListItem, f, keyValue) in s)
        {
            lookup[selectListItem] = (f, keyValue);
        }

        var outerSlc = new List<Parser.Omni.Ast.SelectListItem>();

        // Rebuilds the outer select list in the original order. Non-aggregate items are kept as
        // they are, and each aggregate is replaced by RewriteStatisticalFunction over its
        // generated column, keeping the user's alias.
        foreach (Parser.Omni.Ast.SelectListItem aSelectItem in items)
        {
            if (!lookup.TryGetValue(aSelectItem, out var mapped))
            {
                outerSlc.Add(aSelectItem);
                continue;
            }
            Parser.Omni.Ast.Identifier additionalSetFunctionAlias = fullValueAliases[mapped.Key];
            outerSlc.Add(new Parser.Omni.Ast.SelectListItem(aSelectItem.TextRange)
            {
                Expression = RewriteStatisticalFunction(mapped.Setter, additionalSetFunctionAlias, tr),
                Alias = aSelectItem.Alias,
                Type = Parser.Omni.Ast.ColumnExpressionType.Standard
            });
        }

        // The outer block carries over only DISTINCT and TOP from the original; WHERE has already
        // moved into the inner block.
        return new Parser.Omni.Ast.QueryBlock(tr)
        {
            Distinct = a.Distinct,
            Top = a.Top,
            SelectList = new Parser.Omni.Ast.SelectList(tr) { Items = outerSlc.ToArray() },
            From = outerFrom
        };
    }
    /// <summary>
    /// Qualifies only an aggregate that is marked DISTINCT, takes exactly one argument, has a name
    /// and has an OVER clause that names no window. Its upper-cased name must equal one of three
    /// resolved names, and HasOrderingOrWindow must be false for the OVER clause.
    /// </summary>
    private static bool IsDistinctAggregate([System.Diagnostics.CodeAnalysis.NotNullWhen(true)] Parser.Omni.Ast.SetFunctionExpression? a)
    {
        return a is {
            Distinction: Parser.Omni.DistinctionType.Distinct,
            Expressions: [_],
            Name.Name: { } b,
            Over: { WindowName: null } c
        } && b.ToUpperInvariant() is { } d
          && (d == StringResolver.GetString(-322441939) || d == StringResolver.GetString(-322438180) || d == StringResolver.GetString(-322441949))
          && !HasOrderingOrWindow(c);
    }
    /// <summary>
    /// Prefers the query partition list and falls back to the analytic clause's partition; returns
    /// null when neither exists.
    /// </summary>
    private static Parser.Omni.Ast.Expression[]? GetPartitionExpressions(Parser.Omni.Ast.OverClause a)
    {
        return a.QueryPartition?.Expressions ?? a.AnalyticClause?.Partition?.Expressions;
    }
}
