/*
 * Printer members the Synapse StringOutput calls and no printer held. The statements and options
 * listed here have no Synapse printing: their nodes keep too little of the source (or nothing) to
 * be written back, so asking for them raises NotSupportedException naming the node. The writers
 * of the nodes that the readers taken from the sibling parsers build (FIRST_VALUE, CONTAINS,
 * FREETEXT) stand here too.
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

// The nodes the Synapse parser reads through its ported readers (FIRST_VALUE, CONTAINS, FREETEXT).
// The full-text keywords are the lexer's ids for TokenId.Contains, Freetext, Property and Language (KeywordMap).
public partial class StringOutput
{
    /// <summary>keyword ( [argument] ) OVER (...), as the Fabric printer writes ComparisonNode2.</summary>
    private void PrintKeywordWithTypedArgument(string keyword, SqlExpression argument, FourPartNode window)
    {
        Keyword(keyword);
        PrintOpenParenthesis();
        if (argument != null)
            WriteExpression(argument);
        PrintCloseParenthesis();
        Space();
        WriteOverClause(window);
    }

    /// <summary>CONTAINS ( columns | PROPERTY ( column, 'name' ), condition [, LANGUAGE language] ).</summary>
    private void WriteContainsPredicate(ContainsPredicate node)
    {
        Keyword(StringResolver.GetString(-322524978));
        PrintOpenParenthesis();
        if (node.GetFunctionParameterType() == Parser.TSQL.Base.ContainsFunctionParameterType.Property)
        {
            Keyword(StringResolver.GetString(-322696920));
            PrintOpenParenthesis();
            WriteIdentifier(node.SearchColumns);
            CommaSpace();
            WriteExpression(node.SearchTerm);
            PrintCloseParenthesis();
        }
        else
            WriteFullTextColumns(node.Arguments, node.GetFunctionParameterType() == Parser.TSQL.Base.ContainsFunctionParameterType.ColumnList);
        WriteFullTextCondition(node.FirstOperand, node.SecondOperand);
    }

    /// <summary>FREETEXT ( columns, condition [, LANGUAGE language] ).</summary>
    private void WriteFreeTextPredicate(FreeTextFunctionNode node)
    {
        Keyword(StringResolver.GetString(-322483358));
        PrintOpenParenthesis();
        WriteFullTextColumns(node.Items, node.GetFreeTextType() == Parser.TSQL.Base.FreeTextFunctionParameterType.ColumnList);
        WriteFullTextCondition(node.Primary, node.Secondary);
    }

    /// <summary>The star form keeps no column, a list is parenthesized, a single column stands alone.</summary>
    private void WriteFullTextColumns(Parser.Base.OwnedList<FullyQualifiedNameNode> columns, bool list)
    {
        if (columns.Count == 0)
            Out(StringResolver.GetString(-322476199));
        else
            PrintCommaSeparatedList(columns, WriteColumnReference, list);
    }

    private void WriteFullTextCondition(SqlExpression condition, SqlExpression language)
    {
        CommaSpace();
        WriteExpression(condition);
        if (language != null)
        {
            CommaSpace();
            KeywordSpace(StringResolver.GetString(-322527057));
            WriteExpression(language);
        }
        PrintCloseParenthesis();
    }
}
