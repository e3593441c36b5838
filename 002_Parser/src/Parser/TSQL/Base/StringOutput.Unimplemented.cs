/*
 * Members of the shared T-SQL printer that its callers name and no printer held. The WINDOW clause
 * of a query specification is written from its entries. CREATE LOGIN, DBCC, the WITH options of
 * DROP INDEX ... ON and the securable class of GRANT/DENY/REVOKE have no printing in any T-SQL
 * printer (the securable class node keeps no class kind): as in the warehouse printer, each
 * refuses with a TranspilationNotImplementedException naming the node.
 */
using Parser.Base;

namespace Parser.TSQL.Base;

public partial class StringOutput
{
    /// <summary>
    /// WINDOW name AS (specification), ...: each entry keeps the window name in ColumnName and the
    /// PARTITION BY list, ORDER BY clause and frame in DataType, Collation and DefaultValue, the
    /// slots an OVER clause (FourPartNode) holds as Source, Condition and Alias. The keywords are
    /// spelled from their token names.
    /// </summary>
    private void WriteSortSpecifications(EntryListNode2 window)
    {
        KeywordSpace(nameof(TokenId.Window));
        PrintCommaSeparatedList(window.Entries, entry =>
        {
            PrintIdentifier(entry.ColumnName);
            KeywordSpaceBoth(nameof(TokenId.As));
            PrintOpenParen();
            if (entry.DataType != null)
            {
                WriteColumnList(entry.DataType);
            }

            if (entry.Collation != null)
            {
                if (!IsLastCharOpenParen('('))
                {
                    Space();
                }

                PrintTableVariableDeclaration(entry.Collation, true);
            }

            if (entry.DefaultValue != null)
            {
                Space();
                WriteRowRangeClause(entry.DefaultValue);
            }

            PrintCloseParen();
        }, false);
    }

    private static void PrintUnsupportedClause(CreateStatementNode node)
        => throw new TranspilationNotImplementedException(node.NodeName, node.TextRange, "No T-SQL printing for this statement");

    private static void PrintUnsupportedKeyword(DbccStatement2 node)
        => throw new TranspilationNotImplementedException(node.NodeName, node.TextRange, "No T-SQL printing for this statement");

    private static void PrintUnsupportedItem(DropClusteredIndexNode node)
        => throw new TranspilationNotImplementedException(node.NodeName, node.TextRange, "No T-SQL printing for this option");

    private static void WritePrincipalUnimplemented(SecurableClassNode node)
        => throw new TranspilationNotImplementedException(node.NodeName, node.TextRange, "The securable class is not recorded");
}
