/*
 * Builds a test-run description for a CREATE PROCEDURE or CREATE FUNCTION statement. For each
 * declared parameter it works out a column category and a precision. For a user-defined type, a
 * caller-supplied callback may return a declaration, which is parsed as a script and used as the
 * type instead. It then searches the statement for the first ternary expression, then the first
 * binary expression, that names the parameter opposite a node resolved to a table or table column.
 * It records that column and its table, and for a ternary whose other branches are columns, a
 * Between operator with start and end. Every column check reads Info and EndReference, so name
 * resolution must already have run on the tree.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Meta;
using Parser.Base;
using Parser.Base.Binding;
using Parser.TSQL.Base;
using Parser.TSQL.Base.Ast;
using Parser.TSQL.Sybase;
using Util.Extensions;

internal static class ReferenceResolver
{
    /// <summary>
    /// Returns null when the statement is null, is neither a procedure nor a function, or has an
    /// empty parameter list, so callers can tell "nothing to test" from a context. Parameters keep
    /// their declaration order in the result array, and ReturnsCursor is always false here.
    /// </summary>
    internal static TestRunContext? BuildTestRunContext(this Statement? node, Func<FullyQualifiedName, string>? getBinaryParameterHandler)
    {
        if (node == null)
            return null;

        OwnedList<OptionFlagsNode>? p = node.GetParameterList();
        if (p == null || p.Count == 0)
            return null;

        List<TestParameter> testRunContextList = new ();
        foreach (OptionFlagsNode testParam in p)
        {
            // Starts from the declared type reference. It is replaced only when a user-defined
            // type's declaration is supplied and parses to an ALTER COLUMN statement.
            DataTypeReference dataType = testParam.Source;

            // If this is a user-defined type parameter, we need to lookup its declaration to obtain
            // its schema & underlying data type definition.
            // Also, if the call back handler (getBinaryParameterHandler) is not specified,
            // we leave at that.
            if (testParam.Source is DataTypeSpec spec &&
                spec.FirstName?.Info?.Type == ContextType.Type)
            {
                // Without a callback, a user-defined type parameter is skipped entirely, so it is
                // absent from the result rather than added with an unknown type.
                if (getBinaryParameterHandler == null)
                    continue;

                // The callback receives a schema-qualified name, because GetName supplies a
                // default schema when the reference has none.
                FullyQualifiedName fqn = GetName(spec.FirstName!);
                // A null declaration leaves the declared type reference in place.
                string? declaration   = getBinaryParameterHandler(fqn);
                if (declaration != null)
                {
                    // The implementation looks a bit of a dirty hack but it is OK.
                    // The point is just to apply the declaration from the user
                    // as the parameter's type.
                    IReadOnlyList<AstNode> results = Api.ParseScript(declaration, out _).Statements;
                    // Only the first parsed statement is inspected, and only if it is an
                    // AlterColumnStatement. An empty script, parse errors (discarded through out
                    // _) or any other statement kind all leave the declared type in use.
                    AlterColumnStatement? alterColumn = (results.Count > 0 ? results[0] : null) as AlterColumnStatement;
                    if (alterColumn != null)
                        dataType = alterColumn.Definition;
                }
            }

            // Type is null for any data type ToColumnType does not list. Precision reads the type
            // reference's first child node as a number and casts it to int, which drops any
            // fraction; with no child it is null.
            TestParameter param = new ()
                                  {
                                      Name      = testParam.Target.Name,
                                      Type      = dataType.GetDataType().ToColumnType(),
                                      Precision = (int?)dataType.FirstChild?.AsDecimal(),
                                  };

            // Adds the comparison details to param in place before param is stored in the list.
            SetAdditionalInfo(node, testParam, param);

            testRunContextList.Add(param);
        }

        return new TestRunContext
               {
                   Parameters     = testRunContextList.ToArray(),
                   ReturnsCursor  = false,
               };
    }

    /// <summary>
    /// Leaves param unchanged unless a comparison is found whose name resolves to something with a
    /// parent context. Operator type, start and end are copied before the switch, so they are set
    /// even when that parent is neither a table nor a table column; the names are then left null.
    /// </summary>
    private static void SetAdditionalInfo(Statement node, OptionFlagsNode testParam, TestParameter param)
    {
        ReferenceData? d = GetFirstComparisonExpressionOrPredicate(node, testParam);
        if (d?.Name == null)
            return;

        // EndReference is what the name resolved to, and only its Parent's type decides which
        // branch below fills the table and column names.
        ContextInfo? endRef = d.Name.Info?.EndReference?.Parent;
        if (endRef == null)
            return;

        param.OperatorType = d.Type;
        param.StartColumn  = d.Start;
        param.EndColumn    = d.End;

        switch (endRef.Type)
        {
            case ContextType.Table:
                // Preference order: the name the reference resolved to, then the object part when
                // the node carries a schema, then the full written name. A name that is not a
                // FullyQualifiedNameNode goes straight to its full written name.
                param.RefColumnName = d.Name is FullyQualifiedNameNode columnExpr
                                          ? columnExpr.Info?.EndReference?.Name
                                            ?? (columnExpr.HasSchema()
                                                    ? columnExpr.ObjectIdentifier.FullName2
                                                    : d.Name.FullName2)
                                          : d.Name.FullName2;
                param.RefTableName  = endRef.Name;
                break;

            // Here the resolved parent is itself a column. Names are taken only when that column
            // in turn resolves to a table; otherwise both reference names stay null.
            case ContextType.TableColumn:
                if (endRef.EndReference?.Parent?.Type == ContextType.Table)
                {
                    param.RefColumnName = endRef.Name;
                    param.RefTableName  = endRef.EndReference?.Parent.Name;
                }
                break;
        }
    }

    /// <summary>
    /// Only procedures and functions have a parameter list here. Any other statement gives null,
    /// which ends BuildTestRunContext early.
    /// </summary>
    private static OwnedList<OptionFlagsNode>? GetParameterList(this Statement stmt)
        => stmt switch
           {
               CreateProcedureStatement node => node.ProcedureParameters,
               CreateFunctionStatement node => node.Parameters,
               _ => default,
           };

    /// <summary>
    /// Finds the first column that is compared against the parameter.
    /// </summary>
    /// <param name="a">The source statement node used to find the comparisons.</param>
    /// <param name="b">The parameter node.</param>
    /// <returns>A ReferenceData object or null.</returns>
    private static ReferenceData? GetFirstComparisonExpressionOrPredicate(Statement a, OptionFlagsNode b)
    {
        string? name = b.Target.Name;

        // Ternary matches are tried first, so a parameter used in both a ternary and a binary
        // comparison gets the ternary result, possibly with a Between range.
        return GetBinaryComparisonOperator(a, name) ??
               GetBinaryComparisonExpressionOrInPredicate(a, name);
    }

    /// <summary>
    /// Looks for BinaryExpression2 nodes.
    /// </summary>
    /// <param name="node">The root statement node that's going to be used as a starting point to look for nodes.</param>
    /// <param name="name">The parameter name to search for.</param>
    /// <returns>A ReferenceData object or null.</returns>
    private static ReferenceData? GetBinaryComparisonExpressionOrInPredicate(Statement node, string name)
    {
        // Every binary expression in the whole statement is collected, and they are checked in
        // list order. The first one with the parameter on either side and a resolved column on the
        // other wins; later ones are ignored.
        var binComparisonExprs = node.GetAllChildrenRecursivelyOfType<BinaryExpression2>();
        foreach (BinaryExpression2 expr in binComparisonExprs.Where(a => a.Left.IsEqual(name) || a.Right.IsEqual(name)))
        {
            ReferenceData? result = GetComparison(expr, name);
            if (result != null)
                return result;
        }

        return null;
    }

    /// <summary>
    /// Looks for TernaryExpression nodes.
    /// </summary>
    /// <param name="node">The root statement node that's going to be used as a starting point to look for nodes.</param>
    /// <param name="name">The parameter name to search for.</param>
    /// <returns>A ReferenceData object or null.</returns>
    private static ReferenceData? GetBinaryComparisonOperator(Statement node, string name)
    {
        // Same first-match scan as the binary search, but over ternary expressions, where the
        // parameter may sit in any of the three operands.
        var betweenExprs = node.GetAllChildrenRecursivelyOfType<TernaryExpression>();
        foreach (TernaryExpression expr in betweenExprs.Where(a => a.HasAnyMatch(name)))
        {
            ReferenceData? result = GetComparison(expr, name);
            if (result != null)
                return result;
        }

        return null;
    }

    /// <summary>
    /// If the left operand is not the parameter, the left side is the candidate column; otherwise
    /// the right side is. For example, comparing the parameter with itself picks the right operand,
    /// which then fails the column check. The result carries only the name, with no operator or
    /// range.
    /// </summary>
    private static ReferenceData? GetComparison(BinaryExpression2 a, string b)
    {
        FullyQualifiedNameNode? col = !a.Left.IsEqual(b)
                              ? a.Left as FullyQualifiedNameNode
                              : a.Right as FullyQualifiedNameNode;

        if (col == null || !col.IsDefinitelyAColumn())
            return null;

        return new ReferenceData(col, null, null, null);
    }

    private static ReferenceData? GetComparison(TernaryExpression a, string b)
    {
        // The candidate is the first operand, in then, condition, else order, that is not the
        // parameter.
        FullyQualifiedNameNode? col = GetColumnExpr(a, b);

        if (col == null || !col.IsDefinitelyAColumn())
            return null;

        ReferenceData result = new (col, null, null, null);
        // Both bounds must resolve to columns for the Between form. For instance, with the
        // parameter in Condition, resolved column A in ThenBranch and B in ElseBranch, col is A
        // and the result is Between with Start A and End B. Otherwise the plain column result is
        // returned.
        FullyQualifiedNameNode? exprLeft  = SqlExpression.UnwrapJoinOperands(a.ThenBranch) as FullyQualifiedNameNode;
        FullyQualifiedName? start         = exprLeft.IsDefinitelyAColumn() ? exprLeft?.FullName2 : null;
        FullyQualifiedNameNode? exprRight = SqlExpression.UnwrapJoinOperands(a.ElseBranch) as FullyQualifiedNameNode;
        FullyQualifiedName? end           = exprRight.IsDefinitelyAColumn() ? exprRight?.FullName2 : null;
        if (start != null &&
            end != null)
        {
            // The with expression copies the record, so Name stays as col and only operator, start
            // and end change.
            ReferenceData subresult = result with
                                      {
                                          Type  = ParameterOperatorType.Between,
                                          Start = start,
                                          End   = end,
                                      };
            return subresult;
        }

        return result;
    }

    /// <summary>
    /// Is the column definitely a column? At this current stage, this is for internal purposes only.
    /// </summary>
    /// <param name="this">The column expression object.</param>
    /// <returns>True if the column can be considered a column in the database, otherwise, false.</returns>
    private static bool IsDefinitelyAColumn(this FullyQualifiedNameNode? @this)
         => @this != null &&
            (@this.Info?.EndReference?.Type is ContextType.Table or ContextType.TableColumn ||
             @this.Info?.EndReference?.Parent?.Type is ContextType.Table or ContextType.TableColumn);

    /// <summary>
    /// Matches on the object name only, after UnwrapJoinOperands, so a qualifier is not compared.
    /// The parser reads a variable as a SimpleName, matched by its name. Operands that are not name
    /// nodes, such as literals, never match.
    /// </summary>
    private static bool IsEqual(this SqlExpression a, string b)
        => SqlExpression.UnwrapJoinOperands(a) switch
        {
            FullyQualifiedNameNode c => c.GetObjectName4().EqualsSimple(b),
            SimpleName variable => variable.Name.EqualsSimple(b),
            _ => false,
        };

    /// <summary>
    /// True when any one of the three operands names the parameter; it picks candidate expressions
    /// before GetComparison checks for a column.
    /// </summary>
    private static bool HasAnyMatch(this TernaryExpression a, string b)
        => a.ThenBranch.IsEqual(b) ||
           a.Condition.IsEqual(b) ||
           a.ElseBranch.IsEqual(b);

    /// <summary>
    /// Fetch the first column reference used in a ternary expression that is not the searched name.
    /// </summary>
    /// <param name="this">The expression object.</param>
    /// <param name="b">The column name to look for.</param>
    /// <returns>A FullyQualifiedNameNode object or null.</returns>
    private static FullyQualifiedNameNode? GetColumnExpr(this TernaryExpression @this, string b)
    {
        // Returns the first operand that is not the parameter even when it is not a name node. In
        // that case the cast gives null and later operands are not tried.
        if (!@this.ThenBranch.IsEqual(b))
            return SqlExpression.UnwrapJoinOperands(@this.ThenBranch) as FullyQualifiedNameNode;

        if (!@this.Condition.IsEqual(b))
            return SqlExpression.UnwrapJoinOperands(@this.Condition) as FullyQualifiedNameNode;

        if (!@this.ElseBranch.IsEqual(b))
            return SqlExpression.UnwrapJoinOperands(@this.ElseBranch) as FullyQualifiedNameNode;

        return null;
    }

    // Generate a schema-qualified name.
    private static FullyQualifiedName GetName(FullyQualifiedNameNode a)
    {
        // A name that already has a schema is returned unchanged. Otherwise a fixed default schema
        // string is paired with the bare object name.
        if (!a.GetSchemaName4().IsNullOrEmpty())
            return a.FullName2;

        return new FullyQualifiedName(StringResolver.GetString(-322566374), a.ObjectIdentifier.Name);
    }

    /// <summary>
    /// Maps data types to the coarse categories used for test values; any type not listed yields
    /// null. Bit and Binary both map to Bool, all money and integer types map to Number, and text,
    /// identifier, spatial, variant and xml types all map to Character.
    /// </summary>
    private static ColumnType? ToColumnType(this DataType type)
        => type switch
           {
               DataType.BigInt
            or DataType.Money
            or DataType.SmallMoney
            or DataType.Decimal
            or DataType.Int
            or DataType.SmallInt
            or DataType.TinyInt       => ColumnType.DECIMAL,
               DataType.Bit
            or DataType.Binary        => ColumnType.BOOLEAN,
               DataType.Date
            or DataType.DateTime
            or DataType.DateTime2
            or DataType.DateTimeOffset
            or DataType.SmallDateTime
            or DataType.Time          => ColumnType.DATETIME,
               DataType.SysName
            or DataType.Text
            or DataType.Varchar
            or DataType.VarcharMax
            or DataType.UniqueIdentifier
            or DataType.NText
            or DataType.NChar
            or DataType.Geography
            or DataType.Geometry
            or DataType.NVarchar
            or DataType.NVarcharMax
            or DataType.SqlVariant
            or DataType.Xml           => ColumnType.NVARCHAR,
               DataType.HierarchyId   => ColumnType.HIERARCHYID,
               _                      => null
           };
}
