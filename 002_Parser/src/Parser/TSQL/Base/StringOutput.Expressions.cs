/*
 * Writes SQL text for many tree node kinds into the shared Builder, mostly by mapping enum values
 * to fixed keywords and by walking child nodes in a fixed clause order. PrintNode is the central
 * dispatcher: it picks a writer by the node's runtime type, and most writers call back into it for
 * child expressions, so printing is a recursive descent over the tree. All writers append to the
 * same Builder and share the Level counter, which each indented section raises and lowers in
 * matched pairs. Lists are usually written by appending a separator after every item and then
 * calling TrimPosition once, alongside RememberPosition calls made by EndStatementLine,
 * TrimAndSpace and PrintRemembered.
 */
using System;
using System.Linq;
using System.Text;
using Parser.Base;
using Parser.Base.Interfaces.Ast;


namespace Parser.TSQL.Base
{
    public partial class StringOutput : BaseStringOutput
    {
        /// <summary>
        /// Maps the node's item type to the option name written for an ON/OFF session setting. Only
        /// the name is written here; the caller writes the surrounding keyword and the ON/OFF
        /// value.
        /// </summary>
        private void PrintSetOnOffStatement(SetOnOffOption node)
        {

            // Assigned in every case, so the compiler accepts its use after the switch; the
            // default case throws instead of leaving it unset.
            string output;
            switch (node.GetItemType())
            {
                case SetOnOffItemType.AnsiDefaults:
                    output = "ANSI_DEFAULTS";
                    break;
                case SetOnOffItemType.AnsiNullDefaultOff:
                    output = "ANSI_NULL_DFLT_OFF";
                    break;
                case SetOnOffItemType.AnsiNullDefaultOn:
                    output = "ANSI_NULL_DFLT_ON";
                    break;
                case SetOnOffItemType.AnsiNulls:
                    output = "ANSI_NULLS";
                    break;
                case SetOnOffItemType.AnsiPadding:
                    output = "ANSI_PADDING";
                    break;
                case SetOnOffItemType.AnsiWarnings:
                    output = "ANSI_WARNINGS";
                    break;
                case SetOnOffItemType.ArithAbort:
                    output = "ARITHABORT";
                    break;
                case SetOnOffItemType.ArithIgnore:
                    output = "ARITHIGNORE";
                    break;
                case SetOnOffItemType.ConcatNullYieldsNull:
                    output = "CONCAT_NULL_YIELDS_NULL";
                    break;
                case SetOnOffItemType.CursorCloseOnCommit:
                    output = "CURSOR_CLOSE_ON_COMMIT";
                    break;
                case SetOnOffItemType.FmtOnly:
                    output = "FMTONLY";
                    break;
                case SetOnOffItemType.ForcePlan:
                    output = "FORCEPLAN";
                    break;
                case SetOnOffItemType.ImplicitTransactions:
                    output = "IMPLICIT_TRANSACTIONS";
                    break;
                case SetOnOffItemType.NoCount:
                    output = "NOCOUNT";
                    break;
                case SetOnOffItemType.NoExec:
                    output = "NOEXEC";
                    break;
                case SetOnOffItemType.NumericRoundAbort:
                    output = "NUMERIC_ROUNDABORT";
                    break;
                case SetOnOffItemType.ParseOnly:
                    output = "PARSEONLY";
                    break;
                case SetOnOffItemType.QuotedIdentifier:
                    output = "QUOTED_IDENTIFIER";
                    break;
                case SetOnOffItemType.RemoteProcTransactions:
                    output = "REMOTE_PROC_TRANSACTIONS";
                    break;
                case SetOnOffItemType.ShowPlanAll:
                    output = "SHOWPLAN_ALL";
                    break;
                case SetOnOffItemType.ShowPlanText:
                    output = "SHOWPLAN_TEXT";
                    break;
                case SetOnOffItemType.ShowPlanXml:
                    output = "SHOWPLAN_XML";
                    break;
                case SetOnOffItemType.XactAbort:
                    output = "XACT_ABORT";
                    break;
                // An item type with no mapped name throws rather than writing partial text, with
                // "node.ItemType" as the parameter name in the exception.
                default:
                    throw new ArgumentOutOfRangeException("node.ItemType", node.GetItemType(), null);
            }
            Out(output);
        }

        /// <summary>
        /// Writes the operator token for an assignment, either plain "=" or one of the eight
        /// compound forms. PrintUpdateSetItem and PrintColumnExpression call it between the target
        /// name and the value.
        /// </summary>
        private void PrintAssignmentOperator(AssignmentOperatorType node)
        {
            switch (node)
            {
                case AssignmentOperatorType.Assignment:
                    Keyword("=");
                    break;
                case AssignmentOperatorType.AdditionAssignment:
                    Keyword("+=");
                    break;
                case AssignmentOperatorType.SubtractionAssignment:
                    Keyword("-=");
                    break;
                case AssignmentOperatorType.MultiplicationAssignment:
                    Keyword("*=");
                    break;
                case AssignmentOperatorType.DivisionAssignment:
                    Keyword("/=");
                    break;
                case AssignmentOperatorType.ModuloAssignment:
                    Keyword("%=");
                    break;
                case AssignmentOperatorType.AndAssignment:
                    Keyword("&=");
                    break;
                case AssignmentOperatorType.XorAssignment:
                    Keyword("^=");
                    break;
                case AssignmentOperatorType.OrAssignment:
                    Keyword("|=");
                    break;
                // Any enum value not listed, such as one cast from an out-of-range integer,
                // throws.
                default:
                    throw new ArgumentOutOfRangeException();
            }
        }

        /// <summary>
        /// Writes the USE keyword followed by the node's Action identifier (the database); no other part of
        /// the node is read.
        /// </summary>
        private void PrintSetCommand(TableActionStatement node)
        {
            KeywordSpace(StringResolver.GetString(-322478511));
            PrintIdentifier(node.Action);
        }

        /// <summary>
        /// Builds the clause in a fixed order: the keyword, an optional "principal =" prefix, an
        /// optional multi-part name from Options, an indented comma and newline list of Arguments,
        /// then a part chosen by GetExecuteAsWhat, then an optional Destination.
        /// </summary>
        private void PrintExecuteAsClause(ExecuteAsStatement node)
        {
            KeywordSpace("EXECUTE");
            if (node.Principal != null)
            {
                PrintIdentifier(node.Principal);
                Eq();
            }
            if (node.Options != null)
                WriteMultiPartName(node.Options);
            // The null-conditional check skips both a null list and an empty one, so no
            // indentation change or space is written when there are no arguments.
            if (node.Arguments?.Any == true)
            {
                // Level is raised only while the list is written, so the list's new lines start
                // one tab deeper, and DecreaseLevel restores it right after.
                IncreaseLevel();
                Space();
                PrintCommaNewLineSeparatedList(node.Arguments, PrintExecuteAsPrincipal, false);
                DecreaseLevel();
            }
            // The User, Login and Expression branches each write node.Arguments again with
            // PrintCommaSeparatedList, inside an indented block or parentheses. Caller writes only
            // the keyword, and Invalid writes nothing.
            switch (node.GetExecuteAsWhat())
            {
                case ExecuteAsWhat.Caller:
                    KeywordSpaceBefore("CALLER");
                    break;
                case ExecuteAsWhat.User:
                    BeginIndentedBlock();
                    KeywordSpace("user");
                    PrintCommaSeparatedList(node.Arguments, PrintExecuteAsPrincipal, false);
                    EndBlockTrimTab();
                    break;
                case ExecuteAsWhat.Login:
                    BeginIndentedBlock();
                    KeywordSpace("login");
                    PrintCommaSeparatedList(node.Arguments, PrintExecuteAsPrincipal, false);
                    EndBlockTrimTab();
                    break;
                case ExecuteAsWhat.Expression:
                    PrintOpenParen();
                    PrintCommaSeparatedList(node.Arguments, PrintExecuteAsPrincipal, false);
                    PrintCloseParen();
                    break;
                // Invalid is accepted and writes nothing; only values outside the enum reach the
                // default and throw.
                case ExecuteAsWhat.Invalid:
                    break;
                default:
                    throw new ArgumentOutOfRangeException();
            }
            // Destination goes last, after any principal or argument text, inside its own indented
            // block.
            if (node.Destination != null)
            {
                BeginIndentedBlock();
                KeywordSpace(StringResolver.GetString(-322481783));
                PrintIdentifier(node.Destination);
                EndBlockTrimTab();
            }
        }

        /// <summary>
        /// Writes a single list item for the execute-as clause. When Right is present the item
        /// reads "Right = Left", with Right first, and the flag adds a trailing OUTPUT.
        /// </summary>
        private void PrintExecuteAsPrincipal(FlaggedPairNode4 node)
        {
            if (node.Right != null)
            {
                PrintIdentifier(node.Right);
                Eq();

            }
            // Left is optional, so an item with only Right ends after the "=" sign.
            if (node.Left != null)
                PrintNode(node.Left);
            if (node.GetFirstFlag())
                KeywordSpaceBefore(StringResolver.GetString(-322479758));

        }

        /// <summary>
        /// Writes Target, a space and the data type from Source, then an optional "= Value", then
        /// up to three flag keywords. The flags are always written in this order, each preceded by
        /// a single space.
        /// </summary>
        private void PrintCursorOption(OptionFlagsNode node)
        {
            PrintIdentifier(node.Target);
            Space();
            PrintDataType(node.Source);
            if (node.Value != null)
            {
                Eq();
                PrintNode(node.Value);
            }
            // Each flag is checked on its own, so any mix of the three can appear. For example,
            // original and clustered set with ignored clear gives two keywords and no OUTPUT.
            if (node.GetIsOriginal())
            {
                Space();
                Keyword(StringResolver.GetString(-322481730));
            }
            if (node.GetIsIgnored())
            {
                Space();
                Keyword(StringResolver.GetString(-322479758));
            }
            if (node.GetIsClustered())
            {
                Space();
                Keyword(StringResolver.GetString(-322481744));
            }
        }


        /// <summary>
        /// Internal wrapper so code outside this partial class can call TrimToPosition. List loops
        /// in this file call it once after writing a separator after every item.
        /// </summary>
        internal void TrimPosition()
        {
            TrimToPosition();
        }

        /// <summary>
        /// Ends a list item: whitespace before the end is dropped, the position is remembered just
        /// before the separator, and then the list separator is written.
        /// </summary>
        internal void EndStatementLine()
        {
            TrimWhiteSpace();
            // Remembering the spot before the separator rather than after it means a later trim
            // back to this mark starts before the separator.
            RememberPosition();
            Out(StringResolver.GetString(-322508515));
        }

        /// <summary>
        /// Same trim-and-remember sequence as EndStatementLine, but it ends with a single space
        /// instead of the list separator.
        /// </summary>
        private void TrimAndSpace()
        {
            TrimWhiteSpace();
            RememberPosition();
            Space();
        }

        /// <summary>
        /// Writes the statement end and then moves to the next line. If the text already ends with
        /// a newline followed by a tab, only the indentation for the current Level is written, so
        /// no second line break is added.
        /// </summary>
        private void PrintStatementBreak()
        {
            EndStatementLine();
            if (EndsWithGoKeyword())
            {
                PrintIndentation();
                return;
            }
            NewLine();
        }

        private void PrintIndentation()
        {
            PrintIndentationTo(Builder);
        }

        /// <summary>
        /// Appends one tab per Level to the given builder. For example, Level 2 appends two tabs,
        /// and Level 0 or less appends nothing because the loop never runs.
        /// </summary>
        private void PrintIndentationTo(StringBuilder builder)
        {
            for (int i = 0; i < Level; i++)
            {
                builder.Append('\t');
            }
        }

        /// <summary>
        /// Reports true only when the last two characters of Builder are a newline and a tab.
        /// PrintStatementBreak uses this to decide whether a line break is still needed.
        /// </summary>
        private bool EndsWithGoKeyword()
        {
            return EndsWithText("\n\t");
        }

        /// <summary>
        /// Compares the tail with the end of Builder from the last character backward and stops at
        /// the first mismatch. For example, Builder "ab\n\t" and tail "\n\t" compare index 3 with
        /// '\t' and index 2 with '\n', giving true. An empty tail gives true.
        /// </summary>
        private bool EndsWithText(string tail)
        {
            // Guards the index arithmetic below: without it, a Builder shorter than the tail would
            // give a negative index.
            if (Builder.Length < tail.Length)
                return false;
            for (int i = tail.Length - 1; i >= 0; i--)
            {
                if (Builder[Builder.Length - tail.Length + i] != tail[i])
                    return false;
            }
            return true;
        }

        /// <summary>
        /// Remembers the position before writing the text, so a later trim back to that mark starts
        /// just before this text.
        /// </summary>
        private void PrintRemembered(string position)
        {
            RememberPosition();
            Out(position);
        }

        /// <summary>
        /// Writes the pass-through statement's keyword, followed by the spacing KeywordSpace adds.
        /// </summary>
        private void PrintNullKeyword()
        {
            KeywordSpace(StringResolver.GetString(-322481757));
        }

        /// <summary>
        /// Writes the clauses in a fixed order: optional common tables, the UPDATE keyword, an
        /// optional TOP part, then either a rowset function from Top or the name in Filter. These
        /// are followed by optional Output options, SET with an indented list of Hints, and then
        /// OrderBy, Return, Values, QueryOption and Assignments, each on its own line when present.
        /// </summary>
        private void PrintCreateFunction(UpdateStatement2 node)
        {
            if (node.Sources != null)
            {
                PrintWithCommonTables(node.Sources);
            }
            KeywordSpace(StringResolver.GetString(-322447140));
            if (node.With != null)
            {
                PrintOpenXmlWith(node.With);
                NewLine();
            }
            // Top and Filter are alternatives: when Top is set, Filter is never written, even if
            // it is non-null.
            if (node.Top != null)
            {
                PrintRowsetFunction(node.Top);
            }
            else
            {
                WriteMultiPartName(node.Filter);
            }
            Space();
            if (node.Output != null)
            {
                PrintWithOptions(node.Output);
                Space();
            }
            KeywordSpace(StringResolver.GetString(-322478693));
            // Level is raised for the Hints list only, so each hint line is one tab deeper. It is
            // lowered before the trailing clauses, which start at the outer level.
            IncreaseLevel();
            NewLine();
            // Every Hints item goes through PrintUpdateSetItem, which writes a name followed by
            // either a select core or an assignment.
            PrintCommaSeparatedList(node.Hints, PrintUpdateSetItem, false);
            DecreaseLevel();
            if (node.OrderBy != null)
            {
                NewLine();
                PrintColumnCollection(node.OrderBy);
            }
            if (node.Return != null)
            {
                NewLine();
                PrintValuesClause(node.Return);
            }
            if (node.Values != null)
            {
                NewLine();
                PrintCheckConstraintBody(node.Values);
            }
            if (node.QueryOption != null)
            {
                NewLine();
                WriteOptionClause(node.QueryOption);
            }
            if (node.Assignments != null)
            {
                NewLine();
                PrintForClause(node.Assignments);
            }
        }

        /// <summary>
        /// Picks the writer by the rowset function type, and each writer reads a different
        /// property: DataType for OPENROWSET, Argument for OPENQUERY and Mode for OPENDATASOURCE.
        /// </summary>
        private void PrintRowsetFunction(RowsetFunctionNode provider)
        {
            switch (provider.GetRowsetFunctionType())
            {
                case RowsetFunctionLimitedType.OpenRowset:
                    PrintOpenRowset(provider.DataType);
                    break;
                case RowsetFunctionLimitedType.OpenQuery:
                    PrintOpenQuery(provider.Argument);
                    break;
                case RowsetFunctionLimitedType.OpenDataSource:
                    PrintOpenDataSource(provider.Mode);
                    break;
                default:
                    throw new ArgumentOutOfRangeException();
            }
        }

        /// <summary>
        /// Writes OPENDATASOURCE with Left and Right as the two parenthesized arguments. A literal
        /// token and the multi-part name held in Operator follow the closing parenthesis.
        /// </summary>
        private void PrintOpenDataSource(ComparisonNode node)
        {
            Keyword("OPENDATASOURCE");
            PrintOpenParen();
            WriteIdentifierValue(node.Left);
            CommaSpace();
            WriteIdentifierValue(node.Right);
            PrintCloseParen();
            PrintLiteralToken();
            WriteMultiPartName(node.Operator);
        }

        /// <summary>
        /// Writes OPENQUERY with the multi-part name from Source as the first argument and the
        /// value from Destination as the second.
        /// </summary>
        private void PrintOpenQuery(PairedClauseNode node)
        {
            Keyword("OPENQUERY");
            PrintOpenParen();
            WriteMultiPartName(node.Source);
            CommaSpace();
            WriteIdentifierValue(node.Destination);
            PrintCloseParen();
        }

        /// <summary>
        /// Writes SecondPart and ThirdPart separated by a comma. Only when FourthPart is present
        /// are FourthPart and then FirstPart added, each after "; ". FirstPart is therefore never
        /// written without FourthPart, and the order of the parts is second, third, fourth, first.
        /// </summary>
        private void PrintOpenRowset(ScriptBlockNode node)
        {
            Keyword("OPENROWSET");
            PrintOpenParen();
            WriteIdentifierValue(node.SecondPart);
            CommaSpace();
            WriteIdentifierValue(node.ThirdPart);
            if (node.FourthPart != null)
            {
                Out("; ");
                WriteIdentifierValue(node.FourthPart);
                Out("; ");
                WriteIdentifierValue(node.FirstPart);
            }
            PrintCloseParen();
        }

        /// <summary>
        /// Writes the target name from Value, then either a select core from Target or an
        /// assignment operator followed by Expression, depending on the item type.
        /// </summary>
        private void PrintUpdateSetItem(UpdateSetItemNode node)
        {
            WriteMultiPartName(node.Value);
            switch (node.GetUpdateSetItemType())
            {
                case UpdateSetItemType.MethodCall:
                    WriteSelectCore(node.Target);
                    break;
                case UpdateSetItemType.Operator:
                    PrintAssignmentOperator(node.GetAssignmentOperatorType());
                    PrintNode(node.Expression);
                    break;
                default:
                    throw new ArgumentOutOfRangeException();
            }
        }

        /// <summary>
        /// Writes "TOP (" Condition ")" followed by the optional PERCENT and WITH TIES keywords. A trailing space is always added, so callers can write the next token
        /// directly.
        /// </summary>
        private void PrintOpenXmlWith(ToggleOptionNode node)
        {
            KeywordSpace(StringResolver.GetString(-322481704));
            PrintOpenParen();
            PrintNode(node.Condition);
            PrintCloseParen();
            if (node.GetEnabled())
            {
                Space();
                Keyword(StringResolver.GetString(-322467462));
            }
            // When both flags are set, both keywords appear, with PERCENT first.
            if (node.GetForced())
            {
                Space();
                KeywordSpace(StringResolver.GetString(-322467341));
                Keyword(StringResolver.GetString(-322481714));
            }
            Space();
        }

        /// <summary>
        /// Writes the filter clause keyword, raises Level and starts a new line. It then writes either
        /// the Extra branch or Expression, never both, and restores Level.
        /// </summary>
        internal void PrintCheckConstraintBody(WhereClause2 node)
        {
            KeywordSpace(StringResolver.GetString(-322481723));
            // Raised directly and lowered through DecreaseLevel, so the pair stays balanced.
            // DecreaseLevel's zero check cannot fire here unless Level was already negative on
            // entry.
            Level++;
            NewLine();
            // A non-null Extra takes precedence: it is written as a keyword, an optional GLOBAL
            // when GetIsExpression is true, and the Extra identifier, and Expression is then
            // ignored.
            if (node.Extra != null)
            {
                KeywordSpace(StringResolver.GetString(-322481671));
                if (node.GetIsExpression())
                {
                    KeywordSpace(StringResolver.GetString(-322476362));
                }
                PrintIdentifier(node.Extra);
            }
            else
            {
                PrintNode(node.Expression);
            }
            DecreaseLevel();
        }

        /// <summary>
        /// Writes an optional WITH part and the query specification. Each set operation then goes
        /// on its own line as COMPUTE, its statements as a comma list and, when trailers exist, a
        /// BY keyword with a trailer list. Query options come last.
        /// </summary>
        private void PrintMergeOutput(SelectStatement node)
        {
            if (node.WithClause != null)
            {
                PrintWithCommonTables(node.WithClause);
            }
            WriteQuerySpecification(node.SelectClause);
            if (node.SetOperations.Any)
            {
                NewLine();
                foreach (var operation in node.SetOperations)
                {
                    KeywordSpace(StringResolver.GetString(-322481690));
                    if (operation.Statements.Any)
                    {
                        // A comma separator follows every statement, including the last.
                        // TrimPosition is called once after the loop instead of checking for the
                        // final item inside it.
                        foreach (var statement in operation.Statements)
                        {
                            WriteSelectCore(statement);
                            ListCommaSpace();
                        }
                        TrimPosition();
                    }
                    // The BY part appears only when the operation has trailers, so an
                    // operation with only statements ends right after its list.
                    if (operation.Trailers.Any)
                    {
                        Space();
                        KeywordSpace(StringResolver.GetString(-322481896));
                        foreach (var trailer in operation.Trailers)
                        {
                            PrintNode(trailer);
                            ListCommaSpace();
                        }
                        TrimPosition();
                    }
                    NewLine();
                }
            }
            if (node.QueryOption != null)
            {
                NewLine();
                WriteOptionClause(node.QueryOption);
            }
        }

        /// <summary>
        /// Writes FOR followed by one of three forms chosen by the clause type. BROWSE has no
        /// arguments, XML takes a mode and a list of directives, and JSON takes a mode and a list
        /// of directive nodes.
        /// </summary>
        private void PrintForClause(ForClauseNode node)
        {
            KeywordSpace("FOR");
            // Declared outside the switch so the ELEMENTS case can use it; it is read only in that
            // case.
            ForClauseElementsModifierType elementWithBehavior;
            switch (node.GetForClauseType())
            {
                case ForClauseType.Browse:
                    Keyword("BROWSE");
                    break;
                case ForClauseType.Xml:
                    KeywordSpace("XML");
                    switch (node.GetForClauseXml())
                    {
                        case ForClauseXmlType.Auto:
                            Keyword("AUTO");
                            break;
                        case ForClauseXmlType.Path:
                            Keyword("PATH");
                            // Source holds the optional row element name for PATH and RAW, and the
                            // same Source field serves both modes.
                            if (node.Source != null)
                            {
                                Space();
                                PrintOpenParen();
                                WriteIdentifierValue(node.Source);
                                PrintCloseParen();
                            }
                            break;
                        case ForClauseXmlType.Explicit:
                            Keyword("EXPLICIT");
                            break;
                        case ForClauseXmlType.Raw:
                            Keyword("RAW");
                            if (node.Source != null)
                            {
                                Space();
                                PrintOpenParen();
                                WriteIdentifierValue(node.Source);
                                PrintCloseParen();
                            }
                            break;
                        default:
                            throw new ArgumentOutOfRangeException();
                    }
                    // Each directive is preceded by a comma and space, so they follow the mode as
                    // a list. For example, PATH with directives Type then Root gives PATH, a comma
                    // and TYPE, then a comma and ROOT. With an empty directive list, the text ends
                    // at the mode.
                    foreach (var directive in node.XmlDirectives)
                    {
                        CommaSpace();
                        switch (directive)
                        {
                            case ForXmlDirective.Base64:
                                Keyword("BINARY BASE64");
                                break;
                            case ForXmlDirective.Type:
                                Keyword("TYPE");
                                break;
                            case ForXmlDirective.Root:
                                Keyword("ROOT");
                                // The ROOT name comes from Filter and the XMLSCHEMA target from
                                // Condition, so each optional argument has its own field.
                                if (node.Filter != null)
                                {
                                    PrintOpenParen();
                                    WriteIdentifierValue(node.Filter);
                                    PrintCloseParen();
                                }
                                break;
                            case ForXmlDirective.XmlData:
                                Keyword("XMLDATA");
                                break;
                            case ForXmlDirective.XmlSchema:
                                Keyword("XMLSCHEMA");
                                if (node.Condition != null)
                                {
                                    PrintOpenParen();
                                    WriteIdentifierValue(node.Condition);
                                    PrintCloseParen();
                                }
                                break;
                            case ForXmlDirective.Elements:
                                Keyword("ELEMENTS");
                                // XSINIL and ABSENT are the only modifiers written; any other
                                // modifier value leaves ELEMENTS on its own without throwing.
                                elementWithBehavior = node.GetForClauseElements();
                                if (elementWithBehavior == ForClauseElementsModifierType.XsInil)
                                {
                                    Space();
                                    Keyword("XSINIL");
                                }
                                else if (elementWithBehavior == ForClauseElementsModifierType.Absent)
                                {
                                    Space();
                                    Keyword("ABSENT");
                                }
                                break;
                            default:
                                throw new ArgumentOutOfRangeException();
                        }
                    }
                    break;
                case ForClauseType.Json:
                    KeywordSpace("JSON");
                    switch (node.GetForClauseJson())
                    {
                        case ForClauseJsonType.Auto:
                            Keyword("AUTO");
                            break;
                        case ForClauseJsonType.Path:
                            Keyword("PATH");
                            if (node.Source != null)
                            {
                                Space();
                                PrintOpenParen();
                                WriteIdentifierValue(node.Source);
                                PrintCloseParen();
                            }
                            break;
                        default:
                            throw new ArgumentOutOfRangeException();
                    }
                    // The comma before the JSON directives is written only when Items is
                    // non-empty. The directives themselves are written by PrintJsonDirective as a
                    // comma-separated list.
                    if (node.Items.Count != 0)
                    {
                        CommaSpace();
                        PrintCommaSeparatedList(node.Items, PrintJsonDirective, false);
                    }
                    break;
                default:
                    throw new ArgumentOutOfRangeException();
            }
        }

        /// <summary>
        /// Writes one FOR JSON directive. Only ROOT takes an argument, and that argument is written
        /// in parentheses only when DirectiveValue is set.
        /// </summary>
        private void PrintJsonDirective(JsonDirectiveNode node)
        {
            switch (node.GetDirectiveType())
            {
                case JsonDirectiveType.Root:
                    Keyword("ROOT");
                    if (node.DirectiveValue != null)
                    {
                        PrintOpenParen();
                        WriteIdentifierValue(node.DirectiveValue);
                        PrintCloseParen();
                    }
                    break;
                case JsonDirectiveType.IncludeNullValues:
                    Keyword("INCLUDE_NULL_VALUES");
                    break;
                case JsonDirectiveType.WithoutArrayWrapper:
                    Keyword("WITHOUT_ARRAY_WRAPPER");
                    break;
                default:
                    throw new ArgumentOutOfRangeException();
            }
        }

        /// <summary>
        /// Writes the WITH keyword, raises Level, then writes an optional Head part and the Items
        /// list, and finally restores Level and ends the line. When both Head and Items are
        /// present, a comma and a new line separate them.
        /// </summary>
        private void PrintWithCommonTables(ListNode node)
        {
            KeywordSpace(StringResolver.GetString(-322467341));
            IncreaseLevel();
            NewLine();
            if (node.Head != null)
            {
                KeywordSpace(StringResolver.GetString(-322481949));
                PrintOpenParen();
                BeginIndentedBlock();
                // Each Head column is followed by PrintStatementBreak, which writes a list separator
                // and a line end after every column, and TrimPosition is called once after the
                // last one.
                if (node.Head.Columns.Any)
                {
                    foreach (var column in node.Head.Columns)
                    {
                        PrintCommonTableColumns(column);
                        PrintStatementBreak();
                    }
                    TrimPosition();
                }
                EndIndentedBlock();
                PrintCloseParen();
            }
            if (node.Items.Any)
            {
                if (node.Head != null)
                {
                    Comma();
                    NewLine();
                }
                // Each item is written as its Key, an optional parenthesized column list from
                // Extras, then AS, a new line and the parenthesized query from Value, ended by
                // EndStatementLine.
                foreach (var commonTable in node.Items)
                {
                    PrintIdentifier(commonTable.Key);
                    // The null-conditional check means a null Extras and an empty one both skip
                    // the parentheses.
                    if (commonTable.Extras?.Any == true)
                    {
                        Space();
                        PrintOpenParen();
                        foreach (var columnName in commonTable.Extras)
                        {
                            PrintIdentifier(columnName);
                            ListCommaSpace();
                        }
                        TrimPosition();
                        PrintCloseParen();
                    }
                    Space();
                    KeywordSpace("AS");
                    NewLine();
                    PrintOpenParen();
                    WriteQuerySpecification(commonTable.Value);
                    PrintCloseParen();
                    EndStatementLine();
                    NewLine();
                }
                // Called once after all items, after the last EndStatementLine has remembered the
                // position just before its separator.
                TrimPosition();
            }
            DecreaseLevel();
            NewLine();
        }

        /// <summary>
        /// A negated node writes the default keyword and Left only, and Right is ignored. Otherwise the output is
        /// "Left AS Right".
        /// </summary>
        private void PrintCommonTableColumns(FlaggedPairNode3 node)
        {
            if (node.IsNegated())
            {
                KeywordSpace(StringResolver.GetString(-322476199));
                WriteIdentifierValue(node.Left);
                return;
            }
            WriteIdentifierValue(node.Left);
            KeywordSpaceBoth("AS");
            PrintIdentifier(node.Right);
        }

        internal void PrintOpenParen()
        {
            Out("(");
        }

        internal void PrintCloseParen()
        {
            Out(")");
        }

        /// <summary>
        /// Removes every comma at the very end of Builder. For example, "a,," becomes "a", while
        /// "a, " is left unchanged because its last character is a space. An empty builder is left
        /// alone.
        /// </summary>
        private void TrimTrailingCommas()
        {
            while (Builder.Length > 0 && Builder[Builder.Length - 1] == ',')
            {
                Builder.Length--;
            }
        }

        private void TrimTrailingSemicolons()
        {
            while (Builder.Length > 0 && Builder[Builder.Length - 1] == ';')
            {
                Builder.Length--;
            }
        }

        /// <summary>
        /// Chooses the separator from the last written character: after a comma a new line is
        /// started, and after anything else, including an empty builder, a single space is written.
        /// </summary>
        internal void SpaceOrNewLine()
        {
            if (Builder.Length > 0 && Builder[Builder.Length - 1] == ',')
            {
                NewLine();
            }
            else
            {
                Space();
            }
        }

        /// <summary>
        /// Writes the ordering keyword followed by the items as a comma-separated list, with the
        /// descending keyword appended when the node's flag is set.
        /// </summary>
        private void PrintSetOfColumns(FlaggedListNode node)
        {
            KeywordSpace(StringResolver.GetString(-322482161));
            PrintCommaSeparatedList(node.Items, PrintNode, false);
            if (node.GetFlag())
            {
                Space();
                Keyword(StringResolver.GetString(-322466815));
            }
        }

        /// <summary>
        /// When writeOrderPhrase is false, the ordering keyword starts on a new line and the items
        /// are indented one level deeper, and Level is lowered again at the end. When it is true,
        /// Level is not changed, so the caller's indentation is used.
        /// </summary>
        internal void PrintTableVariableDeclaration(SetClauseNode2 node, bool writeOrderPhrase)
        {
            if (!writeOrderPhrase)
                NewLine();

            KeywordSpace(StringResolver.GetString(-322482161));
            if (!writeOrderPhrase)
            {
                Level++;
                NewLine();
            }
            // Each assignment's Clause is written with an optional descending keyword after it, followed by a
            // comma separator. The one TrimPosition after the loop comes before any OFFSET text.
            foreach (var orderByClause in node.Assignments)
            {
                PrintNode(orderByClause.Clause);
                if (orderByClause.GetEnabled())
                {
                    Space();
                    Keyword(StringResolver.GetString(-322466815));
                }
                ListCommaSpace();
            }
            TrimPosition();
            // OFFSET is written only when From is set. It uses From.Left for the row count, and
            // FETCH NEXT with From.Right is added only when Right is present, so FETCH never
            // appears without OFFSET.
            if (node.From != null)
            {
                NewLine();
                KeywordSpace("OFFSET");
                PrintNode(node.From.Left);
                Out(StringResolver.GetString(-322482125));
                if (node.From.Right != null)
                {
                    NewLine();
                    KeywordSpace("FETCH NEXT");
                    PrintNode(node.From.Right);
                    Out(StringResolver.GetString(-322482092));
                }
            }

            // Lowers Level only in the case that raised it above, keeping Level the same on entry
            // and exit.
            if (!writeOrderPhrase)
                DecreaseLevel();
        }

        private void IncreaseLevel()
        {
            Level++;
        }

        /// <summary>
        /// Throws when Level is already zero or below, so an unmatched decrease fails at once
        /// instead of producing a negative indentation count.
        /// </summary>
        internal void DecreaseLevel()
        {
            if (Level <= 0)
                throw new Exception("reduced level below zero");
            Level--;
        }

        /// <summary>
        /// Sets Level directly with no range check, unlike DecreaseLevel.
        /// </summary>
        private void SetLevel(int val)
        {
            Level = val;
        }

        /// <summary>
        /// Casts to SqlExpression, so an expression of any other class throws InvalidCastException.
        /// A null reference casts to null and reaches the null case, which writes "?".
        /// </summary>
        public override void PrintExpression(IExpression expression)
        {
            PrintNode((SqlExpression)expression);
        }

        /// <summary>
        /// Chooses one writer per node by runtime type. Cases are tested from top to bottom, so a
        /// node that matches more than one type goes to the first matching case. Writers called
        /// from here usually call PrintNode again for their children, which makes printing
        /// recursive.
        /// </summary>
        internal virtual void PrintNode(SqlExpression node)
        {
            switch (node)
            {
                case QueryExpression2 queryExpression:
                    WriteFromClause(queryExpression);
                    break;
                case DelegatingExpression delegatingExpression:
                    PrintParenthesizedExpression(delegatingExpression);
                    break;
                case GenericNode genericNode:
                    PrintRawText(genericNode);
                    break;
                case EmptyTypedNode emptyTypedNode:
                    WriteDefaultValue(emptyTypedNode);
                    break;
                case BinaryPredicateNode binaryPredicateNode:
                    WriteLikePredicate(binaryPredicateNode);
                    break;
                case TernaryExpression ternaryExpression:
                    WriteBetweenPredicate(ternaryExpression);
                    break;
                case NegatableConditionNode negatableConditionNode:
                    WriteFullTextClause(negatableConditionNode);
                    break;
                case NotExpression2 notExpression:
                    WriteSpecialCastClause(notExpression);
                    break;
                case SimpleNode simpleNode:
                    WriteNullValue(simpleNode);
                    break;
                case QueryOptionsNode queryOptionsNode:
                    WriteSelectCore(queryOptionsNode);
                    break;
                case QuantifiedComparison quantifiedComparison:
                    WriteQuantifiedComparison(quantifiedComparison);
                    break;
                case BinaryExpression2 binaryExpression:
                    WriteBinaryExpression(binaryExpression);
                    break;
                case WrapperNode10 wrapperNode:
                    WriteCollateClause(wrapperNode);
                    break;
                case UnaryExpression3 unaryExpression:
                    WriteUnaryOperator(unaryExpression);
                    break;
                case NamedLiteral namedLiteral:
                    WriteRawValue(namedLiteral);
                    break;
                case CaseExpression2 caseExpression:
                    WriteCaseExpression(caseExpression);
                    break;
                case ClauseListNode4 simpleCaseExpression:
                    WriteSimpleCaseExpression(simpleCaseExpression);
                    break;
                case QuotedStringLiteral quotedStringLiteral:
                    WriteIdentifierValue(quotedStringLiteral);
                    break;
                case NumericLiteral numericLiteral:
                    WriteNumericValue(numericLiteral);
                    break;
                case NamedNode3 namedNode:
                    WriteLiteralValue(namedNode);
                    break;
                case FullyQualifiedNameNode fullyQualifiedName:
                    WriteMultiPartName(fullyQualifiedName);
                    break;
                case RealLiteral2 realLiteral:
                    WriteBinaryLiteral(realLiteral);
                    break;
                case SimpleName simpleName:
                    PrintIdentifier(simpleName);
                    break;
                case OdbcExpressionNode odbcExpression:
                    PrintOdbcLiteral(odbcExpression);
                    break;
                case ChildFiveNode childFiveNode:
                    WriteConvertClause(childFiveNode);
                    break;
                case TypedPairNode typedPairNode:
                    WriteAlterTableClause(typedPairNode);
                    break;
                case PredicateExpression predicateExpression:
                    WriteCreateIndexClause(predicateExpression);
                    break;
                case IndexDefinition2 indexDefinition:
                    PrintCreateClause(indexDefinition);
                    break;
                case SingleChildNode4 singleChildNode:
                    WriteCreateTriggerClause(singleChildNode);
                    break;
                case WrappedNode2 wrappedNode:
                    WriteExistsClause(wrappedNode);
                    break;
                case ComparisonNode2 comparisonNode:
                    WriteCreateProcedureClause(comparisonNode);
                    break;
                case TableOptionsNode3 tableOptionsNode:
                    PrintAlterClause(tableOptionsNode);
                    break;
                case IdentityFunction2 identityFunction:
                    WriteCreateSequenceClause(identityFunction);
                    break;
                case ParenthesizedNode5 parenthesizedNode:
                    WriteSetClause(parenthesizedNode);
                    break;
                case ChildQuadNode childQuadNode:
                    WriteCreateTableClause(childQuadNode);
                    break;
                case ColumnDefinitionNode5 columnDefinition:
                    WriteCreateViewClause(columnDefinition);
                    break;
                case ScopedBlock scopedBlock:
                    WriteCreateFunctionClause(scopedBlock);
                    break;
                case WrappedNode5 wrappedSchemaNode:
                    WriteCreateSchemaClause(wrappedSchemaNode);
                    break;
                case BinaryOperatorNode binaryOperatorNode:
                    WriteCreateRoleClause(binaryOperatorNode);
                    break;
                case BinaryTypedNode binaryTypedNode:
                    WriteCreateUserClause(binaryTypedNode);
                    break;
                case ParenthesizedNode2 identityNode:
                    WriteIdentityClause(identityNode);
                    break;
                case PercentileFunction percentileFunction:
                    WritePercentileFunction(percentileFunction);
                    break;
                case HeadBodyNode headBodyNode:
                    WriteCreateStatisticsClause(headBodyNode);
                    break;
                case TryConvertFunction tryConvertFunction:
                    WriteCreateSequenceOptionClause(tryConvertFunction);
                    break;
                case HeadMiddleTailNode headMiddleTailNode:
                    WriteCreateTypeClause(headMiddleTailNode);
                    break;
                case BinaryConditionNode binaryConditionNode:
                    WriteCreateSynonymClause(binaryConditionNode);
                    break;
                case TrimExpressionNode trimExpression:
                    WriteTrimFunction(trimExpression);
                    break;
                case JoinClause joinClause:
                    WriteAlterSchemaClause(joinClause);
                    break;
                case ClauseListNode clauseListNode:
                    PrintCompoundList(clauseListNode);
                    break;
                // These three node types share PrintKeywordWithValue and differ only in the
                // keyword string passed in.
                case AliasedNode aliasedNode:
                    PrintKeywordWithValue(StringResolver.GetString(-322566820), aliasedNode);
                    break;
                case AstLeafNode astLeafNode:
                    PrintKeywordWithValue(StringResolver.GetString(-322440200), astLeafNode);
                    break;
                case PlaceholderNode7 placeholderNode:
                    PrintKeywordWithValue(StringResolver.GetString(-322567306), placeholderNode);
                    break;
                case WrappedOperandNode wrappedOperandNode:
                    WriteCreateCursorClause(wrappedOperandNode);
                    break;
                case ExtendedStatement extendedStatement:
                    PrintTypedParameter(extendedStatement);
                    break;
                case WrappedExpressionNode wrappedExpression:
                    PrintAliasedExpression(wrappedExpression);
                    break;
                case QueryExpressionNode queryExpressionNode:
                    WriteQuerySpecification(queryExpressionNode);
                    break;
                case ExpressionPairNode expressionPair:
                    PrintDataTypeExtension(expressionPair);
                    break;
                // A missing child is written as "?", so printing continues without throwing.
                case null:
                    Keyword("?");
                    break;
                // A non-null node of an unlisted type throws instead of being skipped, so new node
                // types must be added to this switch before they can be printed.
                default:
                    throw new Exception(StringResolver.GetString(-322481273));
            }
        }

        private void PrintDataTypeExtension(ExpressionPairNode node)
        {
            KeywordSpaceBoth(StringResolver.GetString(-322481236));
            WriteMultiPartName(node.First);
        }

        /// <summary>
        /// Writes only the Inner9 identifier; nothing else is read from the node.
        /// </summary>
        private void PrintAliasedExpression(WrappedExpressionNode node)
        {
            PrintIdentifier(node.Inner9);
        }

        /// <summary>
        /// Writes Left directly followed by parentheses, which hold an optional keyword when
        /// GetIsAll is true and an optional Right. An optional Modifier follows after a space. With
        /// neither the flag nor Right set, the output is Left followed by "()".
        /// </summary>
        private void PrintTypedParameter(ExtendedStatement node)
        {
            PrintIdentifier(node.Left);
            PrintOpenParen();
            if (node.GetIsAll())
            {
                KeywordSpace(StringResolver.GetString(-322481191));
            }
            if (node.Right != null)
            {
                PrintNode(node.Right);
            }
            PrintCloseParen();
            if (node.Modifier != null)
            {
                Space();
                WriteFunctionOptions(node.Modifier);
            }
        }

        /// <summary>
        /// Writes the keyword followed by an empty pair of parentheses, then the Body options after
        /// a space when Body is present.
        /// </summary>
        private void PrintKeywordWithValue(string keyword, SingleBodyStatement node)
        {
            Keyword(keyword);
            PrintOpenParen();
            PrintCloseParen();
            if (node.Body != null)
            {
                Space();
                WriteFunctionOptions(node.Body);
            }
        }

        /// <summary>
        /// Writes Header, then each entry preceded by a literal token. An empty Entries list leaves
        /// the Header on its own.
        /// </summary>
        private void PrintCompoundList(ClauseListNode node)
        {
            PrintNode(node.Header);
            foreach (var entry in node.Entries)
            {
                PrintLiteralToken();
                PrintNode(entry);
            }
        }

        /// <summary>
        /// Writes the node's name exactly as returned, without keyword handling.
        /// </summary>
        private void PrintRawText(GenericNode node)
        {
            Out(node.GetName());
        }

        /// <summary>
        /// Wraps the literal in fixed opening and closing strings with a type keyword inside it.
        /// Function reads LeftOperand through WriteSelectCore, while Date, Time and TimeStamp read
        /// RightOperand as a value.
        /// </summary>
        private void PrintOdbcLiteral(OdbcExpressionNode node)
        {
            Out(StringResolver.GetString(-322481208));
            switch (node.GetExpressionType())
            {
                case OdbcExpressionType.Function:
                    KeywordSpace(StringResolver.GetString(-322481216));
                    WriteSelectCore(node.LeftOperand);
                    break;
                case OdbcExpressionType.Date:
                    KeywordSpace(StringResolver.GetString(-322481159));
                    WriteIdentifierValue(node.RightOperand);
                    break;
                case OdbcExpressionType.Time:
                    KeywordSpace(StringResolver.GetString(-322438212));
                    WriteIdentifierValue(node.RightOperand);
                    break;
                case OdbcExpressionType.TimeStamp:
                    KeywordSpace(StringResolver.GetString(-322481167));
                    WriteIdentifierValue(node.RightOperand);
                    break;
                default:
                    throw new ArgumentOutOfRangeException();
            }
            Out(StringResolver.GetString(-322508940));
        }

        /// <summary>
        /// Wraps the inner expression in parentheses. Whitespace the inner writer left at the end
        /// is trimmed before ")" so it does not appear before the closing parenthesis.
        /// </summary>
        private void PrintParenthesizedExpression(DelegatingExpression node)
        {
            PrintOpenParen();
            PrintNode(node.Inner6);
            TrimWhiteSpace();
            PrintCloseParen();
        }

        /// <summary>
        /// Standard writes the value, an optional prefix clause and an optional AS alias.
        /// VarOperation writes a name, an assignment operator and the value.
        /// </summary>
        private void PrintColumnExpression(AssignmentNode2 node)
        {
            switch (node.GetColumnKind())
            {
                case ColumnExpressionType.Standard:
                    PrintNode(node.Value);
                    if (node.Prefix != null)
                    {
                        KeywordSpace(StringResolver.GetString(-322479418));
                        PrintIdentifier(node.Prefix);
                    }
                    // Target takes precedence over DataType. When both are set, only Target is
                    // written after AS, and DataType is used only when Target is null.
                    if (node.Target != null || node.DataType != null)
                    {
                        Space();
                        KeywordSpace("AS");
                        if (node.Target != null)
                        {
                            PrintIdentifier(node.Target);
                        }
                        else
                        {
                            WriteIdentifierValue(node.DataType);
                        }
                    }
                    break;
                case ColumnExpressionType.VarOperation:
                    PrintIdentifier(node.Name);
                    PrintAssignmentOperator(node.GetOperatorKind());
                    PrintNode(node.Value);
                    break;
                default:
                    throw new ArgumentOutOfRangeException();
            }
        }
    }
}
