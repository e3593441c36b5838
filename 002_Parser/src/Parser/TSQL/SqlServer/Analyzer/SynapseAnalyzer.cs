/*
 * Parses a SQL Server script and collects messages for constructs the target warehouse dialect
 * rejects. Every top-level statement goes through the general detectors (legacy calls, reserved
 * names, full-text search, EXECUTE AS). Procedure, function and view statements then also get
 * checks specific to their type. Each detector searches all descendants of the statement with
 * GetAllChildrenRecursivelyOfType and maps each match to a message string. The caller gets the
 * combined list with duplicates removed, or a single "PARSE ERROR" entry when the script does not
 * parse.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Parser.Base;
using Parser.TSQL.Base;
using Parser.TSQL.Base.Ast;
using Parser.TSQL.SqlServer.Ast;
using Util;

namespace Parser.TSQL.SqlServer.Analyzer;

public static class SynapseAnalyzer {
    /// <summary>
    /// Candidates are upper-cased with ToUpperInvariant before the lookup, so this set holds
    /// upper-case forms and matching is case-insensitive, e.g. "left" matches.
    /// </summary>
    private static readonly HashSet<string> unsupported = ["LEFT", "RIGHT"];

    /// <summary>
    /// Returns the distinct findings in first-seen order; an empty array means nothing was
    /// detected.
    /// </summary>
    public static string[] DetectIncompatibilities(string sql) {
        BaseCompilationUnit cu;
        // ParseScript throws on syntax errors, so a thrown exception and a null unit both end as
        // one "PARSE ERROR" entry, with no partial findings.
        try {
            cu = Api.ParseScript(sql);
            if (cu == null)
                return ["PARSE ERROR"];
        }
        catch (Exception) {
            return ["PARSE ERROR"];
        }

        List<string> findings = [];

        foreach (AstNode statement in cu.Statements) {
            findings.AddRange(DetectLegacyFunctionCalls(statement));
            findings.AddRange(DetectReservedNames(statement));
            findings.AddRange(DetectFullTextSearch(statement));
            findings.AddRange(DetectExecuteAs(statement));

            // Statements of any other type get only the general checks above.
            switch (statement) {
                case CreateProcedureStatement createProc:
                    findings.AddRange(DetectParameterUserTypes(createProc));
                    findings.AddRange(DetectParameterUnsupportedTypes(createProc));
                    findings.AddRange(DetectParameterDefaultValue(createProc));
                    findings.AddRange(DetectQueryHints(createProc));
                    findings.AddRange(DetectSingleExpressionStatements(createProc));
                    break;
                case CreateFunctionStatement createFunction:
                    findings.AddRange(DetectFunctionSelects(createFunction));
                    findings.AddRange(DetectTableReturnType(createFunction));
                    break;
                case CreateViewStatement3 createView:
                    findings.AddRange(DetectSchemaBinding(createView));
                    break;
            }
        }

        // Messages carry names, so duplicates arise from repeated matches; for example, a reserved
        // column LEFT referenced twice in a statement is reported once.
        return findings.Distinct().ToArray();
    }

    /// <summary>
    /// Findings come from two sources: FullTextSearchNode nodes, labelled by function type, and
    /// three-part references that have both database and schema parts and whose object name matches
    /// a resolved text case-insensitively.
    /// </summary>
    static IEnumerable<string> DetectFullTextSearch(AstNode stmt) {
        var fullTextFunctions = stmt.GetAllChildrenRecursivelyOfType<FullTextSearchNode>()
            .Select(f => StringResolver.GetString(-322572895) + ToString(f.GetFunctionType()));

        var functionReferences = stmt.GetAllChildrenRecursivelyOfType<TripleOperandNode>()
            .Select(t => t.Target.Name)
            .Where(n => n != null
                        && n.HasDatabase()
                        && n.HasSchema()
                        && ExtensionsMethods.EqInsensitive(n.GetObjectName4(), StringResolver.GetString(-322442056).AsSpan()))
            .Select(n => $"{StringResolver.GetString(-322572807)}{n.FullName2}");

        // Building the list runs both lazy queries once, here.
        List<string> findings = new(fullTextFunctions.Concat(functionReferences));
        return findings;
    }

    /// <summary>
    /// Yields one identical message per EXECUTE AS clause, and the caller's Distinct reduces these
    /// to one.
    /// </summary>
    static IEnumerable<string> DetectExecuteAs(AstNode stmt) {
        return stmt.GetAllChildrenRecursivelyOfType<ExecuteAsClause>()
            .Select(e => StringResolver.GetString(-322573028));
    }

    /// <summary>
    /// Only two function types have a label; any other value throws ArgumentOutOfRangeException,
    /// which escapes DetectIncompatibilities because its try covers only parsing.
    /// </summary>
    static string ToString(FullTextSearchFunctionType t) {
        switch (t) {
            case FullTextSearchFunctionType.ContainsTable: return "CONTAINSTABLE";
            case FullTextSearchFunctionType.FreeTextTable: return "FREETEXTTABLE";
            default:
                throw new ArgumentOutOfRangeException(nameof(t), t, null);
        }
    }

    /// <summary>
    /// A null ColumnSpec is treated as having no attributes, so a finding appears only when the
    /// SchemaBinding attribute is present.
    /// </summary>
    static IEnumerable<string> DetectSchemaBinding(CreateViewStatement3 createView) {
        if (createView.ColumnSpec == null
            || !createView.ColumnSpec.Entries.Any(a => a.GetAttributeType() == ViewAttributeType.SchemaBinding))
            return [];
        else
            return ["ERROR: View schema binding is not supported"];
    }

    /// <summary>
    /// Hints of any type other than MAXRECURSION pass without a finding.
    /// </summary>
    static IEnumerable<string> DetectQueryHints(CreateProcedureStatement createProcedure) {
        var queryHints = createProcedure.GetAllChildrenRecursivelyOfType<QueryOptionsNode2>()
            .Where(h => h.GetHintType() == QueryHintType.MaxRecursion)
            .Select(h => $"ERROR: QueryHint MAXRECURSION is not supported in Synapse");

        return queryHints;
    }

    /// <summary>
    /// A function whose return type is Table gets one finding containing its full name.
    /// </summary>
    static IEnumerable<string> DetectTableReturnType(CreateFunctionStatement createFunction) {
        if (createFunction.ReturnType.GetDataType() != DataType.Table)
            return [];

        return [$"{StringResolver.GetString(-322572958)}{createFunction.FunctionName.FullName2}{StringResolver.GetString(-322573268)}"];
    }

    /// <summary>
    /// Each SingleExpressionStatement in the procedure yields the same message, so at most one
    /// survives deduplication.
    /// </summary>
    static IEnumerable<string> DetectSingleExpressionStatements(CreateProcedureStatement createProcedure) {
        return createProcedure.GetAllChildrenRecursivelyOfType<SingleExpressionStatement>()
            .Select(s => StringResolver.GetString(-322573018));
    }

    /// <summary>
    /// A QueryOptionsNode is reported here when IsLegacyFunctionCall accepts it, and the message
    /// includes the node's full name.
    /// </summary>
    static IEnumerable<string> DetectLegacyFunctionCalls(AstNode stmt) {
        return stmt.GetAllChildrenRecursivelyOfType<QueryOptionsNode>()
            .Where(IsLegacyFunctionCall)
            .Select(c => $"{StringResolver.GetString(-322572940)}{c.Name.FullName2}");
    }

    /// <summary>
    /// Reserved names are checked on both wrapped variable nodes and unqualified column names, and
    /// ToArray evaluates both queries at once.
    /// </summary>
    static IEnumerable<string> DetectReservedNames(AstNode stmt) {
        var variables = stmt.GetAllChildrenRecursivelyOfType<WrappedExpressionNode>()
            .Where(IsReservedVariable)
            .Select(v => $"{StringResolver.GetString(-322572958)}{v.Inner9.FullName2}");

        var columns = stmt.GetAllChildrenRecursivelyOfType<QueryOptionsNode>()
            .Where(IsReservedColumn)
            .Select(c => $"{StringResolver.GetString(-322572958)}{c.Name.FullName2}");

        return variables.Concat(columns).ToArray();
    }

    /// <summary>
    /// Reports parameters whose declared type is UserDefined, naming the parameter and the type
    /// name read from the DataTypeSpecifier.
    /// </summary>
    static IEnumerable<string> DetectParameterUserTypes(CreateProcedureStatement createProcedure) {
        return createProcedure.GetAllChildrenRecursivelyOfType<OptionFlagsNode>()
            .Where(p => p.Source.GetDataType() == DataType.UserDefined)
            .Select(p => $"{StringResolver.GetString(-322573166)}{p.Target.FullName2}{StringResolver.GetString(-322573181)}{((DataTypeSpecifier)p.Source).TypeName.FullName2}");
    }

    static IEnumerable<string> DetectParameterUnsupportedTypes(CreateProcedureStatement createProcedure) {
        return createProcedure.GetAllChildrenRecursivelyOfType<OptionFlagsNode>()
            .Where(p => IsUnsupportedDataType(p.Source.GetDataType()))
            .Select(p => $"{StringResolver.GetString(-322573166)}{p.Target.FullName2}{StringResolver.GetString(-322573149)}{p.Source.GetTypeName()}");
    }

    /// <summary>
    /// Any parameter with a non-null Value, meaning it declares a default, is reported.
    /// </summary>
    static IEnumerable<string> DetectParameterDefaultValue(CreateProcedureStatement createProcedure) {
        var nondefaultValue = createProcedure.GetAllChildrenRecursivelyOfType<OptionFlagsNode>()
            .Where(p => p.Value != null)
            .Select(p => $"{StringResolver.GetString(-322573166)}{p.Target.FullName2}{StringResolver.GetString(-322573101)}");
        return nondefaultValue;
    }

    /// <summary>
    /// Every SELECT inside the function yields the same message that names the function, so each
    /// function is reported at most once.
    /// </summary>
    static IEnumerable<string> DetectFunctionSelects(CreateFunctionStatement createFunction) {
        return createFunction.GetAllChildrenRecursivelyOfType<SelectStatement>()
            .Select(s => $"{StringResolver.GetString(-322572958)}{createFunction.FunctionName.FullName2}{StringResolver.GetString(-322573066)}");
    }

    /// <summary>
    /// UserDefined is absent from this list and falls to false, because DetectParameterUserTypes
    /// reports it separately.
    /// </summary>
    static bool IsUnsupportedDataType(DataType dataType) {
        return dataType switch {
            DataType.Geography
                or DataType.Geometry
                or DataType.HierarchyId
                or DataType.Image
                or DataType.NText
                or DataType.SqlVariant
                or DataType.Table
                or DataType.Text
                or DataType.TimeStampRowId
                or DataType.Xml => true,
            _ => false
        };
    }

    /// <summary>
    /// Returns true only for a schema-qualified name whose object name matches the resolved text
    /// and exactly two options, both with quoted string literal operands. For example, a second
    /// argument that is a variable gives false, and a null option also fails the pattern.
    /// </summary>
    internal static bool IsLegacyFunctionCall(QueryOptionsNode call) {
        if (call.Name.HasSchema()
            && ExtensionsMethods.EqInsensitive(call.Name.GetObjectName4(), StringResolver.GetString(-322506442).AsSpan())) {
            return call.Options is { Count: 2 } options
                   && options[0]?.Operand is QuotedStringLiteral
                   && options[1]?.Operand is QuotedStringLiteral;
        }
        return false;
    }

    /// <summary>
    /// Only Inner9.Name is compared, after upper-casing.
    /// </summary>
    internal static bool IsReservedVariable(WrappedExpressionNode variable) {
        return unsupported.Contains(variable.Inner9.Name.ToUpperInvariant());
    }

    /// <summary>
    /// Schema-qualified names are excluded, so an unqualified Right matches but dbo.Right does not.
    /// </summary>
    internal static bool IsReservedColumn(QueryOptionsNode column) {
        return !column.Name.HasSchema() && unsupported.Contains(column.Name.GetObjectName4().ToUpperInvariant());
    }
}
