/*
 * Printer members the Synapse StringOutput calls and no printer held. The statements and options
 * listed here have no Synapse printing: their nodes keep too little of the source (or nothing) to
 * be written back, so asking for them raises NotSupportedException naming the node.
 */
using System;
using Parser.TSQL.Base.Ast;

namespace Parser.TSQL.Synapse;

public partial class StringOutput
{
    private static NotSupportedException Unsupported(string node) =>
        new($"The Synapse printer does not write {node}.");

    private void WriteUnsupportedStatement(AlterTableStatement3 statement) => throw Unsupported(nameof(AlterTableStatement3));

    private void PrintAndClause(CreateStatementNode statement) => throw Unsupported(nameof(CreateStatementNode));

    private void PrintReceiveStatement(DbccStatement2 statement) => throw Unsupported(nameof(DbccStatement2));

    private void PrintSecurableClass(SecurableClassNode securable) => throw Unsupported(nameof(SecurableClassNode));

    private void PrintForeignKeyAction(DropClusteredIndexNode option) => throw Unsupported(nameof(DropClusteredIndexNode));
}
