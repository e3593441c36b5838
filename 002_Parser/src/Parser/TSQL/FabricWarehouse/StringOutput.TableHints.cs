/*
 * Writes warehouse SQL syntax trees back out as script text by appending keywords, identifiers and
 * punctuation to a shared Builder through helpers on BaseStringOutput. Join hints, table hints,
 * limited table hints and COPY statements with their options each have a printer, and an unmatched
 * enum value in any of them throws ArgumentOutOfRangeException. The instance helpers empty Builder
 * first, so one instance can be reused and still return only the newest text. The static entry
 * points build a fresh instance for each call, so state never carries over between scripts.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.InteropServices;
using Parser.Base;
using Parser.Base.Interfaces.Ast;
using Parser.TSQL.Base;
using Parser.TSQL.Base.Ast;

namespace Parser.TSQL.FabricWarehouse;

public partial class StringOutput : BaseStringOutput
{
    /// <summary>
    /// Writes nothing for a null hint; otherwise writes the keyword with a trailing space so the
    /// join keyword that follows stays separated.
    /// </summary>
    private void PrintTableJoinHint(TableJoinHintType? joinHint)
    {
        if (joinHint != null)
        {
            switch (joinHint.GetValueOrDefault())
            {
                case TableJoinHintType.Loop:
                    KeywordSpace("LOOP");
                    break;
                case TableJoinHintType.Hash:
                    KeywordSpace("HASH");
                    break;
                case TableJoinHintType.Merge:
                    KeywordSpace("MERGE");
                    break;
                case TableJoinHintType.Remote:
                    KeywordSpace("REMOTE");
                    break;
                case TableJoinHintType.Replicate:
                    KeywordSpace("REPLICATE");
                    break;
                case TableJoinHintType.Redistribute:
                    KeywordSpace("REDISTRIBUTE");
                    break;
                default:
                    // Any value outside the six listed hints throws, and the exception names
                    // "joinHint" and carries the value.
                    throw new ArgumentOutOfRangeException("joinHint", joinHint, null);
            }
        }
    }

    /// <summary>
    /// Writes the table reference, then the Alias after AS, then a WITH list built from the
    /// TableHintClause items held in Database.
    /// </summary>
    private void PrintTableHintClause(NamedObjectReference clause)
    {
        if (clause.Name != null)
        {
            FormatTableReference(clause.Name);
        }
        if (clause.Alias != null)
        {
            Space();
            KeywordSpace(StringResolver.GetString(-322467819));
            PrintIdentifier(clause.Alias);
        }
        // With no Database or an empty item list the WITH clause is skipped entirely, so no empty
        // "WITH ()" is written.
        if (clause.Database == null || clause.Database.Elements.Count <= 0)
        {
            return;
        }
        Space();
        KeywordSpace("WITH");
        OpenParenthesis();
        foreach (TableHintClause option in clause.Database.Elements)
        {
            // Each hint is followed by ListCommaSpace, and TrimToRememberedPosition runs only
            // after the loop, so it must stay before CloseParenthesis.
            PrintTableHint(option);
            ListCommaSpace();
        }
        TrimToRememberedPosition();
        CloseParenthesis();
    }

    /// <summary>
    /// INDEX is handled before the switch and returns early because it alone carries an expression
    /// list; every other kind is a bare keyword apart from FORCESEEK.
    /// </summary>
    private void PrintTableHint(TableHintClause hint)
    {
        if (hint.GetTableHintType() == TableHintType.Index)
        {
            Keyword("INDEX");
            PrintCommaSeparatedList<SqlExpression>(hint.FirstItems, FormatExpression, true);
            return;
        }
        switch (hint.GetTableHintType())
        {
            case TableHintType.FastFirstRow:
                Keyword("FASTFIRSTROW");
                break;
            case TableHintType.ForceSeek:
                {
                    Keyword("FORCESEEK");
                    // Without a Source, FORCESEEK is written alone; with one, the Source and the
                    // HintList names are written together inside one pair of parentheses.
                    if (hint.Source != null)
                    {
                        Space();
                        OpenParenthesis();
                        PrintIdentifier(hint.Source);
                        Space();
                        PrintCommaSeparatedList<SimpleName>(hint.HintList, PrintIdentifier, true);
                        CloseParenthesis();
                    }

                    break;
                }
            case TableHintType.HoldLock:
                Keyword("HOLDLOCK");
                break;
            case TableHintType.NoLock:
                Keyword("NOLOCK");
                break;
            case TableHintType.NoExpand:
                Keyword("NOEXPAND");
                break;
            case TableHintType.NoWait:
                Keyword("NOWAIT");
                break;
            case TableHintType.PagLock:
                Keyword("PAGLOCK");
                break;
            case TableHintType.ReadCommitted:
                Keyword("READCOMMITTED");
                break;
            case TableHintType.ReadCommittedLock:
                Keyword("READCOMMITTEDLOCK");
                break;
            case TableHintType.ReadPast:
                Keyword("READPAST");
                break;
            case TableHintType.ReadUncommitted:
                Keyword("READUNCOMMITTED");
                break;
            case TableHintType.RepeatableRead:
                Keyword("REPEATABLEREAD");
                break;
            case TableHintType.RowLock:
                Keyword("ROWLOCK");
                break;
            case TableHintType.Serializable:
                Keyword("SERIALIZABLE");
                break;
            case TableHintType.TabLock:
                Keyword("TABLOCK");
                break;
            case TableHintType.TabLockX:
                Keyword("TABLOCKX");
                break;
            case TableHintType.UpdLock:
                Keyword("UPDLOCK");
                break;
            case TableHintType.XLock:
                Keyword("XLOCK");
                break;
            default:
                // Kinds with no case here, such as any INDEX variant not matched above, throw
                // rather than print nothing.
                throw new ArgumentOutOfRangeException();
        }
    }

    /// <summary>
    /// Mirrors PrintTableHint for the limited hint set, which adds KEEPIDENTITY, KEEPDEFAULTS,
    /// IGNORE_CONSTRAINTS and IGNORE_TRIGGERS and has no INDEX, FORCESEEK, NOLOCK or
    /// READUNCOMMITTED case, so those throw here.
    /// </summary>
    private void PrintTableHintLimited(TableHintNode hint)
    {
        switch (hint.GetHintType())
        {
            case TableHintLimitedType.KeepIdentity:
                Keyword("KEEPIDENTITY");
                break;
            case TableHintLimitedType.KeepDefaults:
                Keyword("KEEPDEFAULTS");
                break;
            case TableHintLimitedType.FastFirstRow:
                Keyword("FASTFIRSTROW");
                break;
            case TableHintLimitedType.HoldLock:
                Keyword("HOLDLOCK");
                break;
            case TableHintLimitedType.IgnoreConstraints:
                Keyword("IGNORE_CONSTRAINTS");
                break;
            case TableHintLimitedType.IgnoreTriggers:
                Keyword("IGNORE_TRIGGERS");
                break;
            case TableHintLimitedType.NoExpand:
                Keyword("NOEXPAND");
                break;
            case TableHintLimitedType.NoWait:
                Keyword("NOWAIT");
                break;
            case TableHintLimitedType.PagLock:
                Keyword("PAGLOCK");
                break;
            case TableHintLimitedType.ReadCommitted:
                Keyword("READCOMMITTED");
                break;
            case TableHintLimitedType.ReadCommittedLock:
                Keyword("READCOMMITTEDLOCK");
                break;
            case TableHintLimitedType.ReadPast:
                Keyword("READPAST");
                break;
            case TableHintLimitedType.RepeatableRead:
                Keyword("REPEATABLEREAD");
                break;
            case TableHintLimitedType.RowLock:
                Keyword("ROWLOCK");
                break;
            case TableHintLimitedType.Serializable:
                Keyword("SERIALIZABLE");
                break;
            case TableHintLimitedType.TabLock:
                Keyword("TABLOCK");
                break;
            case TableHintLimitedType.TabLockX:
                Keyword("TABLOCKX");
                break;
            case TableHintLimitedType.UpdLock:
                Keyword("UPDLOCK");
                break;
            case TableHintLimitedType.XLock:
                Keyword("XLOCK");
                break;
            default:
                throw new ArgumentOutOfRangeException();
        }
    }
    
    internal string GetOptionClauseText(OptionClause optionClause)
    {
        // Clearing first drops any text left by earlier calls on this instance, so the result
        // holds only this option clause.
        Builder.Clear();
        WriteOptionClause(optionClause);
        return Builder.ToString();
    }
    
    /// <summary>
    /// Writes "COPY table [columns] FROM (sources) [WITH (options)]", where Statements holds the
    /// column names, Literals the source strings and References the options.
    /// </summary>
    private void PrintCopyInto(TableDefinitionStatement fragment)
    {
        KeywordSpace("COPY");
        FormatTableReference(fragment.TableName);

        // The column list is written only when there is at least one name.
        if (fragment.Statements.Count > 0)
        {
            PrintCommaSeparatedList<SimpleName>(fragment.Statements, PrintIdentifier, true);
        }
        // FROM and its parentheses are always written, so an empty Literals list gives "FROM ()".
        KeywordSpaceBoth("FROM");
        OpenParenthesis();
        PrintCommaSeparatedList<QuotedStringLiteral>(fragment.Literals, FormatIdentifierLiteral, false);
        CloseParenthesis();

        // The WITH clause appears only when at least one option exists.
        if (fragment.References.Count > 0)
        {
            KeywordSpaceBoth("WITH");
            OpenParenthesis();
            PrintCommaSeparatedList<CopyIntoOption>(fragment.References, PrintCopyIntoOption, false);
            CloseParenthesis();
        }
    }

    /// <summary>
    /// Writes one COPY option as KEYWORD = value, with the value taken from OptionName for every
    /// kind except FIRSTROW and MAXERRORS.
    /// </summary>
    private void PrintCopyIntoOption(CopyIntoOption option)
    {
        switch (option.GetOptionType())
        {
            case CopyIntoOptionType.FileType:
                Keyword("FILE_TYPE");
                Eq();
                FormatIdentifierLiteral(option.OptionName);
                break;
            case CopyIntoOptionType.FieldQuote:
                Keyword("FIELDQUOTE");
                Eq();
                FormatIdentifierLiteral(option.OptionName);
                break;
            case CopyIntoOptionType.FieldTerminator:
                Keyword("FIELDTERMINATOR");
                Eq();
                FormatIdentifierLiteral(option.OptionName);
                break;
            case CopyIntoOptionType.RowTerminator:
                Keyword("ROWTERMINATOR");
                Eq();
                FormatIdentifierLiteral(option.OptionName);
                break;
            case CopyIntoOptionType.Encoding:
                Keyword("ENCODING");
                Eq();
                FormatIdentifierLiteral(option.OptionName);
                break;
            // FIRSTROW and MAXERRORS take OptionValue through FormatStringLiteral instead of
            // OptionName through FormatIdentifierLiteral.
            case CopyIntoOptionType.FirstRow:
                Keyword("FIRSTROW");
                Eq();
                FormatStringLiteral(option.OptionValue);
                break;
            case CopyIntoOptionType.MaxErrors:
                Keyword("MAXERRORS");
                Eq();
                FormatStringLiteral(option.OptionValue);
                break;
            case CopyIntoOptionType.Compression:
                Keyword("COMPRESSION");
                Eq();
                FormatIdentifierLiteral(option.OptionName);
                break;
            // CREDENTIAL is the only option whose value is wrapped in parentheses.
            case CopyIntoOptionType.Credential:
                Keyword("CREDENTIAL");
                Eq();
                OpenParenthesis();
                FormatIdentifierLiteral(option.OptionName);
                CloseParenthesis();
                break;
            case CopyIntoOptionType.ErrorFile:
                Keyword("ERRORFILE");
                Eq();
                FormatIdentifierLiteral(option.OptionName);
                break;
            case CopyIntoOptionType.AutoCreateTable:
                Keyword("AUTO_CREATE_TABLE");
                Eq();
                FormatIdentifierLiteral(option.OptionName);
                break;
            case CopyIntoOptionType.DateFormat:
                Keyword("DATEFORMAT");
                Eq();
                FormatIdentifierLiteral(option.OptionName);
                break;
            default:
                throw new ArgumentOutOfRangeException();
        }
    }

    internal string GetNodeText(DataTypeReference fragment)
    {
        // Setting Length to zero empties Builder the same way Clear does in GetOptionClauseText,
        // so only the type arguments are returned.
        Builder.Length = 0;
        PrintTypeArguments(fragment);
        return Builder.ToString();
    }

    /// <summary>
    /// Uses a fresh instance, so the caller gets this one statement's text with no leftover output.
    /// </summary>
    internal static string ToStatementString(Statement statement)
    {
        StringOutput o = new StringOutput();
        o.PrintStatement(statement);
        return o.Builder.ToString();
    }
    
    public static string ScriptStatements(IEnumerable<IStatement> targetStatements)
    {
        StringOutput o = new StringOutput();
        // Cast is lazy and throws InvalidCastException only while Script enumerates, when it
        // reaches an element that is not an AstNode.
        o.Script(targetStatements.Cast<AstNode>());
        // Returns the instance's ToString rather than Builder.ToString, unlike ToStatementString.
        return o.ToString();
    }

    /// <summary>
    /// Passing the struct by ref avoids copying it; when FlagB is null the method writes nothing at
    /// all.
    /// </summary>
    private void PrintAssignment(ref OutputState v)
    {
        if (v.Target.FlagB == null)
        {
            return;
        }

        // Writes WITH with spaces on both sides, then "=", then the on/off value taken from FlagB.
        KeywordSpaceBoth("WITH");
        Eq();
        PrintOnOffOption(v.Target.FlagB);
    }

    /// <summary>
    /// Auto layout lets the runtime order the two reference fields, which only matters because the
    /// struct is passed by ref and never crosses into native code here.
    /// </summary>
    [StructLayout(LayoutKind.Auto)]
    private struct OutputState
    {
        public StatisticsNode Target;
        public StringOutput Output;
    }
}
