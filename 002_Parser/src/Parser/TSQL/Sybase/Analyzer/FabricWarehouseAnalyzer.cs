/*
 * Flags constructs in a parsed script that the target warehouse cannot run and returns each
 * limitation code once. The string overload parses first. The unit overload drops scripts with
 * syntax errors and collects the base analyzer's codes. It then passes each top-level statement
 * through independent checks that each yield zero or more codes. The checks share no state, so
 * their order only sets the order of the result, which Distinct trims of repeats while keeping
 * first appearances.
 */
using Parser.Base;
using Parser.TSQL.Base;
using System.Collections.Frozen;

using Util;

namespace Parser.TSQL.Sybase.Analyzer;

public static class FabricWarehouseAnalyzer
{
    /// <summary>
    /// Lookup ignores case, so a call written in any casing matches.
    /// </summary>
    static readonly FrozenSet<string> UnsupportedFunctionNames = new[]{StringResolver.GetString(-322570841)}.ToFrozenSet(StringComparer.OrdinalIgnoreCase);



    public static string[] DetectLimitations(string sql)
    {
        return DetectLimitations(Api.ParseScript(sql));
    }

    public static string[] DetectLimitations(BaseCompilationUnit unit)
    {
        // A null unit, or one with syntax errors, yields an empty array rather than codes from a
        // broken tree.
        if (unit is not { HasSyntaxErrors: false })
            return [];

        var limitations = new List<string>();
        // Codes from the shared base analyzer are added first, so they lead the returned array.
        limitations.AddRange(Parser.TSQL.Base.Analyzer.FabricWarehouseAnalyzer.DetectLimitations(unit));

        foreach (var statement in unit.Statements)
        {
            limitations.AddRange(CheckPairStatement(statement));
            limitations.AddRange(CheckTableName(statement));
            limitations.AddRange(CheckTemporaryTable(statement));
            limitations.AddRange(CheckFunctionCalls(statement));
            limitations.AddRange(CheckTableTypes(statement));
            if (statement is CreateFunctionStatement)
                limitations.AddRange(CheckTableReturningFunction(statement));
        }

        return limitations.Distinct().ToArray();
    }

    private static IEnumerable<string> CheckTemporaryTable(AstNode node)
    {
        // Only an unqualified name counts: a schema-qualified name is skipped even if its object
        // part starts with '#'.
        if (node is CreateTableStatement4 { Name: { } name } createTable && !name.HasSchema() && createTable.Name.GetObjectName4().StartsWith('#'))
        {
            yield return StringResolver.GetString(-322485582);
        }
    }

    private static IEnumerable<string> CheckPairStatement(AstNode node)
    {
        // Uses the same pair of strings as CheckTableName, so editing one list without the other
        // makes the two checks disagree.
        if (node is PairStatement pair && pair.Left.AsString.ContainsAnyOf([StringResolver.GetString(-322550348), StringResolver.GetString(-322509685)]))
        {
            yield return StringResolver.GetString(-322550356);
        }
    }

    private static IEnumerable<string> CheckTableName(AstNode node)
    {
        if (node is CreateTableStatement4 createTable && createTable.Name.AsString.ContainsAnyOf([StringResolver.GetString(-322550348), StringResolver.GetString(-322509685)]))
        {
            yield return StringResolver.GetString(-322485540);
        }
    }

    private static IEnumerable<string> CheckFunctionCalls(AstNode node)
    {
        // Walks every nested table source, so calls anywhere inside the statement are found.
        // Upper-casing merges names that differ only in case.
        return node.GetAllChildrenRecursivelyOfType<TableSourceNode>()
            .Where(IsUnsupportedFunction)
            .Select(ToUpperName)
            .Distinct();
    }

    private static IEnumerable<string> CheckTableTypes(AstNode node)
    {
        // Table-typed declarations outside functions and triggers produce nothing.
        if (node is not CreateFunctionStatement and not CreateTriggerStatement)
            return [];
        
        // Every match maps to the same label, so Distinct leaves at most one such code per
        // statement.
        return node.GetAllChildrenRecursivelyOfType<DeclaredTypeNode>()
            .Where(IsTableTypedDeclaration)
            .Select(GetTableVariableLabel)
            .Distinct();
    }

    private static IEnumerable<string> CheckTableReturningFunction(AstNode ast)
    {
        // Runs only when the return type is a table, Declaration is null and ExecuteAs is set; any
        // other shape yields nothing.
        if (ast is not CreateFunctionStatement { ReturnType: { } returnType, Declaration: null, ExecuteAs: not null } || returnType.GetDataType() != DataType.Table)
            yield break;

        // Each matching node yields its code in tree order, so one function can repeat a code
        // until DetectLimitations removes the duplicates.
        foreach (var node in ast.GetAllChildrenRecursivelyWhere(IsCursorScoped))
        {
            switch (node)
            {
                case DeclareVariableStatement:
                    yield return StringResolver.GetString(-322571744);
                    break;
                case UpdateStatement2:
                    yield return StringResolver.GetString(-322571709);
                    break;
                case DeleteStatement:
                    yield return StringResolver.GetString(-322571678);
                    break;
                case ConditionalStatement7:
                    yield return StringResolver.GetString(-322570875);
                    break;
            }
        }
    }

    private static bool IsUnsupportedFunction(TableSourceNode source)
    {
        // A source without a table reference never matches, which keeps ToUpperName from
        // dereferencing a null.
        return source.TableReference != null && UnsupportedFunctionNames.Contains(source.TableReference.Name.ToDottedName());
    }

    private static string ToUpperName(TableSourceNode source)
    {
        return source.TableReference.Name.ToDottedName().ToUpper();
    }

    private static bool IsTableTypedDeclaration(DeclaredTypeNode declaration)
    {
        return declaration?.DataType != null && declaration.DataType.GetDataType() == DataType.Table;
    }

    private static string GetTableVariableLabel(DeclaredTypeNode declaration)
    {
        return StringResolver.GetString(-322571771);
    }

    private static bool IsCursorScoped(AstNode node)
    {
        if (node is DeclareVariableStatement declare)
            return declare.GetDeclareType() == DeclareType.Cursor;

        return node is UpdateStatement2 or DeleteStatement or ConditionalStatement7;
    }
}
