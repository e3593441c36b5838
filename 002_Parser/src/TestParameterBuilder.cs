/*
 * Derives test parameters for a stored procedure or function from its declared parameters.
 * TryGetExecInfoFromParameterizedSelect walks the parameter list and maps each declared data type
 * to a coarse ColumnType through GetExecArgType. It then searches the statement body for an
 * expression that compares the parameter with a name resolving to a table or table column.
 * Three-operand expressions are searched before binary ones, and a range match also carries start
 * and end names. When a reference is found, its column and table names are copied onto the
 * TestParameter; all members are static and share no state.
 */
using System.Collections.Generic;
using System.Linq;
using Meta;
using Parser.Base;
using Parser.TSQL.Base;
using Parser.TSQL.Base.Ast;
using Util.Extensions;

internal static class TestParameterBuilder
{
    /// <summary>
    /// Returns null when the statement is null, is neither a procedure nor a function, or declares
    /// no parameters. Otherwise it returns one TestParameter per declared parameter in declaration
    /// order, and ReturnsCursor is always false.
    /// </summary>
    internal static TestRunContext? TryGetExecInfoFromParameterizedSelect(Statement parsed)
    {
        if (parsed is null)
        {
            return null;
        }
        var paramList = GetExecArgs(parsed);
        // The property pattern fails for both a null list and an empty one, so either case ends
        // here.
        if (paramList is not { Count: > 0 })
        {
            return null;
        }

        var parameters = new List<TestParameter>();
        foreach (var param in paramList)
        {
            var value        = param.Source;
            // Type is null for data types GetExecArgType does not map. Precision and Scale come
            // from the source node's first and second children through AsDecimal and stay null
            // when that child is absent.
            var testParam    = new TestParameter
            {
                Name      = param.Target.Name,
                Type      = GetExecArgType(value.GetDataType()),
                Precision = (int?)value.FirstChild?.AsDecimal(),
                Scale     = (int?)value.SecondChild?.AsDecimal()
            };
            // Leaves the reference fields unset when no supported comparison is found; the
            // parameter is still added either way.
            AssignTestParameterReferenceColumnNames(parsed, param, testParam);

            parameters.Add(testParam);
        }

        return new TestRunContext
        {
            Parameters    = parameters.ToArray(),
            ReturnsCursor = false
        };
    }

    /// <summary>
    /// Nothing is set unless the reference's name resolves and its end reference has a parent.
    /// After that the operator type and bounds are always copied, while the column and table names
    /// are set only for the two context cases below.
    /// </summary>
    private static void AssignTestParameterReferenceColumnNames(Statement parsed, OptionFlagsNode param, TestParameter testParam)
    {
        var reference = TryGetParameterReference(parsed, param);
        var identifier = reference?.Name;
        if (identifier is null)
        {
            return;
        }

        var endTableReference = identifier.Info?.EndReference?.Parent;
        if (endTableReference is null)
        {
            return;
        }

        testParam.OperatorType = reference.Type;
        testParam.StartColumn  = reference.Start;
        testParam.EndColumn    = reference.End;

        switch (endTableReference.Type)
        {
            case ContextType.Table:
                // The column name falls back in three steps: first the resolved end reference's
                // name, then the object identifier's FullName2 when the name carries a schema, and
                // finally the identifier's own FullName2.
                testParam.RefColumnName =
                    identifier is FullyQualifiedNameNode { Info.EndReference.Name: {} endReferenceName } ? endReferenceName :
                    identifier is FullyQualifiedNameNode qualified && qualified.HasSchema() ? qualified.ObjectIdentifier.FullName2 : identifier.FullName2;
                testParam.RefTableName = endTableReference.Name;
                break;
            // For a column context, the column name is the parent itself and the table is that
            // parent's own end reference parent. That parent must be a table for this case to
            // match.
            case ContextType.TableColumn when endTableReference.EndReference?.Parent?.Type == ContextType.Table:
                testParam.RefColumnName = endTableReference.Name;
                testParam.RefTableName = endTableReference.EndReference?.Parent.Name;
                break;
        }
    }

    /// <summary>
    /// Only procedures and functions supply a parameter list; any other statement kind yields null,
    /// which the caller treats as having no parameters.
    /// </summary>
    private static OwnedList<OptionFlagsNode>? GetExecArgs(Statement parsed)
    {
        return parsed switch
        {
            CreateProcedureStatement procedure => procedure.ProcedureParameters,
            CreateFunctionStatement function => function.Parameters,
            _ => null
        };
    }

    private static ReferenceData? TryGetParameterReference(Statement parsed, OptionFlagsNode param)
    {
        var paramName = param.Target.Name;
        // Three-operand matches are tried first, so a range comparison wins over a plain binary
        // comparison of the same parameter.
        return TryGetExecParamReference(parsed, paramName) ?? TryGetExecParamReferenceInTsql(parsed, paramName);
    }

    private static ReferenceData? TryGetExecParamReferenceInTsql(Statement parsed, string paramName)
    {
        // Returns data for the first binary expression, in the order the recursive search yields
        // them, that has the parameter on one side and a supported name on the other.
        foreach (var reference in parsed.GetAllChildrenRecursivelyOfType<BinaryExpression2>()
                     .Where(reference => NodeEqualsStr(reference.Left, paramName)
                                         || NodeEqualsStr(reference.Right, paramName)))
        {
            var data = TryGetReferenceDataFromReference(reference, paramName);
            if (data is not null)
            {
                return data;
            }
        }
        return null;
    }
    
    private static ReferenceData? TryGetExecParamReference(Statement parsed, string paramName)
    {
        // Candidates are three-operand expressions that name the parameter in any of their three
        // parts; the first one that yields reference data wins.
        foreach (var whereClause in parsed.GetAllChildrenRecursivelyOfType<TernaryExpression>()
                     .Where(where => WhereClauseContainsName(where, paramName)))
        {
            var data = TryGetReferenceData(whereClause, paramName);
            if (data is not null)
            {
                return data;
            }
        }
        return null;
    }

    private static ReferenceData? TryGetReferenceDataFromReference(BinaryExpression2 reference, string paramName)
    {
        // Takes the side that is not the parameter: if Left names the parameter, Right is used,
        // otherwise Left is used.
        var match = !NodeEqualsStr(reference.Left, paramName)
            ? reference.Left as FullyQualifiedNameNode
            : reference.Right as FullyQualifiedNameNode;
        if (match is null || !IsSupportedParameterReference(match))
        {
            return null;
        }

        // A binary match carries no operator type and no bounds.
        return new ReferenceData(match, null, null, null);
    }

    private static ReferenceData? TryGetReferenceData(TernaryExpression whereClause, string paramName)
    {
        var match = TryGetReferenceName(whereClause, paramName);
        if (match is null || !IsSupportedParameterReference(match))
        {
            return null;
        }

        var data = new ReferenceData(match, null, null, null);

        // The Then and Else branches are treated as range bounds, and both must be supported
        // names. For example, when both bounds resolve to table columns, the result is a Between
        // copy whose Start and End hold their FullName2 values, and data itself is left untouched.
        // If either bound fails, the plain reference without operator or bounds is returned.
        var start = SqlExpression.UnwrapJoinOperands(whereClause.ThenBranch) as FullyQualifiedNameNode;
        var startName = IsSupportedParameterReference(start) ? start?.FullName2 : null;

        var end = SqlExpression.UnwrapJoinOperands(whereClause.ElseBranch) as FullyQualifiedNameNode;
        var endName = IsSupportedParameterReference(end) ? end?.FullName2 : null;

        if (startName != null && endName != null)
        {
            return data with { Type = ParameterOperatorType.Between, Start = startName, End = endName };
        }

        return data;
    }

    private static bool IsSupportedParameterReference(FullyQualifiedNameNode? identifier)
    {
        // True when the resolved end reference, or that reference's parent, is a table or a table
        // column. A null anywhere along the chain gives false.
        return identifier?.Info?.EndReference?.Type is ContextType.Table or ContextType.TableColumn
            || identifier?.Info?.EndReference?.Parent?.Type is ContextType.Table or ContextType.TableColumn;
    }

    private static bool NodeEqualsStr(SqlExpression expression, string str)
    {
        // Join operand wrappers are removed first. Only the name returned by GetObjectName4 (or a
        // variable's name: the parser reads a variable as a SimpleName) is then compared with the
        // parameter name, through EqualsSimple.
        return SqlExpression.UnwrapJoinOperands(expression) switch
        {
            FullyQualifiedNameNode name => name.GetObjectName4().EqualsSimple(str),
            SimpleName variable => variable.Name.EqualsSimple(str),
            _ => false,
        };
    }

    private static bool WhereClauseContainsName(TernaryExpression whereClause, string str)
    {
        return NodeEqualsStr(whereClause.ThenBranch, str)
               || NodeEqualsStr(whereClause.Condition, str)
               || NodeEqualsStr(whereClause.ElseBranch, str);
    }

    private static FullyQualifiedNameNode? TryGetReferenceName(TernaryExpression whereClause, string paramName)
    {
        // Picks the first part, in Then, Condition, Else order, that does not name the parameter.
        // The chosen part is not checked further, so if it is not a name node the result is null
        // even when a later part would qualify. The result is also null when all three parts name
        // the parameter.
        return !NodeEqualsStr(whereClause.ThenBranch, paramName) ? SqlExpression.UnwrapJoinOperands(whereClause.ThenBranch) as FullyQualifiedNameNode
            : !NodeEqualsStr(whereClause.Condition, paramName) ? SqlExpression.UnwrapJoinOperands(whereClause.Condition) as FullyQualifiedNameNode
            : !NodeEqualsStr(whereClause.ElseBranch, paramName) ? SqlExpression.UnwrapJoinOperands(whereClause.ElseBranch) as FullyQualifiedNameNode
            : null;
    }

    /// <summary>
    /// Decimal, Money and SmallMoney are grouped with the integers, and Binary is grouped with Bit
    /// as boolean. Text, variant, identifier, spatial and Xml types all become strings, and any
    /// type not listed returns null.
    /// </summary>
    private static ColumnType? GetExecArgType(DataType type)
    {
        return type switch
        {
            DataType.BigInt or DataType.Decimal or DataType.Int or DataType.Money
                or DataType.SmallInt or DataType.SmallMoney or DataType.TinyInt => ColumnType.DECIMAL,
            DataType.Date or DataType.DateTime or DataType.DateTime2 or DataType.DateTimeOffset
                or DataType.SmallDateTime or DataType.Time => ColumnType.DATETIME,
            DataType.Binary or DataType.Bit => ColumnType.BIT,
            DataType.Char or DataType.NChar or DataType.NText or DataType.NVarchar or DataType.NVarcharMax
                or DataType.SqlVariant or DataType.SysName or DataType.Text or DataType.UniqueIdentifier
                or DataType.Varchar or DataType.VarcharMax or DataType.Geography or DataType.Geometry
                or DataType.Xml => ColumnType.VARCHAR,
            DataType.HierarchyId => ColumnType.HIERARCHYID,
            _ => null
        };
    }
}
