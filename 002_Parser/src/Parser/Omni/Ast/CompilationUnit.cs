/*
 * Holds the parsed statements of one input and prints their node types as an indented tree.
 */
using System.Collections.Generic;
using System.Text;
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class CompilationUnit(TextRange range) : BaseCompilationUnit(range)
{
    public void AddStatements(IEnumerable<Statement> statements)
    {
        // Appends the statements in the given order, after any added earlier.
        _statements.AddRange(statements);
    }

    /// <summary>
    /// Each statement's type name is written at column zero, and each child from WalkChildren(1)
    /// gets two spaces per depth level, so a child at depth 2 is indented four spaces.
    /// </summary>
    public string DumpStructure()
    {
        var builder = new StringBuilder();

        foreach (var statement in _statements)
        {
            builder.AppendLine(statement.GetType().Name);

            foreach (var (child, depth) in statement.WalkChildren(1))
            {
                builder.AppendLine(new string(' ', depth * 2) + child.GetType().Name);
            }
        }

        return builder.ToString();
    }

    public override string NodeName => "Compilation";
}
