/*
 * Prints a Teradata syntax tree back as SQL text, for Api.ReEmit and for the native-statement
 * fallback of Statement.AsOmniStatement. Keywords are spelled from the names of the TokenId members
 * (upper-cased), as the keyword table is built from them. The statements and expressions that the
 * parser's query, DML, MERGE, COLLECT STATISTICS, DROP, CREATE TABLE and BEGIN/END TRANSACTION
 * rules build are printed; any other node type raises NotImplementedException naming that type,
 * which BaseStringOutput.Script hands on to the caller.
 */
using System.Linq;
using Parser.Base;
using Parser.Base.Interfaces.Ast;
using Parser.Teradata.Ast;

namespace Parser.Teradata;

/// <summary>
/// Statement text is built by PrintStatementBody and expression text by PrintExpression, and each
/// one picks its printing by the runtime node type in a switch. Queries go through PrintQuery for
/// WITH, set operations and ORDER BY, through PrintQuerySpecification for one SELECT block, and
/// through PrintTableReference for FROM and MERGE sources; these call one another and
/// PrintExpression recursively, so nested subqueries and derived tables print at any depth. All
/// text is appended through Out, and no other state is kept. By convention a clause is appended
/// with SpaceKw, which puts the space before the word, so printed pieces carry no trailing space
/// and joining them needs no trimming.
/// </summary>
internal sealed class StringOutput : BaseStringOutput
{
    /// <summary>
    /// The keyword text is the TokenId member name upper-cased, so TokenId.Multiset prints as
    /// MULTISET.
    /// </summary>
    private void Kw(TokenId keyword) => Out(keyword.ToString().ToUpperInvariant());

    /// <summary>
    /// Used where text follows the keyword directly, mostly at the start of a statement or clause,
    /// for example "INSERT INTO t".
    /// </summary>
    private void KwSpace(TokenId keyword)
    {
        Kw(keyword);
        Out(" ");
    }

    /// <summary>
    /// Used to append a word after text already printed. Because the space comes first, the output
    /// never ends in a trailing space.
    /// </summary>
    private void SpaceKw(TokenId keyword)
    {
        Out(" ");
        Kw(keyword);
    }

    /// <summary>
    /// " NOT keyword" where negated, else " keyword".
    /// </summary>
    private void SpaceKw(bool negated, TokenId keyword)
    {
        // For example, negated with TokenId.Like prints " NOT LIKE", and not negated prints "
        // LIKE".
        if (negated)
            SpaceKw(TokenId.Not);
        SpaceKw(keyword);
    }

    /// <summary>
    /// Each statement is closed with a semicolon, and every statement after the first is preceded
    /// by a newline.
    /// </summary>
    protected override void PrintStatement(AstNode statement)
    {
        // The first statement finds Builder empty and gets no leading newline, so two statements
        // print as "A;\nB;".
        if (Builder.Length > 0)
            Out("\n");
        PrintStatementBody(statement);
        Out(";");
    }

    private void PrintStatementBody(AstNode statement)
    {
        // A case whose when guard fails falls through to the default case. A node that lacks a
        // part needed for printing therefore raises NotImplementedException with its type name
        // instead of printing partial text.
        switch (statement)
        {
            case SubquerySelectStatement select:
                PrintQuery(select.Query);
                break;
            case TeradataInsertStatement insert:
                KwSpace(TokenId.Insert);
                KwSpace(TokenId.Into);
                PrintExpression(insert.TableSource);
                // An empty insert column list is left out completely rather than printed as "()".
                if (insert.InsertColumnList.Count > 0)
                {
                    Out(" (");
                    PrintList(insert.InsertColumnList);
                    Out(")");
                }
                // A query source takes precedence. Otherwise the VALUES list is printed, and an
                // empty ValueExpressionList still gives "VALUES ()".
                if (insert.QuerySourceNode is not null)
                {
                    Out(" ");
                    PrintQuery(insert.QuerySourceNode);
                }
                else
                {
                    SpaceKw(TokenId.Values);
                    Out(" (");
                    PrintList(insert.ValueExpressionList);
                    Out(")");
                }
                break;
            case TeradataUpdateStatement update:
                KwSpace(TokenId.Update);
                PrintTarget(update.Table);
                SpaceKw(TokenId.Set);
                Out(" ");
                var first = true;
                // Assignments are printed as "target = value" with ", " between them, for example
                // "SET a = 1, b = 2".
                foreach (var assignment in update.Assignments)
                {
                    if (!first)
                        Out(", ");
                    first = false;
                    PrintExpression(assignment.Target);
                    Out(" = ");
                    PrintExpression(assignment.Value);
                }
                // Where is a wrapper node, and only its Expression is printed after WHERE. The
                // DELETE case below follows the same rule.
                if (update.Where is not null)
                {
                    SpaceKw(TokenId.Where);
                    Out(" ");
                    PrintExpression(update.Where.Expression);
                }
                break;
            case DeleteStatement3 delete:
                KwSpace(TokenId.Delete);
                KwSpace(TokenId.From);
                PrintTarget(delete.Table);
                if (delete.Where is not null)
                {
                    SpaceKw(TokenId.Where);
                    Out(" ");
                    PrintExpression(delete.Where.Expression);
                }
                break;
            // A drop node without a Name takes the default case and throws.
            case DropStatementNode drop when drop.Name is not null:
                KwSpace(TokenId.Drop);
                // Three object kinds need two words. Every other kind prints its DropObjectKind
                // member name upper-cased as one word.
                switch (drop.GetObjectKind())
                {
                    case DropObjectKind.TemporaryTable: KwSpace(TokenId.Temporary); Kw(TokenId.Table); break;
                    case DropObjectKind.JoinIndex: KwSpace(TokenId.Join); Kw(TokenId.Index); break;
                    case DropObjectKind.HashIndex: KwSpace(TokenId.Hash); Kw(TokenId.Index); break;
                    case var kind: Out(kind.ToString().ToUpperInvariant()); break;
                }
                Out(" ");
                PrintExpression(drop.Name);
                break;
            case CreateViewStatement4 view:
                // A replace view prints "REPLACE VIEW", not "CREATE OR REPLACE VIEW".
                KwSpace(view.GetIsReplace() ? TokenId.Replace : TokenId.Create);
                KwSpace(TokenId.View);
                PrintExpression(view.Name);
                if (view.Aliases.Count > 0)
                {
                    Out(" (");
                    PrintList(view.Aliases);
                    Out(")");
                }
                SpaceKw(TokenId.As);
                Out(" ");
                PrintQuery(view.Select);
                break;
            case CreateTableStatement5 table when table.TableName is not null:
                PrintCreateTable(table);
                break;
            // Only the transaction kind of BEGIN/END block is handled here. GetIsEnd chooses
            // between "END TRANSACTION" and "BEGIN TRANSACTION", and other block kinds reach the
            // default case.
            case BlockNode3 block when block.GetBeginEndKind() == BeginEndKind.Transaction:
                KwSpace(block.GetIsEnd() ? TokenId.End : TokenId.Begin);
                Kw(TokenId.Transaction);
                break;
            // For example, with both GetHasMatched and GetHasNotMatched true and one WhenClauses
            // entry, the guard compares 1 with 2 and fails, so the statement throws.
            case MergeStatement5 merge when merge.WhenClauses.Count == (merge.GetHasMatched() ? 1 : 0) + (merge.GetHasNotMatched() ? 1 : 0):
                // A WHEN clause whose action the parser left in the source has no entry in WhenClauses.
                KwSpace(TokenId.Merge);
                KwSpace(TokenId.Into);
                // Target and source are printed as table references, so a derived table in
                // parentheses and an alias with AS can appear on either side.
                PrintTableReference(merge.Target);
                SpaceKw(TokenId.Using);
                Out(" ");
                PrintTableReference(merge.Source);
                SpaceKw(TokenId.On);
                Out(" ");
                PrintExpression(merge.Condition);
                // The clause form comes from Columns alone. A clause with assignments prints as
                // WHEN MATCHED THEN UPDATE SET, and a clause with none prints as WHEN NOT MATCHED
                // THEN INSERT.
                foreach (var clause in merge.WhenClauses)
                {
                    SpaceKw(TokenId.When);
                    if (clause.Columns.Count == 0)
                        SpaceKw(TokenId.Not);
                    SpaceKw(TokenId.Matched);
                    SpaceKw(TokenId.Then);
                    if (clause.Columns.Count > 0)
                    {
                        SpaceKw(TokenId.Update);
                        SpaceKw(TokenId.Set);
                        Out(" ");
                        PrintList(clause.Columns, assignment =>
                        {
                            PrintExpression(assignment.Target);
                            Out(" = ");
                            PrintExpression(assignment.Value);
                        });
                    }
                    else
                    {
                        SpaceKw(TokenId.Insert);
                        // Joins is printed as the parenthesised column list after INSERT and is
                        // omitted when empty. Expressions supplies the VALUES list.
                        if (clause.Joins.Count > 0)
                        {
                            Out(" (");
                            PrintList(clause.Joins);
                            Out(")");
                        }
                        SpaceKw(TokenId.Values);
                        Out(" (");
                        PrintList(clause.Expressions);
                        Out(")");
                    }
                }
                break;
            // The statement needs a target and at least one column. Otherwise it falls to the
            // default case and throws.
            case CollectStatisticsStatement collect when collect.Target is not null && collect.Columns.Count > 0:
                KwSpace(TokenId.Collect);
                KwSpace(TokenId.Statistics);
                KwSpace(TokenId.On);
                PrintExpression(collect.Target);
                // All columns go in one parenthesised list after COLUMN, for example "COLLECT
                // STATISTICS ON t COLUMN (a, b)".
                SpaceKw(TokenId.Column);
                Out(" (");
                PrintList(collect.Columns);
                Out(")");
                break;
            default:
                throw new NotImplementedException(statement.GetType().Name);
        }
    }

    /// <summary>
    /// CREATE [SET | MULTISET] [VOLATILE] TABLE name (column type [NOT NULL | NULL | DEFAULT value],
    /// ...) | AS (query) | AS name [WITH [NO] DATA [AND STATISTICS]], then [UNIQUE] PRIMARY INDEX
    /// (columns) | NO PRIMARY INDEX and ON COMMIT DELETE | PRESERVE ROWS. The column items and the
    /// primary, unique and no-primary index options are printed; any other item or option raises
    /// NotImplementedException naming it.
    /// </summary>
    private void PrintCreateTable(CreateTableStatement5 table)
    {
        KwSpace(TokenId.Create);
        // A table type that is neither Set nor Multiset prints no qualifier.
        if (table.GetTableType() == TableType.Set)
            KwSpace(TokenId.Set);
        else if (table.GetTableType() == TableType.Multiset)
            KwSpace(TokenId.Multiset);
        if (table.GetIsVolatile())
            KwSpace(TokenId.Volatile);
        KwSpace(TokenId.Table);
        PrintExpression(table.TableName);
        // The parenthesised column list is printed when there are items, or when there is no AS
        // form at all. For example, no items with Partition set gives only "AS ...", while no
        // items, no Partition and no Owner still gives "()".
        var columns = table.Items.Count > 0 || table.Partition is null && table.Owner is null;
        if (columns)
            Out(" (");
        var first = true;
        foreach (var item in table.Items)
        {
            // Each item must be a column with both a name and a data type. Anything else throws,
            // naming ColumnReference2 and the item type.
            if (item.GetItemType() != TableItemType.Column || item.Column?.ColumnName is null || item.Column.DataType is null)
                throw new NotImplementedException(nameof(ColumnReference2) + " " + item.GetItemType());
            if (!first)
                Out(", ");
            first = false;
            PrintExpression(item.Column.ColumnName);
            Out(" ");
            PrintDataType(item.Column.DataType);
            // Column attributes print in their stored order, for example "a INTEGER NOT NULL
            // DEFAULT 0".
            foreach (var attribute in item.Column.Constraints)
            {
                switch (attribute.AttributeType())
                {
                    case ColumnAttributeType.NotNull: SpaceKw(TokenId.Not); SpaceKw(TokenId.Null); break;
                    case ColumnAttributeType.Null: SpaceKw(TokenId.Null); break;
                    // A Default attribute with no expression fails this guard and reaches the
                    // throwing case below it.
                    case ColumnAttributeType.Default when attribute.DefaultExpression is not null:
                        SpaceKw(TokenId.Default);
                        Out(" ");
                        PrintExpression(attribute.DefaultExpression);
                        break;
                    case var other: throw new NotImplementedException(nameof(ColumnAttributeType) + " " + other);
                }
            }
        }
        if (columns)
            Out(")");
        // Partition is printed as a query and Owner as a table name. The cast gives both operands
        // of ?? the same type, and Partition wins when both are set.
        if (table.Partition is not null || table.Owner is not null)
        {
            SpaceKw(TokenId.As);
            Out(" ");
            PrintExpression((IExpression?)table.Partition ?? table.Owner);
            // A null result prints no WITH clause, false prints "WITH NO DATA", and true prints
            // "WITH DATA". AND STATISTICS can only follow one of these, when GetFallbackEnabled is
            // true.
            if (table.GetLogEnabled() is bool data)
            {
                SpaceKw(TokenId.With);
                if (!data)
                    SpaceKw(TokenId.No);
                SpaceKw(TokenId.Data);
                if (table.GetFallbackEnabled())
                {
                    SpaceKw(TokenId.And); SpaceKw(TokenId.Statistics);
                }
            }
        }
        // NO PRIMARY INDEX uses continue to skip the column list. The other two options fall out
        // of the switch to print columns, for example " UNIQUE PRIMARY INDEX (a, b)".
        foreach (var index in table.IndexOptions)
        {
            switch (index.GetOptionType())
            {
                case TableIndexOptionType.NoPrimaryIndex:
                    SpaceKw(TokenId.No); SpaceKw(TokenId.Primary); SpaceKw(TokenId.Index);
                    continue;
                case TableIndexOptionType.UniqueIndex:
                    SpaceKw(TokenId.Unique); SpaceKw(TokenId.Primary); SpaceKw(TokenId.Index);
                    break;
                case TableIndexOptionType.PrimaryIndex:
                    SpaceKw(TokenId.Primary); SpaceKw(TokenId.Index);
                    break;
                case var other:
                    throw new NotImplementedException(nameof(TableIndexOptionType) + " " + other);
            }
            Out(" (");
            PrintList(index.Columns);
            Out(")");
        }
        // None prints nothing, Delete prints DELETE, and every other value prints PRESERVE.
        if (table.GetOnCommitRows() != OnCommitRowsType.None)
        {
            SpaceKw(TokenId.On); SpaceKw(TokenId.Commit);
            SpaceKw(table.GetOnCommitRows() == OnCommitRowsType.Delete ? TokenId.Delete : TokenId.Preserve);
            SpaceKw(TokenId.Rows);
        }
    }

    /// <summary>
    /// A data type by its DataType name (upper-cased), with its length or precision and scale in
    /// parentheses. Interval, period and user-defined types raise NotImplementedException.
    /// </summary>
    private void PrintDataType(DataTypeNode2 type)
    {
        // Types with a time zone are spelled here by their base name. The WITH TIME ZONE suffix is
        // added after the length or precision, so TimestampTz with precision 6 prints
        // "TIMESTAMP(6) WITH TIME ZONE".
        var kind = type.GetDataType();
        switch (kind)
        {
            case DataType.Interval or DataType.Period or DataType.UserDefined or DataType.Invalid:
                throw new NotImplementedException(nameof(DataType) + " " + kind);
            case DataType.TimeTz:
                Out("TIME");
                break;
            case DataType.TimestampTz:
                Out("TIMESTAMP");
                break;
            default:
                // Every other kind prints its DataType member name upper-cased, for example
                // DataType.Integer as INTEGER.
                Out(kind.ToString().ToUpperInvariant());
                break;
        }
        // Length takes precedence over Precision. Scale prints only together with Precision, so
        // precision 10 and scale 2 on a decimal give "DECIMAL(10, 2)".
        if (type.Length is not null)
        {
            Out("(");
            PrintExpression(type.Length);
            Out(")");
        }
        else if (type.Precision is not null)
        {
            Out("(");
            PrintExpression(type.Precision);
            if (type.Scale is not null)
            {
                Out(", ");
                PrintExpression(type.Scale);
            }
            Out(")");
        }
        if (kind is DataType.TimeTz or DataType.TimestampTz)
        {
            SpaceKw(TokenId.With); SpaceKw(TokenId.Time); SpaceKw(TokenId.Zone);
        }
    }

    /// <summary>
    /// Prints AliasName, then AliasValue after a single space with no AS. This is the UPDATE and
    /// DELETE target form.
    /// </summary>
    private void PrintTarget(AliasDeclaration target)
    {
        PrintExpression(target.AliasName);
        if (target.AliasValue is not null)
        {
            Out(" ");
            PrintExpression(target.AliasValue);
        }
    }

    private void PrintQuery(SubqueryExpression query)
    {
        // RECURSIVE is printed once after WITH and applies to the whole CTE list.
        if (query.Ctes.Count > 0)
        {
            KwSpace(TokenId.With);
            if (query.GetRecursive())
                KwSpace(TokenId.Recursive);
            var firstCte = true;
            foreach (var cte in query.Ctes)
            {
                if (!firstCte)
                    Out(", ");
                firstCte = false;
                // Each CTE prints as Head, an optional parenthesised column list from Items, then
                // "AS (query)". The body goes back through PrintQuery, so it can carry its own
                // WITH.
                PrintExpression(cte.Head);
                if (cte.Items.Count > 0)
                {
                    Out(" (");
                    PrintList(cte.Items);
                    Out(")");
                }
                SpaceKw(TokenId.As);
                Out(" (");
                PrintQuery(cte.Tail);
                // The trailing space after ")" separates the last CTE from the SELECT that
                // follows, for example "WITH c AS (SELECT 1) SELECT x FROM c".
                Out(") ");
            }
        }
        PrintQuerySpecification(query.QueryBlock);
        // Each set operation is followed by its own SELECT block. UnionAll needs two keywords, and
        // any other join type prints its QueryJoinType member name upper-cased.
        foreach (var operation in query.JoinedQueries)
        {
            Out(" ");
            if (operation.GetJoinType() == QueryJoinType.UnionAll)
            {
                KwSpace(TokenId.Union);
                Kw(TokenId.All);
            }
            else
            {
                Out(operation.GetJoinType().ToString().ToUpperInvariant());
            }
            Out(" ");
            PrintQuerySpecification(operation.Query);
        }
        // ORDER BY comes after all set operations, so it belongs to the whole query. A negated
        // item prints DESC, and an ascending item prints no direction word.
        if (query.OrderBy is not null)
        {
            SpaceKw(TokenId.Order);
            SpaceKw(TokenId.By);
            Out(" ");
            PrintList(query.OrderBy.OrderItems, item =>
            {
                PrintExpression(item.Expression);
                if (item.GetIsNegated())
                    SpaceKw(TokenId.Desc);
            });
        }
    }

    private void PrintQuerySpecification(QuerySpecification2 query)
    {
        Kw(TokenId.Select);
        // Any quantifier other than Distinct or All prints nothing after SELECT.
        if (query.GetQuantifier() == SelectQuantifierType.Distinct)
            SpaceKw(TokenId.Distinct);
        else if (query.GetQuantifier() == SelectQuantifierType.All)
            SpaceKw(TokenId.All);
        // WITH TIES is only checked and printed when a TOP expression exists, for example "SELECT
        // TOP 5 WITH TIES".
        if (query.TopExpression is not null)
        {
            SpaceKw(TokenId.Top);
            Out(" ");
            PrintExpression(query.TopExpression);
            if (query.GetWithTies())
            {
                SpaceKw(TokenId.With);
                SpaceKw(TokenId.Ties);
            }
        }
        Out(" ");
        var firstItem = true;
        foreach (var item in query.SelectItems)
        {
            if (!firstItem)
                Out(", ");
            firstItem = false;
            PrintExpression(item.SelectExpression);
            // A select item's alias is always written with AS.
            if (item.Alias is not null)
            {
                SpaceKw(TokenId.As);
                Out(" ");
                PrintExpression(item.Alias);
            }
        }
        // A SELECT without FROM items prints no FROM clause, for example "SELECT 1".
        if (query.FromItems.Count > 0)
        {
            SpaceKw(TokenId.From);
            Out(" ");
            var firstSource = true;
            // FROM items are separated by commas. Each item's joins chain after its source, for
            // example "a LEFT OUTER JOIN b ON a.x = b.x".
            foreach (var source in query.FromItems)
            {
                if (!firstSource)
                    Out(", ");
                firstSource = false;
                PrintTableReference(source.Source);
                foreach (var join in source.Joins)
                {
                    // Only the three outer kinds get OUTER. Cross prints CROSS, and any type not
                    // listed prints INNER JOIN.
                    var (side, outer) = join.GetJoinType() switch
                    {
                        TableJoinType.LeftOuter => (TokenId.Left, true),
                        TableJoinType.RightOuter => (TokenId.Right, true),
                        TableJoinType.FullOuter => (TokenId.Full, true),
                        TableJoinType.Cross => (TokenId.Cross, false),
                        _ => (TokenId.Inner, false),
                    };
                    SpaceKw(side);
                    if (outer)
                        SpaceKw(TokenId.Outer);
                    SpaceKw(TokenId.Join);
                    Out(" ");
                    PrintTableReference(join.Table);
                    // A join without a condition, such as a cross join, prints no ON.
                    if (join.Condition is not null)
                    {
                        SpaceKw(TokenId.On);
                        Out(" ");
                        PrintExpression(join.Condition);
                    }
                }
            }
        }
        if (query.Where is not null)
        {
            SpaceKw(TokenId.Where);
            Out(" ");
            PrintExpression(query.Where.Expression);
        }
        if (query.GroupBy is not null)
        {
            SpaceKw(TokenId.Group);
            SpaceKw(TokenId.By);
            Out(" ");
            var firstGroup = true;
            // Each grouping prints only its PrimaryExpression.
            foreach (var grouping in query.GroupBy.Columns)
            {
                if (!firstGroup)
                    Out(", ");
                firstGroup = false;
                PrintExpression(grouping.PrimaryExpression);
            }
        }
        if (query.HavingExpression is not null)
        {
            SpaceKw(TokenId.Having);
            Out(" ");
            PrintExpression(query.HavingExpression);
        }
        if (query.Qualify is not null)
        {
            SpaceKw(TokenId.Qualify);
            Out(" ");
            PrintExpression(query.Qualify);
        }
        // The options map as follows: the first flag to WITH REPLACEMENT, the second to RANDOMIZED
        // ALLOCATION, the third to PERCENT after each size, and the fourth to an ELSE branch.
        if (query.Limit is { } sample)
        {
            SpaceKw(TokenId.Sample);
            if (sample.GetFirstOption())
            {
                SpaceKw(TokenId.With); SpaceKw(TokenId.Replacement);
            }
            if (sample.GetSecondOption())
            {
                SpaceKw(TokenId.Randomized); SpaceKw(TokenId.Allocation);
            }
            // PERCENT follows the sizes printed through this callback, which covers the ELSE list
            // and the plain list. Sizes inside the WHEN branches below are printed without it.
            Action<NamedNodeBase> size = value =>
            {
                PrintExpression(value);
                if (sample.GetThirdOption())
                    SpaceKw(TokenId.Percent);
            };
            // Each branch prints "WHEN condition THEN sizes", with Operand as the condition and
            // Arguments as the size list.
            foreach (var branch in sample.OrderItems)
            {
                SpaceKw(TokenId.When);
                Out(" ");
                PrintExpression(branch.Operand);
                SpaceKw(TokenId.Then);
                Out(" ");
                PrintList(branch.Arguments);
            }
            if (sample.GetFourthOption())
            {
                SpaceKw(TokenId.Else);
                Out(" ");
                PrintList(sample.RightExpressions, size);
            }
            // With branches, the clause is closed with END. Without branches, the plain size list
            // from LeftExpressions is printed, so a single size 10 with the third flag gives "
            // SAMPLE 10 PERCENT".
            if (sample.OrderItems.Count > 0)
                SpaceKw(TokenId.End);
            else
            {
                Out(" ");
                PrintList(sample.LeftExpressions, size);
            }
        }
    }

    private void PrintTableReference(TableReferenceNode2 table)
    {
        // A derived table is printed as a parenthesised query. Otherwise TableName is printed.
        if (table.DerivedTable is not null)
        {
            Out("(");
            PrintQuery(table.DerivedTable);
            Out(")");
        }
        else
        {
            PrintExpression(table.TableName);
        }
        if (table.Alias is not null)
        {
            SpaceKw(TokenId.As);
            Out(" ");
            PrintExpression(table.Alias);
            // Column aliases are printed only when there is an alias, for example "(SELECT 1, 2)
            // AS d (x, y)".
            if (table.ColumnAliases.Count > 0)
            {
                Out(" (");
                PrintList(table.ColumnAliases);
                Out(")");
            }
        }
    }

    /// <summary>
    /// Shortcut for lists of expressions, where each item is printed with PrintExpression.
    /// </summary>
    private void PrintList<T>(IEnumerable<T> items) where T : IExpression => PrintList(items, item => PrintExpression(item));

    /// <summary>
    /// Puts ", " only between items, so an empty sequence prints nothing and one item prints with
    /// no separator.
    /// </summary>
    private void PrintList<T>(IEnumerable<T> items, Action<T> print)
    {
        var first = true;
        foreach (var item in items)
        {
            if (!first)
                Out(", ");
            first = false;
            print(item);
        }
    }

    /// <summary>
    /// One frame bound after a space: CURRENT ROW, or UNBOUNDED or an offset followed by PRECEDING
    /// or FOLLOWING.
    /// </summary>
    private void PrintFrameBound(WindowFrameNode bound)
    {
        // GetIsExclusive marks a CURRENT ROW bound. The method returns early because that bound
        // takes no PRECEDING or FOLLOWING.
        if (bound.GetIsExclusive())
        {
            SpaceKw(TokenId.Current);
            SpaceKw(TokenId.Row);
            return;
        }
        if (bound.GetIsUnbounded())
            SpaceKw(TokenId.Unbounded);
        else
        {
            Out(" ");
            PrintExpression(bound.Offset);
        }
        // Any direction other than Preceding prints FOLLOWING.
        SpaceKw(bound.GetDirection() == FrameDirection.Preceding ? TokenId.Preceding : TokenId.Following);
    }

    /// <summary>
    /// CASE [operand] WHEN condition THEN value ... [ELSE value] END; the conditions and values
    /// pair by index.
    /// </summary>
    private void PrintCase(IExpression? operand, OwnedList<Expression> conditions, OwnedList<Expression> values, IExpression? otherwise)
    {
        Kw(TokenId.Case);
        // Without an operand the CASE is a searched one, with each WHEN holding a full condition.
        if (operand is not null)
        {
            Out(" ");
            PrintExpression(operand);
        }
        // The loop runs over conditions and indexes values with the same i, so values needs at
        // least as many entries as conditions.
        for (var i = 0; i < conditions.Count; i++)
        {
            SpaceKw(TokenId.When);
            Out(" ");
            PrintExpression(conditions[i]);
            SpaceKw(TokenId.Then);
            Out(" ");
            PrintExpression(values[i]);
        }
        if (otherwise is not null)
        {
            SpaceKw(TokenId.Else);
            Out(" ");
            PrintExpression(otherwise);
        }
        SpaceKw(TokenId.End);
    }

    public override void PrintExpression(IExpression expression)
    {
        // Cases are tested in order and the first match wins, so a node that fits several patterns
        // is printed by the earliest one.
        switch (expression)
        {
            case IdentifierNode identifier:
                // A delimited name is wrapped in double quotes with embedded quotes doubled, so
                // a"b prints as "a""b". An undelimited name prints as stored.
                Out(identifier.IsDelimited ? "\"" + identifier.Name.Replace("\"", "\"\"") + "\"" : identifier.Name);
                break;
            case QualifiedNameExpression name:
                // Null parts are dropped and the rest are joined with dots, so Database db and
                // ObjectName t with no server or schema print as db.t.
                var parts = new[] { name.Server, name.Database, name.Schema, name.ObjectName }.Where(p => p is not null).ToArray();
                for (var i = 0; i < parts.Length; i++)
                {
                    if (i > 0)
                        Out(".");
                    PrintExpression(parts[i]);
                }
                break;
            case StringLiteral2 text:
                Out(text.GetText());
                break;
            case NamedNodeBase literal:
                // Integer and other literal nodes keep the text written in the script.
                Out(literal.GetText());
                break;
            // Prints DATE followed by the literal's own text.
            case DateTimeLiteralExpression date:
                KwSpace(TokenId.Date);
                Out(date.Literal.GetText());
                break;
            // Prints TIMESTAMP followed by the text of the Name node.
            case AfterTargetNode timestamp:
                KwSpace(TokenId.Timestamp);
                Out(timestamp.Name.GetText());
                break;
            case Parser.TSQL.Base.TeradataBinaryExpression binary:
                PrintExpression(binary.Left);
                // Symbolic operators print with a space on each side, and AND, OR and MOD are
                // spelled from their keyword names. Any other operator throws with its name.
                Out(binary.GetOperatorKind() switch
                {
                    OperatorType.Addition => " + ",
                    OperatorType.Subtraction => " - ",
                    OperatorType.Multiplication => " * ",
                    OperatorType.Division => " / ",
                    OperatorType.Equality => " = ",
                    OperatorType.Inequality => " <> ",
                    OperatorType.GreaterThan => " > ",
                    OperatorType.LessThan => " < ",
                    OperatorType.GreaterThanOrEqual => " >= ",
                    OperatorType.LessThanOrEqual => " <= ",
                    OperatorType.Concatenation => " || ",
                    OperatorType.And => " " + TokenId.And.ToString().ToUpperInvariant() + " ",
                    OperatorType.Or => " " + TokenId.Or.ToString().ToUpperInvariant() + " ",
                    OperatorType.Modulo => " " + TokenId.Mod.ToString().ToUpperInvariant() + " ",
                    var other => throw new NotImplementedException(other.ToString()),
                });
                PrintExpression(binary.Right);
                break;
            case UnaryExpression2 unary:
                // Signs attach directly to the operand, so a negated x prints as -x. PRIOR is
                // followed by a space.
                Out(unary.GetOperatorType() switch
                {
                    UnaryOperatorType.Negative => "-",
                    UnaryOperatorType.Positive => "+",
                    UnaryOperatorType.Prior => TokenId.Prior.ToString().ToUpperInvariant() + " ",
                    var other => throw new NotImplementedException(other.ToString()),
                });
                PrintExpression(unary.Operand);
                break;
            // ExtractFunctionExpression serves two forms. A valid field prints as EXTRACT, for
            // example "EXTRACT(YEAR FROM d)"; otherwise the next case prints a named function
            // call, and a node with neither falls to the default case.
            case ExtractFunctionExpression extract when extract.GetField() != ExtractField.Invalid:
                Kw(TokenId.Extract);
                Out("(" + extract.GetField().ToString().ToUpperInvariant());
                SpaceKw(TokenId.From);
                Out(" ");
                PrintList(extract.Arguments);
                Out(")");
                break;
            case ExtractFunctionExpression function when function.Name is not null:
                PrintExpression(function.Name);
                Out("(");
                if (function.GetDistinct())
                    KwSpace(TokenId.Distinct);
                PrintList(function.Arguments);
                Out(")");
                // The window prints as OVER with parts in a fixed order: PARTITION BY, ORDER BY,
                // then the frame. A space goes between parts only when an earlier part was
                // printed.
                if (function.Source is { } window)
                {
                    SpaceKw(TokenId.Over);
                    Out(" (");
                    if (window.Partitions.Count > 0)
                    {
                        KwSpace(TokenId.Partition);
                        KwSpace(TokenId.By);
                        PrintList(window.Partitions);
                        if (window.Orderings.Count > 0)
                            Out(" ");
                    }
                    if (window.Orderings.Count > 0)
                    {
                        KwSpace(TokenId.Order);
                        KwSpace(TokenId.By);
                        PrintList(window.Orderings, ordering =>
                        {
                            PrintExpression(ordering.SortKey);
                            // An Invalid sort direction or nulls order means that part was not
                            // written, so nothing is printed for it.
                            if (ordering.GetSortDirection() != SortDirection.Invalid)
                                SpaceKw(ordering.GetSortDirection() == SortDirection.Asc ? TokenId.Asc : TokenId.Desc);
                            if (ordering.GetNullsOrder() != NullsOrder.Invalid)
                            {
                                SpaceKw(TokenId.Nulls);
                                SpaceKw(ordering.GetNullsOrder() == NullsOrder.First ? TokenId.First : TokenId.Last);
                            }
                        });
                    }
                    if (window.GetFrameKind() != FrameKind.Invalid)
                    {
                        if (window.Partitions.Count > 0 || window.Orderings.Count > 0)
                            Out(" ");
                        Kw(window.GetFrameKind() == FrameKind.Rows ? TokenId.Rows : TokenId.Range);
                        // GetExcludeCurrent selects the BETWEEN form with both bounds, for example
                        // "ROWS BETWEEN UNBOUNDED PRECEDING AND CURRENT ROW". Otherwise only Start
                        // is printed.
                        if (window.GetExcludeCurrent())
                        {
                            SpaceKw(TokenId.Between);
                            PrintFrameBound(window.Start);
                            SpaceKw(TokenId.And);
                            PrintFrameBound(window.End);
                        }
                        else
                            PrintFrameBound(window.Start);
                    }
                    Out(")");
                }
                break;
            case ExistsExpression exists:
                KwSpace(TokenId.Exists);
                // The query goes back through PrintExpression, so when it is a SubqueryExpression
                // it gets its parentheses from the subquery case.
                PrintExpression(exists.Query);
                break;
            case InPredicateNode inPredicate:
                PrintExpression(inPredicate.Operand);
                if (inPredicate.GetIsNegated())
                    SpaceKw(TokenId.Not);
                SpaceKw(TokenId.In);
                Out(" ");
                // A subquery gets its parentheses from the subquery case, while a value list is
                // wrapped here, for example "x NOT IN (1, 2)".
                if (inPredicate.Subquery is not null)
                {
                    PrintExpression(inPredicate.Subquery);
                }
                else
                {
                    Out("(");
                    PrintList(inPredicate.Values);
                    Out(")");
                }
                break;
            case ArgumentsNode searched:
                // Searched CASE: LeftArguments are the conditions, RightArguments the values, and
                // Head the ELSE value.
                PrintCase(null, searched.LeftArguments, searched.RightArguments, searched.Head);
                break;
            case ExpressionListPairNode2 simple:
                // Simple CASE: Left is the operand, FirstList and SecondList pair into WHEN and
                // THEN, and Right is the ELSE value.
                PrintCase(simple.Left, simple.FirstList, simple.SecondList, simple.Right);
                break;
            case SubqueryExpression subquery:
                Out("(");
                PrintQuery(subquery);
                Out(")");
                break;
            case BetweenPredicate between:
                PrintExpression(between.TestExpression);
                if (between.IsNegated())
                    SpaceKw(TokenId.Not);
                SpaceKw(TokenId.Between);
                Out(" ");
                PrintExpression(between.LowerBound);
                SpaceKw(TokenId.And);
                Out(" ");
                PrintExpression(between.UpperBound);
                break;
            case FlaggedExpression nullTest:
                // Prints "x IS NULL", or "x IS NOT NULL" when negated.
                PrintExpression(nullTest.Inner);
                SpaceKw(TokenId.Is);
                SpaceKw(nullTest.GetNegated(), TokenId.Null);
                break;
            case ComparisonExpression like:
                // Prints "a [NOT] LIKE b", with Modifier as the ESCAPE value when present.
                PrintExpression(like.Left);
                SpaceKw(like.IsNegated(), TokenId.Like);
                Out(" ");
                PrintExpression(like.Right);
                if (like.Modifier is not null)
                {
                    SpaceKw(TokenId.Escape);
                    Out(" ");
                    PrintExpression(like.Modifier);
                }
                break;
            // Only a node with a data type Suffix and no Items prints as CAST, for example "CAST(x
            // AS DECIMAL(10, 2))". Any other form falls to the default case.
            case ExpressionWithList cast when cast.Suffix is not null && cast.Items.Count == 0:
                Kw(TokenId.Cast);
                Out("(");
                PrintExpression(cast.Operand);
                SpaceKw(TokenId.As);
                Out(" ");
                PrintDataType(cast.Suffix);
                Out(")");
                break;
            default:
                throw new NotImplementedException(expression?.GetType().Name);
        }
    }
}
