/*
 * Members of the shared T-SQL printer that its callers name and no printer held. CREATE LOGIN,
 * DBCC, the WITH options of DROP INDEX ... ON and the securable class of GRANT/DENY/REVOKE have no
 * printing in any T-SQL printer (the securable class node keeps no class kind): as in the warehouse printer, each
 * refuses with a TranspilationNotImplementedException naming the node.
 */
using Parser.Base;

namespace Parser.TSQL.Base;

public partial class StringOutput
{
    private static void PrintUnsupportedClause(CreateStatementNode node)
        => throw new TranspilationNotImplementedException(node.NodeName, node.TextRange, "No T-SQL printing for this statement");

    private static void PrintUnsupportedKeyword(DbccStatement2 node)
        => throw new TranspilationNotImplementedException(node.NodeName, node.TextRange, "No T-SQL printing for this statement");

    private static void PrintUnsupportedItem(DropClusteredIndexNode node)
        => throw new TranspilationNotImplementedException(node.NodeName, node.TextRange, "No T-SQL printing for this option");

    private static void WritePrincipalUnimplemented(SecurableClassNode node)
        => throw new TranspilationNotImplementedException(node.NodeName, node.TextRange, "The securable class is not recorded");
}
