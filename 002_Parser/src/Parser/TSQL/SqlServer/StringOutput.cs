/*
 * Renders SQL Server statement and expression nodes back into SQL text by overriding the shared
 * printer's dispatch points. PrintStatement sends views, tables, indexes and user types to local
 * printers and hands every other node to the base class; PrintNode does the same for approximate
 * percentile calls. Every printer appends to one shared output buffer in call order, using the
 * base writer's keyword, identifier, parenthesis, indent and trim helpers, so the order of calls
 * is the order of the text. Loops end each item with a line ending and call TrimPosition once
 * after the loop. The static helpers build a fresh printer per call, so no buffer or indent state
 * carries over between scripts.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Parser.Base;
using Parser.Base.Interfaces.Ast;
using Parser.Omni;
using Parser.TSQL.Base;
using ColumnConstraintType = Parser.TSQL.Base.ColumnConstraintType;
using IndexType = Parser.TSQL.Base.IndexType;
using KeyClusteredType = Parser.TSQL.Base.KeyClusteredType;
using TableConstraintType = Parser.TSQL.Base.TableConstraintType;

namespace Parser.TSQL.SqlServer;

public class StringOutput : Base.StringOutput
{
    public StringOutput()
    {
    }

    /// <summary>
    /// Dispatch is by runtime type, tested top to bottom; an ExecuteStatement is printed as CREATE
    /// VIEW, and tables reached here pass true so their table-level constraint items are kept.
    /// </summary>
    protected override void PrintStatement(AstNode stmt)
    {
        switch (stmt)
        {
            case ExecuteStatement view:
                PrintCreateView(view);
                break;
            case CreateTableStatement7 table:
                PrintCreateTable(table, true);
                break;
            case CreateIndexStatement4 index:
                PrintCreateIndex(index);
                break;
            case CreateTypeNode type:
                PrintCreateType(type);
                break;
            default:
                base.PrintStatement(stmt);
                break;
        }
    }

    /// <summary>
    /// The direct cast throws InvalidCastException for a non-null expression that is not a
    /// SqlExpression.
    /// </summary>
    public override void PrintExpression(IExpression expression)
    {
        PrintNode((SqlExpression)expression);
    }

    /// <summary>
    /// Writes one comment line of the form "--!!&lt;prefix&gt;" followed by quoted name parts. The
    /// prefix is the target's argument when it is non-empty and "#" otherwise; a null argument
    /// makes the lifted comparison false. For example, argument "x" gives "--!!x", and an empty or
    /// missing argument gives "--!!#".
    /// </summary>
    internal override void WriteErrorMessage(CommentStatement2 comment)
    {
        var prefix = comment.Target?.LiteralValue();
        var commentPrefix = prefix?.Length > 0 ? "!!" + prefix : "!!#";

        var ctx = comment.Text2;

        // Only column starts as null; type and category are assigned in both branches below, which
        // satisfies definite assignment.
        string category, type, column = null;
        // Column comments shift the identifiers down one level: object becomes the column, schema
        // the type and database the category. Other comments map object to type and schema to
        // category.
        if (comment.GetCommentType() == CommentType.Column)
        {
            column = ctx?.ObjectIdentifier?.Name;
            type = ctx?.SchemaIdentifier?.Name;
            category = ctx?.DatabaseIdentifier?.Name;
        }
        else
        {
            type = ctx?.ObjectIdentifier?.Name;
            category = ctx?.SchemaIdentifier?.Name;
        }

        // The category is always written, defaulting to "Unknown". Type and column are skipped
        // when null, which also keeps null out of To_Literal.
        category ??= "Unknown";
        Out($"--{commentPrefix}");
        Out(StringResolver.GetString(-322596688));
        Out(To_Literal(category));
        if (type != null)
        {
            Out(StringResolver.GetString(-322596672));
            Out(To_Literal(type));
        }

        if (column != null)
        {
            Out(StringResolver.GetString(-322596845));
            Out(To_Literal(column));
        }

        Out(StringResolver.GetString(-322463873));
        // Ends the comment line so the next statement starts on its own line.
        NewLine();
    }

    /// <summary>
    /// Scripts a table with the flag off, so items that hold only table constraints are dropped,
    /// and false is passed on to PrintColumnDefinition.
    /// </summary>
    internal void PrintCreateTable(CreateTableStatement7 table)
    {
        PrintCreateTable(table, false);
    }

    /// <summary>
    /// Percentile nodes are caught before the base dispatcher sees them; every other expression
    /// falls through unchanged.
    /// </summary>
    internal override void PrintNode(SqlExpression expression)
    {
        if (expression is ApproxPercentileNode percentileFunction)
        {
            PrintApproxPercentile(percentileFunction);
            return;
        }

        base.PrintNode(expression);
    }

    /// <summary>
    /// The shared printer's type calls (a DECLARE's variable, a column, a CAST) reach the SQL Server
    /// writer below for a parsed type, so a table type keeps its column list.
    /// </summary>
    internal override void PrintDataType(DataTypeReference type)
    {
        if (type is DataTypeSpecifier specifier)
            PrintDataType(specifier);
        else
            base.PrintDataType(type);
    }

    /// <summary>
    /// Writes the type name, then any table body or XML argument, then an optional numeric suffix.
    /// The suffix is written after the switch for every type: FirstChild 10 and SecondChild 2 give
    /// "(10, 2)", and FirstChild alone gives "(10)".
    /// </summary>
    internal void PrintDataType(DataTypeSpecifier type)
    {
        Keyword(type.GetTypeName());
        switch (type.GetDataType())
        {
            case DataType.Table:
                if (type.Arguments.Any)
                {
                    PrintOpenParen();
                    BeginIndentedBlock();
                    // Each argument is written either as a column definition or, when it has no
                    // default value, as a table constraint. An argument with neither still gets a
                    // line ending. TrimPosition runs once after the last item, before the closing
                    // parenthesis.
                    foreach (ColumnDefinitionNode4 definition in type.Arguments)
                    {
                        if (definition.DefaultValue != null)
                            PrintColumnDefinition(definition.DefaultValue, true);
                        else if (definition.Options != null)
                            PrintTableConstraint((OptionedNode)definition.Options);

                        EndStatementLine();
                        NewLine();
                    }

                    TrimPosition();
                    PrintCloseParen();
                    DecreaseLevel();
                }

                break;
            // This case is taken only when Scale is set. The parser marks DOCUMENT with the
            // nullable flag and CONTENT with the collated flag; DOCUMENT is checked first.
            case DataType.Xml when type.Scale != null:
                PrintOpenParen();
                if (type.GetIsNullable())
                {
                    KeywordSpace("DOCUMENT");
                }
                else if (type.GetIsCollated())
                {
                    KeywordSpace("CONTENT");
                }

                WriteMultiPartName(type.Scale);
                PrintCloseParen();
                break;
        }

        if (type.FirstChild != null)
        {
            PrintOpenParen();
            WriteNumericValue(type.FirstChild);
            if (type.SecondChild != null)
            {
                Comma();
                WriteNumericValue(type.SecondChild);
            }

            PrintCloseParen();
        }
    }

    /// <summary>
    /// The filter and the lambda test the same conditions in the same order, so every item that
    /// passes prints something and no empty list entry appears. Because &amp;&amp; binds tighter
    /// than ||, the flag gates only the Options test. For example, with the flag false, an item
    /// holding only Options is filtered out.
    /// </summary>
    private void PrintCreateTable(CreateTableStatement7 table, bool isWorkTable)
    {
        KeywordSpace("CREATE");
        KeywordSpace("TABLE");
        WriteMultiPartNameWithSpace(table.TableName);
        PrintOpenParen();
        BeginIndentedBlock();
        if (table.TableItems.Any)
        {
            PrintCommaSeparatedList(
                table.TableItems.Where(x => x.DefaultValue != null || x.Name != null || x.Options != null && isWorkTable),
                definition =>
                {
                    // When an item has several parts set, the default value wins, then the name;
                    // the others are ignored.
                    if (definition.DefaultValue != null)
                        PrintColumnDefinition(definition.DefaultValue, isWorkTable);
                    else if (definition.Name != null)
                        PrintSimpleCreateIndex(definition.Name);
                    else if (definition.Options != null && isWorkTable)
                        PrintTableConstraint((OptionedNode)definition.Options);
                },
                false);
        }

        EndIndentedBlock();
        PrintCloseParen();
        // PrintOnFileGroupOption adds its own line break before ON when Upper is set, so a file
        // group is preceded by two line breaks. When Upper is null, only this line break is
        // written.
        if (table.Properties != null)
        {
            NewLine();
            PrintOnFileGroupOption(table.Properties);
        }

        if (table.Location != null)
        {
            NewLine();
            PrintLocationOption(table.Location);
        }
    }

    /// <summary>
    /// Writes the resolved keyword followed by the wrapped identifier.
    /// </summary>
    private void PrintLocationOption(WrappedNode4 location)
    {
        KeywordSpace(StringResolver.GetString(-322568420));
        PrintIdentifier(location.Inner);
    }

    /// <summary>
    /// Writes nothing at all when Upper is null.
    /// </summary>
    private void PrintOnFileGroupOption(RangePairNode option)
    {
        if (option.Upper != null)
        {
            NewLine();
            KeywordSpace("ON");
            PrintIdentifier(option.Upper);
        }
    }

    /// <summary>
    /// Only the Standard/Unique, Spatial, Columnstore and Xml kinds print anything after CREATE. In
    /// every printing branch, KeyLength is written as the name and FillFactor after ON.
    /// </summary>
    private void PrintCreateIndex(CreateIndexStatement4 index)
    {
        KeywordSpace("CREATE");
        switch (index.GetIndexKind())
        {
            case IndexType.Standard:
            case IndexType.Unique:
                // Standard and Unique share one path, and UNIQUE is added only for Unique. The
                // clustered flag picks between CLUSTERED and NONCLUSTERED, so one of them is
                // always written.
                if (index.GetIndexKind() == IndexType.Unique)
                    KeywordSpace("UNIQUE");

                KeywordSpace(index.GetClustered() ? "CLUSTERED" : "NONCLUSTERED");
                KeywordSpace("INDEX");
                WriteMultiPartNameWithSpace(index.KeyLength);
                KeywordSpace("ON");
                WriteMultiPartName(index.FillFactor);
                PrintCommaSeparatedList(index.KeyColumns, WriteAliasedExpression, true);
                // The optional tails follow a fixed order: INCLUDE, the Options body, WITH
                // options, ON WithClause, then ON Filter with OnClause in parentheses. Each group
                // opened with BeginIndentedBlock is closed with DecreaseLevel.
                if (index.IncludeColumns.Any)
                {
                    NewLine();
                    KeywordSpace("INCLUDE");
                    PrintCommaSeparatedList(index.IncludeColumns, PrintIdentifier, true);
                }

                if (index.Options != null)
                {
                    NewLine();
                    PrintCheckConstraintBody(index.Options);
                }

                if (index.Parameters.Any)
                {
                    BeginIndentedBlock();
                    KeywordSpace("WITH");
                    PrintCommaSeparatedList(index.Parameters, PrintIndexOption, true);
                    DecreaseLevel();
                }

                if (index.WithClause != null)
                {
                    BeginIndentedBlock();
                    KeywordSpace("ON");
                    PrintIdentifier(index.WithClause);
                    DecreaseLevel();
                }

                if (index.Filter != null)
                {
                    BeginIndentedBlock();
                    KeywordSpace("ON");
                    PrintIdentifierSpace(index.Filter);
                    PrintOpenParen();
                    PrintIdentifier(index.OnClause);
                    PrintCloseParen();
                    DecreaseLevel();
                }

                break;
            // No INCLUDE list or options are written for this kind; only IncludeClause appears, in
            // parentheses.
            case IndexType.Spatial:
                KeywordSpace("SPATIAL");
                WriteMultiPartNameWithSpace(index.KeyLength);
                KeywordSpace("ON");
                WriteMultiPartName(index.FillFactor);
                PrintOpenParen();
                PrintIdentifier(index.IncludeClause);
                PrintCloseParen();
                break;
            case IndexType.Columnstore:
                KeywordSpace("COLUMNSTORE");
                WriteMultiPartNameWithSpace(index.KeyLength);
                KeywordSpace("ON");
                WriteMultiPartName(index.FillFactor);
                break;
            case IndexType.Xml:
                // PRIMARY is chosen by GetUnique, not by the index kind.
                if (index.GetUnique())
                    KeywordSpace("PRIMARY");

                KeywordSpace("XML");
                WriteMultiPartNameWithSpace(index.KeyLength);
                KeywordSpace("ON");
                WriteMultiPartName(index.FillFactor);
                PrintOpenParen();
                PrintIdentifier(index.Partition);
                PrintCloseParen();
                if (index.Order != null)
                {
                    NewLine();
                    KeywordSpace("FOR");
                    WriteMultiPartName(index.Order);
                }

                if (index.Parameters.Any)
                {
                    NewLine();
                    KeywordSpace("WITH");
                    PrintCommaSeparatedList(index.Parameters, PrintIndexOption, true);
                }

                break;
            // These kinds, and those below, leave only CREATE in the output. Break and return end
            // the same way, since nothing follows the switch.
            case IndexType.NonClustered:
            case IndexType.NonClusteredColumnstore:
            case IndexType.NonClusteredHash:
            case IndexType.Unknown:
                break;
            case IndexType.Clustered:
            case IndexType.ClusteredColumnstore:
            default:
                return;
        }
    }

    /// <summary>
    /// There are two shapes. When GetDirectCall is true, ON is written even with no clauses, then
    /// AS and either SELECT or EXTERNAL depending on GetEncrypted, and the method returns early, so
    /// Arguments, OptionClauses and ProcedureName are never printed in that case.
    /// </summary>
    private void PrintCreateView(ExecuteStatement view)
    {
        KeywordSpace("CREATE");
        KeywordSpace("VIEW");
        WriteMultiPartName(view.Source);
        if (view.GetDirectCall())
        {
            BeginIndentedBlock();
            Keyword("ON");
            BeginIndentedBlock();
            if (view.Clauses.Any)
            {
                foreach (SizeSpecification clause in view.Clauses)
                {
                    PrintSizeSpecification(clause);
                    EndStatementLine();
                    NewLine();
                }

                TrimPosition();
            }

            EndIndentedBlock();
            KeywordSpace("AS");
            Keyword(view.GetEncrypted() ? "SELECT" : "EXTERNAL");
            return;
        }

        // Arguments are nested inside this check, so they are printed only when at least one
        // clause exists. The comma before them separates the last clause from the first argument.
        if (view.Clauses.Any)
        {
            BeginIndentedBlock();
            Keyword("ON");
            BeginIndentedBlock();
            foreach (SizeSpecification clause in view.Clauses)
            {
                PrintSizeSpecification(clause);
                EndStatementLine();
                NewLine();
            }

            TrimPosition();
            if (view.Arguments.Any)
            {
                Comma();
                NewLine();
                foreach (InPredicate2 argument in view.Arguments)
                {
                    KeywordSpace(StringResolver.GetString(-322595896));
                    PrintIdentifier(argument.Operand);
                    // The negation keyword comes after the operand name and before the indented
                    // value list.
                    if (argument.GetIsNegated())
                    {
                        Space();
                        Keyword(StringResolver.GetString(-322476199));
                    }

                    BeginIndentedBlock();
                    foreach (SizeSpecification value in argument.Values)
                    {
                        PrintSizeSpecification(value);
                        EndStatementLine();
                        NewLine();
                    }

                    TrimPosition();
                    EndIndentedBlock();
                }
            }

            EndIndentedBlock();
        }

        // Option clauses are written on a new line after two keywords, one size specification per
        // line.
        if (view.OptionClauses.Any)
        {
            NewLine();
            KeywordSpace(StringResolver.GetString(-322561972));
            KeywordSpace("ON");
            foreach (SizeSpecification option in view.OptionClauses)
            {
                PrintSizeSpecification(option);
                EndStatementLine();
                NewLine();
            }

            TrimPosition();
        }

        if (view.ProcedureName != null)
        {
            NewLine();
            KeywordSpace(StringResolver.GetString(-322479418));
            PrintIdentifier(view.ProcedureName);
        }
    }

    /// <summary>
    /// Writes a parenthesized list of keyword = value pairs, joined by a comma and a new line.
    /// FifthOption comes first when present, then FirstOption, which is always written. Second,
    /// Third and Fourth follow only when set. For example, with just First and Second set and a
    /// start unit, the output has two pairs and the unit after the second value.
    /// </summary>
    private void PrintSizeSpecification(SizeSpecification size)
    {
        PrintOpenParen();
        if (size.FifthOption != null)
        {
            Keyword(StringResolver.GetString(-322471092));
            Eq();
            PrintNode(size.FifthOption);
            Comma();
            NewLine();
        }

        Keyword(StringResolver.GetString(-322595848));
        Eq();
        PrintNode(size.FirstOption);
        if (size.SecondOption != null)
        {
            Comma();
            NewLine();
            Keyword(StringResolver.GetString(-322595861));
            Eq();
            PrintNode(size.SecondOption);
            var startUnit = size.GetStartUnit();
            if (startUnit.HasValue)
            {
                Space();
                PrintSizeUnit(startUnit.Value);
            }
        }

        if (size.ThirdOption != null)
        {
            Comma();
            NewLine();
            Keyword(StringResolver.GetString(-322596066));
            Eq();
            // When the max-size flag is set, a keyword replaces ThirdOption's value, which is then
            // not written at all.
            if (size.GetIsMaxSize())
            {
                Space();
                Keyword(StringResolver.GetString(-322596080));
            }
            else
            {
                PrintNode(size.ThirdOption);
                var maxSizeUnit = size.GetEndUnit();
                if (maxSizeUnit.HasValue)
                {
                    Space();
                    PrintSizeUnit(maxSizeUnit.Value);
                }
            }
        }

        if (size.FourthOption != null)
        {
            Comma();
            NewLine();
            Keyword(StringResolver.GetString(-322596096));
            Eq();
            PrintNode(size.FourthOption);
            // With the nullable flag set, the keyword is appended directly after the value with no
            // space. Otherwise the step unit, when GetStepUnit has a value, follows after a space.
            if (size.GetIsNullable())
            {
                Keyword(StringResolver.GetString(-322481550));
            }
            else
            {
                var stepUnit = size.GetStepUnit();
                if (stepUnit.HasValue)
                {
                    Space();
                    PrintSizeUnit(stepUnit.Value);
                }
            }
        }

        PrintCloseParen();
    }

    /// <summary>
    /// Only kB, MB, GB and TB map to keywords; any other value throws ArgumentOutOfRangeException.
    /// </summary>
    private void PrintSizeUnit(SizeUnit unit)
    {
        switch (unit)
        {
            case SizeUnit.kB:
                Keyword(StringResolver.GetString(-322596047));
                break;
            case SizeUnit.MB:
                Keyword(StringResolver.GetString(-322596058));
                break;
            case SizeUnit.GB:
                Keyword(StringResolver.GetString(-322596001));
                break;
            case SizeUnit.TB:
                Keyword(StringResolver.GetString(-322596012));
                break;
            default:
                throw new ArgumentOutOfRangeException(StringResolver.GetString(-322596019));
        }
    }

    /// <summary>
    /// The cast throws InvalidCastException for any other ColumnConstraintNode subtype. Each part
    /// is preceded by TrimWhiteSpace and then Space, so exactly one space separates it from what
    /// came before.
    /// </summary>
    internal override void PrintColumnConstraint(ColumnConstraintNode constraint)
    {
        var con = (ColumnConstraint3)constraint;
        if (con.Expression != null)
        {
            TrimWhiteSpace();
            Space();
            KeywordSpace("CONSTRAINT");
            WriteMultiPartName(con.Expression);
        }

        TrimWhiteSpace();
        Space();
        switch (con.GetConstraintType())
        {
            case ColumnConstraintType.PrimaryKey:
                KeywordSpace(StringResolver.GetString(-322476280));
                Keyword(con.GetKeyClusteredType() == KeyClusteredType.Clustered ? "CLUSTERED" : "NONCLUSTERED");
                break;
            case ColumnConstraintType.UniqueKey:
                KeywordSpace("UNIQUE");
                Keyword(con.GetKeyClusteredType() == KeyClusteredType.Clustered ? "CLUSTERED" : "NONCLUSTERED");
                break;
            case ColumnConstraintType.Nullability:
                // A true GetClustered yields NOT NULL; a false one yields just NULL.
                if (con.GetClustered())
                {
                    KeywordSpace("NOT");
                }

                Keyword("NULL");
                break;
            case ColumnConstraintType.ForeignKey:
                PrintForeignKeyConstraint(con.CheckExpression);
                break;
            case ColumnConstraintType.Check:
                PrintFilegroupOption(con.ConstraintName);
                break;
            case ColumnConstraintType.Default:
                PrintDefaultConstraint(con.Reference);
                break;
            default:
                // A constraint type missing from this switch stops scripting with an exception.
                throw new ArgumentOutOfRangeException();
        }

        // Index-related tails apply only to key constraints: the column list, WITH FILLFACTOR
        // using IndexName, WITH (options), ON FileGroup, then ON DefaultValue with
        // PartitionScheme. Both ON parts can appear together.
        if (con.GetConstraintType() is ColumnConstraintType.PrimaryKey or ColumnConstraintType.UniqueKey)
        {
            if (con.ColumnEntries.Any)
            {
                PrintCommaSeparatedList(con.ColumnEntries, WriteAliasedExpression, true);
            }

            if (con.IndexName != null)
            {
                TrimWhiteSpace();
                Space();
                KeywordSpace("WITH");
                Keyword("FILLFACTOR");
                Eq();
                PrintNode((SqlExpression)con.IndexName);
            }

            if (con.ConstraintColumns.Any)
            {
                TrimWhiteSpace();
                Space();
                KeywordSpace("WITH");
                PrintOpenParen();
                // Every option is followed by a comma separator, and TrimPosition runs once after
                // the loop, before the closing parenthesis.
                foreach (IndexDefinition option in con.ConstraintColumns)
                {
                    PrintIndexOption(option);
                    ListCommaSpace();
                }

                TrimPosition();
                PrintCloseParen();
            }

            if (con.FileGroup != null)
            {
                NewLine();
                KeywordSpace("ON");
                PrintIdentifier(con.FileGroup);
            }

            if (con.DefaultValue != null)
            {
                NewLine();
                KeywordSpace("ON");
                PrintIdentifierSpace(con.DefaultValue);
                PrintOpenParen();
                PrintIdentifier(con.PartitionScheme);
                PrintCloseParen();
            }
        }
    }

    /// <summary>
    /// Writes CREATE, a resolved keyword and the type name. When Parameters is null it stops there,
    /// otherwise it adds a resolved keyword and the data type. Nullability is then printed as a
    /// resolved keyword for true and NULL for false, and is omitted when it has no value.
    /// </summary>
    private void PrintCreateType(CreateTypeNode type)
    {
        KeywordSpace("CREATE");
        KeywordSpace(StringResolver.GetString(-322481855));
        PrintNode(type.Name);
        if (type.Parameters == null)
            return;

        Space();
        KeywordSpace(StringResolver.GetString(-322466470));
        PrintDataType(type.Parameters);
        var nullable = type.GetNullable();
        if (nullable.HasValue)
        {
            if (nullable.Value)
                KeywordSpaceBoth(StringResolver.GetString(-322479383));
            else
                KeywordSpaceBoth("NULL");
        }
    }

    /// <summary>
    /// Mirrors PrintColumnConstraint but uses SpaceOrNewLine around the name and the node's flag
    /// for CLUSTERED/NONCLUSTERED. FILLFACTOR is written as a numeric value rather than as a node.
    /// </summary>
    internal void PrintTableConstraint(OptionedNode constraint)
    {
        if (constraint.Expression != null)
        {
            SpaceOrNewLine();
            KeywordSpace("CONSTRAINT");
            WriteMultiPartName(constraint.Expression);
            TrimWhiteSpace();
            SpaceOrNewLine();
        }

        switch (constraint.GetConstraintType())
        {
            case TableConstraintType.PrimaryKey:
                KeywordSpace("PRIMARY");
                KeywordSpace("KEY");
                Keyword(constraint.GetFlag() ? "CLUSTERED" : "NONCLUSTERED");
                break;
            case TableConstraintType.UniqueKey:
                KeywordSpace("UNIQUE");
                Keyword(constraint.GetFlag() ? "CLUSTERED" : "NONCLUSTERED");
                break;
            case TableConstraintType.ForeignKey:
                PrintForeignKeyConstraint(constraint.SecondOption);
                break;
            case TableConstraintType.Check:
                PrintFilegroupOption(constraint.FirstOption);
                break;
            // Unlisted constraint types throw ArgumentOutOfRangeException.
            default:
                throw new ArgumentOutOfRangeException();
        }

        if (constraint.Columns.Any)
        {
            PrintCommaSeparatedList(constraint.Columns, WriteAliasedExpression, true);
        }

        if (constraint.ThirdOption != null)
        {
            TrimWhiteSpace();
            Space();
            KeywordSpace("WITH");
            Keyword("FILLFACTOR");
            Eq();
            WriteNumericValue(constraint.ThirdOption);
        }

        if (constraint.ClauseItems.Any)
        {
            TrimWhiteSpace();
            Space();
            KeywordSpace("WITH");
            PrintOpenParen();
            if (constraint.ClauseItems.Any)
            {
                foreach (IndexDefinition option in constraint.ClauseItems)
                {
                    PrintIndexOption(option);
                    ListCommaSpace();
                }

                TrimPosition();
            }

            PrintCloseParen();
        }

        // This line break adds to the one PrintOnFileGroupOption writes when Upper is set.
        if (constraint.FourthOption != null)
        {
            NewLine();
            PrintOnFileGroupOption(constraint.FourthOption);
        }
    }

    /// <summary>
    /// Prints an inline table index: INDEX and its name when named, then key columns for row-store
    /// kinds or include columns for the two columnstore kinds. ClusteredColumnstore,
    /// NonClusteredHash and unknown kinds print no column list, so at most the name part appears.
    /// </summary>
    private void PrintSimpleCreateIndex(TableIndexDefinition index)
    {
        if (index.IdentifierName != null)
        {
            KeywordSpace("INDEX");
            WriteMultiPartName(index.IdentifierName);
            Space();
        }

        switch (index.GetIndexType())
        {
            case IndexType.Clustered:
            case IndexType.NonClustered:
            case IndexType.Spatial:
            case IndexType.Standard:
            case IndexType.Unique:
                PrintCommaSeparatedList(index.KeyColumns, WriteAliasedExpression, true);
                break;
            case IndexType.Columnstore:
            case IndexType.NonClusteredColumnstore:
                PrintCommaSeparatedList(index.IncludeColumns, PrintIdentifier, true);
                break;
            case IndexType.ClusteredColumnstore:
            case IndexType.NonClusteredHash:
            default:
                return;
        }
    }

    /// <summary>
    /// Writes the function keyword, the operand in parentheses, WITHIN padded by spaces, and the
    /// ordering part in parentheses. A function type outside the two cases prints no keyword but
    /// still prints the rest.
    /// </summary>
    private void PrintApproxPercentile(ApproxPercentileNode percentileFunction)
    {
        switch (percentileFunction.GetPercentileFunctionType())
        {
            case ApproxPercentileFunctionType.ApproxPercentileCont:
                Keyword("APPROX_PERCENTILE_CONT");
                break;
            case ApproxPercentileFunctionType.ApproxPercentileDisc:
                Keyword("APPROX_PERCENTILE_DISC");
                break;
        }

        PrintOpenParen();
        PrintNode(percentileFunction.Operand);
        PrintCloseParen();
        KeywordSpaceBoth("WITHIN");
        PrintOpenParen();
        PrintTableVariableDeclaration(percentileFunction.Option, true);
        PrintCloseParen();
    }

    /// <summary>
    /// Each call uses a new printer, so the returned text holds exactly this one statement.
    /// </summary>
    internal static string ScriptStatement(Base.Ast.Statement a)
    {
        StringOutput p = new StringOutput();
        p.PrintStatement(a);
        return p.Builder.ToString();
    }

    /// <summary>
    /// Statements are cast to AstNode, so an IStatement that is not an AstNode throws
    /// InvalidCastException. The result is the printer's ToString rather than its Builder.
    /// </summary>
    public static string ScriptStatements(IEnumerable<IStatement> targetStatements)
    {
        StringOutput p = new StringOutput();
        p.Script(targetStatements.Cast<AstNode>());
        return p.ToString();
    }

    /// <summary>
    /// Wraps x between a resolved opening string and a closing apostrophe, replacing every
    /// apostrophe inside x with a resolved string. A null x throws NullReferenceException at
    /// Replace.
    /// </summary>
    internal static string To_Literal(string x)
        => StringResolver.GetString(-322562225) + x.Replace("'", StringResolver.GetString(-322518695)) + "'";
}
