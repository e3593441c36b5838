/*
 * Translates nodes between the Omni syntax tree and the T-SQL base model in both directions, with
 * one To-Internal and one To-Omni method per node kind. Each method copies the source text range
 * and then maps child nodes through shared helpers such as TranslateExpression, ToOmniExpression
 * and the identifier converters. Several T-SQL properties carry Omni values under unrelated names,
 * so each pair of methods must be changed together. Select conversion first rewrites the Omni tree
 * in place, moving nested WITH definitions up to the top subquery. Enum values are mapped with
 * explicit switches, or by name for a SET statement going to T-SQL, that throw on any unmapped
 * value, except for sequence options, which fall back to an empty result or Invalid.
 */
using System;
using System.Linq;
using System.Collections.Generic;

internal partial class AstConverter
{
    /// <summary>
    /// Packs a schema column declaration into a generic four-slot node: FirstOperand holds the
    /// name, Separator the data type, Trailer the pattern expression and SecondOperand the
    /// collation; ToOmniSchemaItem reads the same slots back.
    /// </summary>
    internal ExpressionQuadNode      ToInternalSchemaItem(Parser.Omni.Ast.SchemaDeclarationItem source)
    {
        var target = new ExpressionQuadNode(source.TextRange);
        target.FirstOperand = this.ToTsqlIdentifier(source.Name);
        target.Separator = this.ToBaseDataType(source.Type);
        target.Trailer = TranslateExpression(source.Pattern);
        target.SecondOperand = this.ToTsqlIdentifier(source.Collation);
        return target;
    }

    /// <summary>
    /// Reverses ToInternalSchemaItem slot for slot, so a declaration survives a round trip only
    /// while both methods keep the same slot assignment.
    /// </summary>
    internal
    Parser.Omni.Ast.SchemaDeclarationItem ToOmniSchemaItem(ExpressionQuadNode target)
    {
        var source = new Parser.Omni.Ast.SchemaDeclarationItem(target.TextRange) {
            Name      = this.ToOmniIdentifier(target.FirstOperand),
            Type      = this.ToOmniDataType(target.Separator),
            Pattern   = ToOmniExpression(target.Trailer),
            Collation = this.ToOmniIdentifier(target.SecondOperand),
        };
        return source;
    }

    /// <summary>
    /// Stores the WHEN conditions in Items and the THEN results in OtherItems, paired by index,
    /// with the ELSE result in LeadItem; for CASE WHEN a THEN 1 WHEN b THEN 2 ELSE 3 this gives
    /// Items [a, b], OtherItems [1, 2] and LeadItem 3.
    /// </summary>
    internal ClauseListNode4      ToInternalSearchedCase(Parser.Omni.Ast.SearchedCaseExpression source)
    {
        var target = new ClauseListNode4(source.TextRange) { LeadItem = TranslateExpression(source.ElseResult) };
        // Select keeps source order, which the index pairing of conditions and results depends on.
        target.Items.AddRange(source.Expressions.Select(TranslateExpression));
        target.OtherItems.AddRange(source.Results.Select(TranslateExpression));
        return      target;
    }

    /// <summary>
    /// Rebuilds the Omni searched CASE from the same three slots, turning the two lists back into
    /// arrays in their original order.
    /// </summary>
    internal
    Parser.Omni.Ast.SearchedCaseExpression ToOmniSearchedCase(ClauseListNode4 target)
    {
        var source = new Parser.Omni.Ast.SearchedCaseExpression(target.TextRange) {
            Expressions = target.Items.Select(ToOmniExpression).ToArray(),
            Results = target.OtherItems.Select(ToOmniExpression).ToArray(),
            ElseResult = ToOmniExpression(target.LeadItem),
        };
        return source;
    }

    /// <summary>
    /// Returns null for a null input; otherwise the result carries only the text range, and nothing
    /// else is read from the node.
    /// </summary>
    internal
    Parser.Omni.Ast.SecurableClass ToOmniSecurableClass(SecurableClassNode target)
    {
        if (null == target)
        {
            return
            null;
        }

        return
        new Parser.Omni.Ast.SecurableClass(target.TextRange)
        ;
    }

    /// <summary>
    /// Converts every select list item in source order through ToInternalSelectListItem into the
    /// node's Nodes list.
    /// </summary>
    internal NodeListNode      ToInternalSelectList(Parser.Omni.Ast.SelectList source)
    {
        var target = new NodeListNode(source.TextRange);
        target.Nodes.AddRange(source.Items.Select(this.ToInternalSelectListItem));
        return      target;
    }

    /// <summary>
    /// Converts the Nodes list back item by item through ToOmniSelectListItem, keeping order.
    /// </summary>
    internal
    Parser.Omni.Ast.SelectList ToOmniSelectList(NodeListNode target)
    {
        var source = new Parser.Omni.Ast.SelectList(target.TextRange) {
            Items = target.Nodes.Select(this.ToOmniSelectListItem).ToArray(),
        };
        return source;
    }

    internal AssignmentNode2      ToInternalSelectListItem(Parser.Omni.Ast.SelectListItem source)
    {
        var target = new AssignmentNode2(source.TextRange);
        // A non-null Variable forces VarOperation whatever Type says; otherwise Type is mapped,
        // and anything other than Standard or VarOperation throws there.
        target.SetColumnKind(source.Variable == null ? ToInternalColumnExpressionType(source.Type) : Parser.TSQL.Base.ColumnExpressionType.VarOperation);
        // aliasRewriteActive is an instance flag read during expression translation; it is set
        // only for this item's expression and the previous value is put back afterwards, so nested
        // select lists restore their outer state.
        var prev            = this.aliasRewriteActive;
        this.aliasRewriteActive = true;
        // The expression passes through WrapConditionAsCase before TranslateExpression, so both
        // run while the flag is set.
        target.Value        = TranslateExpression(WrapConditionAsCase(source.Expression));
        this.aliasRewriteActive = prev;
        // Alias is optional, so the null-conditional access gives null Target and DataType when
        // the item has no alias; the identifier part goes to Target and the string-literal part to
        // DataType.
        target.Target       = this.ToTsqlIdentifier(source.Alias?.Identifier);
        target.DataType     = this.ToBaseStringLiteral(source.Alias?.Literal);
        target.Name         = this.ToTsqlIdentifier(source.Variable);
        // Maps each compound assignment operator to the member of the same name in the T-SQL enum;
        // an unlisted value throws ArgumentOutOfRangeException.
        target.SetOperatorKind(source.OperatorType switch {
            Parser.Omni.AssignmentOperatorType.Invalid => Parser.TSQL.Base.AssignmentOperatorType.Invalid,
            Parser.Omni.AssignmentOperatorType.Assignment => Parser.TSQL.Base.AssignmentOperatorType.Assignment,
            Parser.Omni.AssignmentOperatorType.AdditionAssignment => Parser.TSQL.Base.AssignmentOperatorType.AdditionAssignment,
            Parser.Omni.AssignmentOperatorType.SubtractionAssignment => Parser.TSQL.Base.AssignmentOperatorType.SubtractionAssignment,
            Parser.Omni.AssignmentOperatorType.MultiplicationAssignment => Parser.TSQL.Base.AssignmentOperatorType.MultiplicationAssignment,
            Parser.Omni.AssignmentOperatorType.DivisionAssignment => Parser.TSQL.Base.AssignmentOperatorType.DivisionAssignment,
            Parser.Omni.AssignmentOperatorType.ModuloAssignment => Parser.TSQL.Base.AssignmentOperatorType.ModuloAssignment,
            Parser.Omni.AssignmentOperatorType.AndAssignment => Parser.TSQL.Base.AssignmentOperatorType.AndAssignment,
            Parser.Omni.AssignmentOperatorType.XorAssignment => Parser.TSQL.Base.AssignmentOperatorType.XorAssignment,
            Parser.Omni.AssignmentOperatorType.OrAssignment => Parser.TSQL.Base.AssignmentOperatorType.OrAssignment,

            _ => throw new ArgumentOutOfRangeException(nameof(source.OperatorType), source.OperatorType, null)
        });
        // The OVER clause is stored in the Collation property, and ToOmniSelectListItem reads it
        // back from there.
        target.Collation    = this.ToBaseOverClause(source.Over);
        return      target;
    }

    /// <summary>
    /// Accepts only Standard and VarOperation; every other value, Invalid included, throws
    /// ArgumentOutOfRangeException.
    /// </summary>
    private static Parser.TSQL.Base.ColumnExpressionType ToInternalColumnExpressionType(Parser.Omni.Ast.ColumnExpressionType sourceEnum)
    {
        switch (sourceEnum)
        {
        case Parser.Omni.Ast.ColumnExpressionType.Standard:
            return
            Parser.TSQL.Base.ColumnExpressionType.Standard
            ;

        case Parser.Omni.Ast.ColumnExpressionType.VarOperation:
            return
            Parser.TSQL.Base.ColumnExpressionType.VarOperation
            ;

        default:
            throw new ArgumentOutOfRangeException(nameof(sourceEnum), sourceEnum, null);
        }
    }

    /// <summary>
    /// Chooses which Omni fields to fill from the stored column kind: a standard item gets an
    /// alias, a variable operation gets a variable and operator, and any other kind throws.
    /// </summary>
    internal
    Parser.Omni.Ast.SelectListItem ToOmniSelectListItem(AssignmentNode2 target)
    {
        var targetEnumColumnExpressionType = target.GetColumnKind();

        switch (targetEnumColumnExpressionType)
        {
        case Parser.TSQL.Base.ColumnExpressionType.Standard:
            // The alias is rebuilt from Target and DataType through Alias.Generate, mirroring how
            // ToInternalSelectListItem split it.
            var source = new Parser.Omni.Ast.SelectListItem(target.TextRange) {
                Expression = ToOmniExpression(target.Value),
                Alias = Parser.Omni.Ast.Alias.Generate(this.ToOmniIdentifier(target.Target), this.ToOmniStringLiteral(target.DataType)),
                Over = this.ToOmniOverClause(target.Collation),
                Type = Parser.Omni.Ast.ColumnExpressionType.Standard,
            };
            return
            source;
        case Parser.TSQL.Base.ColumnExpressionType.VarOperation:
            // This branch sets Variable from Name and maps the operator, but fills no alias; the
            // OVER clause still comes back from Collation.
            var source2 = new Parser.Omni.Ast.SelectListItem(target.TextRange) {
                Expression = ToOmniExpression(target.Value),
                Variable = this.ToOmniIdentifier(target.Name),
                OperatorType = target.GetOperatorKind() switch {
                    Parser.TSQL.Base.AssignmentOperatorType.Invalid => Parser.Omni.AssignmentOperatorType.Invalid,
                    Parser.TSQL.Base.AssignmentOperatorType.Assignment => Parser.Omni.AssignmentOperatorType.Assignment,
                    Parser.TSQL.Base.AssignmentOperatorType.AdditionAssignment => Parser.Omni.AssignmentOperatorType.AdditionAssignment,
                    Parser.TSQL.Base.AssignmentOperatorType.SubtractionAssignment => Parser.Omni.AssignmentOperatorType.SubtractionAssignment,
                    Parser.TSQL.Base.AssignmentOperatorType.MultiplicationAssignment => Parser.Omni.AssignmentOperatorType.MultiplicationAssignment,
                    Parser.TSQL.Base.AssignmentOperatorType.DivisionAssignment => Parser.Omni.AssignmentOperatorType.DivisionAssignment,
                    Parser.TSQL.Base.AssignmentOperatorType.ModuloAssignment => Parser.Omni.AssignmentOperatorType.ModuloAssignment,
                    Parser.TSQL.Base.AssignmentOperatorType.AndAssignment => Parser.Omni.AssignmentOperatorType.AndAssignment,
                    Parser.TSQL.Base.AssignmentOperatorType.XorAssignment => Parser.Omni.AssignmentOperatorType.XorAssignment,
                    Parser.TSQL.Base.AssignmentOperatorType.OrAssignment => Parser.Omni.AssignmentOperatorType.OrAssignment,

                    _ => throw new ArgumentOutOfRangeException(nameof(target.GetOperatorKind), target.GetOperatorKind(), null)
                },
                Over = this.ToOmniOverClause(target.Collation),
                Type = Parser.Omni.Ast.ColumnExpressionType.Invalid,
            };
            return
            source2;
        default:
            throw new ArgumentOutOfRangeException(nameof(targetEnumColumnExpressionType), targetEnumColumnExpressionType, null);
        }
    }

    /// <summary>
    /// Converts an Omni SELECT into a one-element array of statements, or an empty array for null
    /// input, so callers can splice the result into a statement list.
    /// </summary>
    internal SelectStatement[] ToInternalSelect(Parser.Omni.Ast.Select source)
    {
        if ((Parser.Omni.Ast.Select)null == (Parser.Omni.Ast.Select)source)
        {
            return
            Array.Empty<SelectStatement>()
            ;
        }

        // Both calls run on source.Subquery before anything is read from it, so the caller's Omni
        // tree is changed by this method; hoisting runs second and sees the tree as the join
        // transform leaves it.
        Parser.Omni.Transformations.Transform.TransformSubqueryOldStyleJoin(source.Subquery, true);
        AstConverter.HoistNestedCtes(source.Subquery);

        var target            = new SelectStatement(source.TextRange);
        // The WITH clause is read only after hoisting, so it already holds every CTE merged from
        // nested subqueries.
        target.WithClause     = this.ToWithModel(source.Subquery.With);
        target.SelectClause   = this.ToTsqlQueryExpression(source.Subquery);
        target.QueryOption    = this.ToBaseOptionClause(source.Option);
        SelectStatement[] result = new[] { target };
        return
        result
        ;
    }

    /// <summary>
    /// Moves the CTEs of every nested subquery onto the given top subquery, so the whole query has
    /// a single WITH clause at its top; a null input or a tree with no nested CTEs is left
    /// untouched.
    /// </summary>
    private static void HoistNestedCtes(Parser.Omni.Ast.Subquery source)
    {
        var baseSubquery = source;

        if ((Parser.Omni.Ast.Subquery)null == baseSubquery)
        {
            return;
        }

        // Collects all descendant subqueries except the top one whose WITH has at least one CTE;
        // the ?. checks skip subqueries whose With or Ctes is null.
        var explicitlyBuiltLeftSidedSubqueries = baseSubquery
            .GetAllChildrenRecursivelyOfType<Parser.Omni.Ast.Subquery>()
            .Where(fd => fd != baseSubquery && fd.With?.Ctes?.Length > 0)
            .ToList();

        if (0 == explicitlyBuiltLeftSidedSubqueries.Count)
        {
            return;
        }

        // The merged clause keeps the existing WITH clause's text range, or the whole subquery's
        // range when there was no WITH clause.
        var targetWithClauseTextRange = baseSubquery.With?.TextRange ?? baseSubquery.TextRange;
        var newCteList = new List<Parser.Omni.Ast.Cte>();
        var existingCteList = baseSubquery.With?.Ctes;

        // The top subquery's own CTEs go in first, so on a name clash its definition is kept.
        if ((Parser.Omni.Ast.Cte[])null != existingCteList)
        {
            newCteList.AddRange(existingCteList);
        }

        // Nested CTEs are added in traversal order; for a top list [A], a nested [A, B] and
        // another nested [C], the result is [A, B, C], with the later A dropped.
        foreach (var explicitlyBuiltLeftSidedSubquery in explicitlyBuiltLeftSidedSubqueries)
        {
            var activeCtes = explicitlyBuiltLeftSidedSubquery.With.Ctes;

            for (int ctei = 0; ctei < activeCtes.Length; ctei++)
            {
                var activeCTE = activeCtes[ctei];

                // Duplicates are found by comparing IdentifierAlphanumeric.Raw with Equals; the
                // first CTE with a given name wins and later ones are skipped.
                if (!newCteList.Any(existingCte => existingCte.Name.Name.Equals(activeCTE.Name.Name)))
                {
                    newCteList.Add(activeCTE);
                }
            }

            //orphan the cte's attached to implicitly joined subquery, ready for gc
            explicitlyBuiltLeftSidedSubquery.With = null;
        }
        // The top WITH clause is always replaced with a new one holding the merged list, even when
        // that list matches the old one.
        baseSubquery.With = new Parser.Omni.Ast.WithClause(targetWithClauseTextRange) { Ctes = newCteList.ToArray() };
    }

    /// <summary>
    /// Returns null for a null statement; otherwise builds a Select whose subquery and option
    /// clause come from the statement's select clause and query option.
    /// </summary>
    internal
    Parser.Omni.Ast.Select ToOmniSelect(SelectStatement target)
    {
        if ((SelectStatement)null == target)
        {
            return
            null
            ;
        }

        var source = new Parser.Omni.Ast.Select(target.TextRange) {
            Subquery = this.ToOmniSubquery(target.SelectClause),
            Option   = this.ToOmniOptionClause(target.QueryOption),
        };
        // The WITH clause belongs to the statement in the T-SQL model but to the subquery in Omni,
        // so it is assigned after the subquery is built, replacing any With it already had.
        source.Subquery.With = this.ToWithClause(target.WithClause);
        return source;
    }

    /// <summary>
    /// Converts a single CREATE SEQUENCE option into a one-element array, or an empty array for
    /// null input or an unknown option type.
    /// </summary>
    internal SequenceOptions[] ToInternalSequenceOptions(Parser.Omni.Ast.CreateSequenceOptions source)
    {
        if ((Parser.Omni.Ast.CreateSequenceOptions)null == (Parser.Omni.Ast.CreateSequenceOptions)source)
        {
            return
            Array.Empty<SequenceOptions>()
            ;
        }

        // The value for each option kind is stored in a property named after a different option;
        // ToOmniSequenceOptions reads the same properties back, so the two pairings must stay in
        // step.
        var       target = new SequenceOptions(source.TextRange);

        switch (source.Type)
        {
        // START WITH goes into Increment and INCREMENT into StartValue, the reverse of their
        // names.
        case Parser.Omni.CreateSequenceType.Start:
            target.SetItemKind(Parser.TSQL.Base.SequenceItemType.StartWith);
            target.Increment = TranslateExpression(source.Start);
            break;

        case Parser.Omni.CreateSequenceType.Increment:
            target.SetItemKind(Parser.TSQL.Base.SequenceItemType.Increment);
            target.StartValue = TranslateExpression(source.Increment);
            break;

        // MINVALUE goes into MaxValue and MAXVALUE into MinValue, again crossed.
        case Parser.Omni.CreateSequenceType.Minvalue:
            target.SetItemKind(Parser.TSQL.Base.SequenceItemType.MinValue);
            target.MaxValue = TranslateExpression(source.SequenceMinvalue);
            break;

        case Parser.Omni.CreateSequenceType.Maxvalue:
            target.SetItemKind(Parser.TSQL.Base.SequenceItemType.MaxValue);
            target.MinValue = TranslateExpression(source.SequenceMaxvalue);
            break;

        // NO MINVALUE, NO MAXVALUE, CYCLE and NO CYCLE carry no value, so only the item kind is
        // set.
        case Parser.Omni.CreateSequenceType.NoMinvalue:
            target.SetItemKind(Parser.TSQL.Base.SequenceItemType.NoMinValue);
            break;

        case Parser.Omni.CreateSequenceType.NoMaxvalue:
            target.SetItemKind(Parser.TSQL.Base.SequenceItemType.NoMaxValue);
            break;

        case Parser.Omni.CreateSequenceType.Cache:
            target.SetItemKind(Parser.TSQL.Base.SequenceItemType.Cache);
            // CACHE may appear without a size, so a null Cache leaves CycleOption null instead of
            // being translated.
            target.CycleOption = source.Cache == null ? null : TranslateExpression(source.Cache);
            break;

        case Parser.Omni.CreateSequenceType.Cycle:
            target.SetItemKind(Parser.TSQL.Base.SequenceItemType.Cycle);
            break;

        case Parser.Omni.CreateSequenceType.NoCycle:
            target.SetItemKind(Parser.TSQL.Base.SequenceItemType.NoCycle);
            break;

        // An unmapped option type is dropped by returning an empty array instead of throwing.
        default:
            return Array.Empty<SequenceOptions>();
        }
        SequenceOptions[] result = new[] { target };
        return
        result
        ;
    }

    /// <summary>
    /// Fills every Omni value field from its crossed T-SQL property, whatever the kind, then sets
    /// Type from the stored item kind.
    /// </summary>
    internal Parser.Omni.Ast.CreateSequenceOptions ToOmniSequenceOptions(SequenceOptions target)
    {
        // Cache is carried back only when CycleOption is a NumericLiteral; any other expression,
        // or null, gives a null Cache.
        var source = new Parser.Omni.Ast.CreateSequenceOptions(target.TextRange) {
            Increment = ToOmniExpression(target.StartValue),
            Start = ToOmniExpression(target.Increment),
            SequenceMinvalue = ToOmniExpression(target.MaxValue),
            SequenceMaxvalue = ToOmniExpression(target.MinValue),
            Cache = target.CycleOption is NumericLiteral targetInteger ? this.ToOmniIntegerLiteral(targetInteger) : null,
        };

        switch (target.GetItemKind())
        {
        case Parser.TSQL.Base.SequenceItemType.Cache:
            source.Type = Parser.Omni.CreateSequenceType.Cache;
            break;

        case Parser.TSQL.Base.SequenceItemType.Cycle:
            source.Type = Parser.Omni.CreateSequenceType.Cycle;
            break;

        case Parser.TSQL.Base.SequenceItemType.MaxValue:
            source.Type = Parser.Omni.CreateSequenceType.Maxvalue;
            break;

        case Parser.TSQL.Base.SequenceItemType.MinValue:
            source.Type = Parser.Omni.CreateSequenceType.Minvalue;
            break;

        case Parser.TSQL.Base.SequenceItemType.Increment:
            source.Type = Parser.Omni.CreateSequenceType.Increment;
            break;

        case Parser.TSQL.Base.SequenceItemType.StartWith:
            source.Type = Parser.Omni.CreateSequenceType.Start;
            break;

        case Parser.TSQL.Base.SequenceItemType.NoMinValue:
            source.Type = Parser.Omni.CreateSequenceType.NoMinvalue;
            break;

        case Parser.TSQL.Base.SequenceItemType.NoMaxValue:
            source.Type = Parser.Omni.CreateSequenceType.NoMaxvalue;
            break;

        case Parser.TSQL.Base.SequenceItemType.NoCycle:
            source.Type = Parser.Omni.CreateSequenceType.NoCycle;
            break;

        // An unknown item kind becomes Invalid rather than throwing, unlike the other enum maps in
        // this class.
        default:
            source.Type = Parser.Omni.CreateSequenceType.Invalid;
            break;
        }
        return
        source
        ;
    }

    /// <summary>
    /// Converts a SET statement into a one-element array, or an empty array for null input.
    /// </summary>
    internal SetStatement[] ToInternalSetOption(Parser.Omni.Ast.Set source)
    {
        if ((Parser.Omni.Ast.Set)null == (Parser.Omni.Ast.Set)source)
        {
            return
            Array.Empty<SetStatement>()
            ;
        }

        // Each SET kind maps to the T-SQL member of the same name; any other kind throws
        // TranspilationNotImplementedException naming the value.
        var       setType = source.Type switch
        {
            Parser.Omni.SetType.OnOffItems                    => Parser.TSQL.Base.SetType.OnOffItems,
            Parser.Omni.SetType.ContextInfo                   => Parser.TSQL.Base.SetType.ContextInfo,
            Parser.Omni.SetType.DateFirst                     => Parser.TSQL.Base.SetType.DateFirst,
            Parser.Omni.SetType.DateFormat                    => Parser.TSQL.Base.SetType.DateFormat,
            Parser.Omni.SetType.DeadlockPriority              => Parser.TSQL.Base.SetType.DeadlockPriority,
            Parser.Omni.SetType.FipsFlagger                   => Parser.TSQL.Base.SetType.FipsFlagger,
            Parser.Omni.SetType.IdentityInsert                => Parser.TSQL.Base.SetType.IdentityInsert,
            Parser.Omni.SetType.Language                      => Parser.TSQL.Base.SetType.Language,
            Parser.Omni.SetType.LocalVarMutatorMethod         => Parser.TSQL.Base.SetType.LocalVarMutatorMethod,
            Parser.Omni.SetType.LocalVarOperation             => Parser.TSQL.Base.SetType.LocalVarOperation,
            Parser.Omni.SetType.LocalVarPropertyAssignment    => Parser.TSQL.Base.SetType.LocalVarPropertyAssignment,
            Parser.Omni.SetType.LockTimeout                   => Parser.TSQL.Base.SetType.LockTimeout,
            Parser.Omni.SetType.QueryGovernorCostLimit        => Parser.TSQL.Base.SetType.QueryGovernorCostLimit,
            Parser.Omni.SetType.RowCount                      => Parser.TSQL.Base.SetType.RowCount,
            Parser.Omni.SetType.StatisticsIo                  => Parser.TSQL.Base.SetType.StatisticsIo,
            Parser.Omni.SetType.StatisticsProfile             => Parser.TSQL.Base.SetType.StatisticsProfile,
            Parser.Omni.SetType.StatisticsTime                => Parser.TSQL.Base.SetType.StatisticsTime,
            Parser.Omni.SetType.StatisticsXml                 => Parser.TSQL.Base.SetType.StatisticsXml,
            Parser.Omni.SetType.TextSize                      => Parser.TSQL.Base.SetType.TextSize,
            Parser.Omni.SetType.TransactionIsolationLevel     => Parser.TSQL.Base.SetType.TransactionIsolationLevel,

            _ => throw new Parser.Base.TranspilationNotImplementedException(
                $"No implementation for {nameof(Parser.Omni.SetType)} {source.Type}."
            )
        };
        var       target = new SetStatement(source.TextRange);
        target.SetSetKind(setType);
        // Each field goes into the member that ToOmniSetOption reads it back from: the variable
        // into LanguageLiteral, its expression into AnsiNullsOption, the row count into
        // FormatOnlyOption and so on. The enum values map by name, as the two trees number their
        // members differently.
        target.SetAssignmentKind(AstEnumConverter.ToTSqlAssignmentOperatorType(source.OperatorType));
        target.SetDeadlockPriority(Enum.Parse<Parser.TSQL.Base.DeadlockPriorityType>(source.DeadlockPriority.ToString()));
        target.SetIsolationLevel(Enum.Parse<Parser.TSQL.Base.TransactionIsolation>(source.IsolationLevel.ToString()));
        target.SetDateFormat(Enum.Parse<Parser.TSQL.Base.DateFormatType>(source.DateFormat.ToString()));
        target.LanguageLiteral = this.ToTsqlIdentifier(source.Variable);
        target.AnsiNullsOption = TranslateExpression(source.LocalVarExpression);
        target.Body = this.ToInternalFullName(source.IdentityInsertTable);
        target.Literal = this.ToTsqlIdentifier(source.MutatorMethod);
        target.Target = this.ToInternalOnOff(source.IdentityInsert);
        target.NoCountOption = TranslateExpression(source.LockTimeout);
        target.RowcountOption = TranslateExpression(source.Language);
        target.FormatOnlyOption = TranslateExpression(source.RowCountExpression);
        target.ArithAbortOption = TranslateExpression(source.ContextInfoExpression);
        target.IdentityDesignator = this.ToInternalOnOff(source.Statistics);
        target.QuotedIdentifierOption = TranslateExpression(source.DateFirstExpression);
        target.ConcatNullOption = TranslateExpression(source.DeadlockPriorityExpression);
        target.StatisticsOption = TranslateExpression(source.FipsFlaggerExpression);
        target.ShowplanOption = TranslateExpression(source.QueryGovernorCostLimit);
        target.LockTimeoutOption = TranslateExpression(source.TextSize);
        target.VariableDesignator = this.ToInternalOnOff(source.OnOffItemsValue);
        target.Items.AddRange((source.OnOffItems ?? []).Select(this.ToInternalSetOnOffItem));
        target.Options.AddRange((source.MutatorMethodParameters ?? []).Select(TranslateExpression));
        SetStatement[] result = new[] { target };
        return
        result
        ;
    }

    /// <summary>
    /// Rebuilds an Omni SET from the statement, filling every Omni field from its matching T-SQL
    /// property and mapping each enum through a switch that throws on unlisted values.
    /// </summary>
    internal Parser.Omni.Ast.Set ToOmniSetOption(SetStatement target)
    {
        // Assignments is empty when LanguageLiteral is null; otherwise it holds one assignment
        // whose target is that identifier and whose expression is AnsiNullsOption, the same value
        // also placed in LocalVarExpression.
        var source = new Parser.Omni.Ast.Set(target.TextRange) {
            Assignments = target.LanguageLiteral == null 
                ? Array.Empty<Parser.Omni.Ast.AssignmentStatement>()
                : new [] 
                {
                    new Parser.Omni.Ast.AssignmentStatement(target.TextRange) {
                        // The variable identifier is turned into a full name through AsFullName
                        // because the assignment target is a full name.
                        Target = this.ToOmniIdentifier(target.LanguageLiteral).AsFullName(),
                        Expression = ToOmniExpression(target.AnsiNullsOption)
                    }
                },
            OperatorType = target.GetAssignmentKind() switch {
                Parser.TSQL.Base.AssignmentOperatorType.Invalid => Parser.Omni.AssignmentOperatorType.Invalid,
                Parser.TSQL.Base.AssignmentOperatorType.Assignment => Parser.Omni.AssignmentOperatorType.Assignment,
                Parser.TSQL.Base.AssignmentOperatorType.AdditionAssignment => Parser.Omni.AssignmentOperatorType.AdditionAssignment,
                Parser.TSQL.Base.AssignmentOperatorType.SubtractionAssignment => Parser.Omni.AssignmentOperatorType.SubtractionAssignment,
                Parser.TSQL.Base.AssignmentOperatorType.MultiplicationAssignment => Parser.Omni.AssignmentOperatorType.MultiplicationAssignment,
                Parser.TSQL.Base.AssignmentOperatorType.DivisionAssignment => Parser.Omni.AssignmentOperatorType.DivisionAssignment,
                Parser.TSQL.Base.AssignmentOperatorType.ModuloAssignment => Parser.Omni.AssignmentOperatorType.ModuloAssignment,
                Parser.TSQL.Base.AssignmentOperatorType.AndAssignment => Parser.Omni.AssignmentOperatorType.AndAssignment,
                Parser.TSQL.Base.AssignmentOperatorType.XorAssignment => Parser.Omni.AssignmentOperatorType.XorAssignment,
                Parser.TSQL.Base.AssignmentOperatorType.OrAssignment => Parser.Omni.AssignmentOperatorType.OrAssignment,

                _ => throw new ArgumentOutOfRangeException(nameof(target.GetAssignmentKind), target.GetAssignmentKind(), null)
            },
            Type = target.GetSetKind() switch {
                Parser.TSQL.Base.SetType.OnOffItems => Parser.Omni.SetType.OnOffItems,
                Parser.TSQL.Base.SetType.ContextInfo => Parser.Omni.SetType.ContextInfo,
                Parser.TSQL.Base.SetType.DateFirst => Parser.Omni.SetType.DateFirst,
                Parser.TSQL.Base.SetType.DateFormat => Parser.Omni.SetType.DateFormat,
                Parser.TSQL.Base.SetType.DeadlockPriority => Parser.Omni.SetType.DeadlockPriority,
                Parser.TSQL.Base.SetType.FipsFlagger => Parser.Omni.SetType.FipsFlagger,
                Parser.TSQL.Base.SetType.IdentityInsert => Parser.Omni.SetType.IdentityInsert,
                Parser.TSQL.Base.SetType.Language => Parser.Omni.SetType.Language,
                Parser.TSQL.Base.SetType.LocalVarMutatorMethod => Parser.Omni.SetType.LocalVarMutatorMethod,
                Parser.TSQL.Base.SetType.LocalVarOperation => Parser.Omni.SetType.LocalVarOperation,
                Parser.TSQL.Base.SetType.LocalVarPropertyAssignment => Parser.Omni.SetType.LocalVarPropertyAssignment,
                Parser.TSQL.Base.SetType.LockTimeout => Parser.Omni.SetType.LockTimeout,
                Parser.TSQL.Base.SetType.QueryGovernorCostLimit => Parser.Omni.SetType.QueryGovernorCostLimit,
                Parser.TSQL.Base.SetType.RowCount => Parser.Omni.SetType.RowCount,
                Parser.TSQL.Base.SetType.StatisticsIo => Parser.Omni.SetType.StatisticsIo,
                Parser.TSQL.Base.SetType.StatisticsProfile => Parser.Omni.SetType.StatisticsProfile,
                Parser.TSQL.Base.SetType.StatisticsTime => Parser.Omni.SetType.StatisticsTime,
                Parser.TSQL.Base.SetType.StatisticsXml => Parser.Omni.SetType.StatisticsXml,
                Parser.TSQL.Base.SetType.TextSize => Parser.Omni.SetType.TextSize,
                Parser.TSQL.Base.SetType.TransactionIsolationLevel => Parser.Omni.SetType.TransactionIsolationLevel,

                _ => throw new ArgumentOutOfRangeException(nameof(target.GetSetKind), target.GetSetKind(), null)
            },
            LocalVarExpression = ToOmniExpression(target.AnsiNullsOption),
            IdentityInsertTable = this.ToOmniFullName(target.Body),
            MutatorMethod = this.ToOmniIdentifier(target.Literal),
            MutatorMethodParameters = target.Options.Select(ToOmniExpression).ToArray(),
            IdentityInsert = this.ToOmniOnOff(target.Target),
            LockTimeout = ToOmniExpression(target.NoCountOption),
            Language = ToOmniExpression(target.RowcountOption),
            Variable = this.ToOmniIdentifier(target.LanguageLiteral),
            RowCountExpression = ToOmniExpression(target.FormatOnlyOption),
            ContextInfoExpression = ToOmniExpression(target.ArithAbortOption),
            Statistics = this.ToOmniOnOff(target.IdentityDesignator),
            DateFirstExpression = ToOmniExpression(target.QuotedIdentifierOption),
            DeadlockPriorityExpression = ToOmniExpression(target.ConcatNullOption),
            FipsFlaggerExpression = ToOmniExpression(target.StatisticsOption),
            QueryGovernorCostLimit = ToOmniExpression(target.ShowplanOption),
            TextSize = ToOmniExpression(target.LockTimeoutOption),
            OnOffItems = target.Items.Select(this.ToOmniSetOnOffItem).ToArray(),
            OnOffItemsValue = this.ToOmniOnOff(target.VariableDesignator),
            DeadlockPriority = target.GetDeadlockPriority() switch {
                Parser.TSQL.Base.DeadlockPriorityType.Invalid => Parser.Omni.DeadlockPriorityType.Invalid,
                Parser.TSQL.Base.DeadlockPriorityType.Low => Parser.Omni.DeadlockPriorityType.Low,
                Parser.TSQL.Base.DeadlockPriorityType.Normal => Parser.Omni.DeadlockPriorityType.Normal,
                Parser.TSQL.Base.DeadlockPriorityType.High => Parser.Omni.DeadlockPriorityType.High,
                Parser.TSQL.Base.DeadlockPriorityType.Expression => Parser.Omni.DeadlockPriorityType.Expression,

                _ => throw new ArgumentOutOfRangeException(nameof(target.GetDeadlockPriority), target.GetDeadlockPriority(), null)
            },
            IsolationLevel = target.GetIsolationLevel() switch {
                Parser.TSQL.Base.TransactionIsolation.Invalid => Parser.Omni.TransactionIsolation.Invalid,
                Parser.TSQL.Base.TransactionIsolation.ReadUncommitted => Parser.Omni.TransactionIsolation.ReadUncommitted,
                Parser.TSQL.Base.TransactionIsolation.ReadCommitted => Parser.Omni.TransactionIsolation.ReadCommitted,
                Parser.TSQL.Base.TransactionIsolation.RepeatableRead => Parser.Omni.TransactionIsolation.RepeatableRead,
                Parser.TSQL.Base.TransactionIsolation.Snapshot => Parser.Omni.TransactionIsolation.Snapshot,
                Parser.TSQL.Base.TransactionIsolation.Serializable => Parser.Omni.TransactionIsolation.Serializable,

                _ => throw new ArgumentOutOfRangeException(nameof(target.GetIsolationLevel), target.GetIsolationLevel(), null)
            },
            DateFormat = target.GetDateFormat() switch {
                Parser.TSQL.Base.DateFormatType.Invalid => Parser.Omni.DateFormatType.Invalid,
                Parser.TSQL.Base.DateFormatType.Dmy => Parser.Omni.DateFormatType.Dmy,
                Parser.TSQL.Base.DateFormatType.Dym => Parser.Omni.DateFormatType.Dym,
                Parser.TSQL.Base.DateFormatType.Mdy => Parser.Omni.DateFormatType.Mdy,
                Parser.TSQL.Base.DateFormatType.Myd => Parser.Omni.DateFormatType.Myd,
                Parser.TSQL.Base.DateFormatType.Ydm => Parser.Omni.DateFormatType.Ydm,
                Parser.TSQL.Base.DateFormatType.Ymd => Parser.Omni.DateFormatType.Ymd,

                _ => throw new ArgumentOutOfRangeException(nameof(target.GetDateFormat), target.GetDateFormat(), null)
            },
        };

        // Every value map above has run by this point, so an unlisted operator, SET kind, deadlock
        // priority, isolation level or date format makes the whole conversion throw instead of
        // returning a partly filled node.
        return
        source
        ;
    }
}
