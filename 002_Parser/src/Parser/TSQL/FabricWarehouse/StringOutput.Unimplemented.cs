/*
 * The printer's answers for what it has no SQL form for (CREATE LOGIN, DBCC, the WITH options of
 * DROP INDEX ... ON): each refuses with a TranspilationNotImplementedException naming the node, as
 * the converters do for statements they cannot translate. PrintPrincipal refuses in the same way,
 * because the securable class node (OBJECT::, SCHEMA::, ...) holds no class kind yet. IsNotNull is
 * the null test the list printers use.
 */
using Parser.Base;

namespace Parser.TSQL.FabricWarehouse
{
    public partial class StringOutput
    {
        private static void PrintUnimplementedStatement(AstNode node)
            => throw new TranspilationNotImplementedException(node.NodeName, node.TextRange, "No Fabric Warehouse form for this statement");

        private static void PrintUnimplementedItem(AstNode node)
            => throw new TranspilationNotImplementedException(node.NodeName, node.TextRange, "No Fabric Warehouse form for this option");

        private static void PrintPrincipal(SecurableClassNode node)
            => throw new TranspilationNotImplementedException(node.NodeName, node.TextRange, "The securable class is not recorded");

        private static bool IsNotNull(object? value) => value is not null;
    }
}
