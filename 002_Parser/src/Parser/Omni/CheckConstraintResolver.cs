/*
 * Translates a parsed check-constraint expression tree into a TableColumnConstraint by recursive
 * pattern matching over the AST node types. Resolve maps an expression against a known column.
 * ResolveTableLevel first looks for a single referenced column, and otherwise tries a
 * column-to-column comparison form. Mapping routines write into a constraint object passed down
 * the recursion, while AND and OR map each side into fresh objects before combining them. Any
 * unrecognised shape makes a mapper return false, and the public methods then return null rather
 * than a partial constraint.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Meta;
using Meta.Seeder;
using Parser.Omni.Ast;

namespace Parser.Omni;

/// <summary>
/// Holds no state; every call works only on its arguments and on the constraint objects it creates.
/// </summary>
public static class CheckConstraintResolver
{
    /// <summary>
    /// Returns null both for a null expression and when nothing maps; the constraint is handed back
    /// only after TryMapExpression accepted it.
    /// </summary>
    public static TableColumnConstraint? Resolve(Expression? expression, QualifiedName columnName)
    {
        if (expression == null)
            return null;

        var constraint = new TableColumnConstraint { ColumnName = columnName };
        return TryMapExpression(expression, columnName, constraint) ? constraint : null;
    }

    /// <summary>
    /// A table-level check names no target column, so one is inferred from the expression itself.
    /// </summary>
    public static TableColumnConstraint? ResolveTableLevel(Expression? expression)
    {
        if (expression == null)
            return null;

        // For example, (Qty >= 1 AND Qty <= 99) references only Qty, so it resolves as a column
        // constraint on Qty with Min 1 and Max 99, both inclusive.
        var implicitColumn = FindImplicitColumn(expression);
        if (implicitColumn != null)
            return Resolve(expression, implicitColumn);

        // Two or more distinct columns fall through to the column-to-column patterns.
        return ResolveMultiColumnPattern(expression);
    }

    /// <summary>
    /// Handles only comparisons between two bare columns, and AND chains of them; a literal on
    /// either side makes ExtractColumnName return null and the whole pattern fail.
    /// </summary>
    private static TableColumnConstraint? ResolveMultiColumnPattern(Expression expr)
    {
        if (expr is not BinaryExpression bin)
            return null;

        // Both halves must resolve, otherwise the AND as a whole yields nothing.
        if (bin.OperatorType == OperatorType.And)
        {
            var leftConstraint = ResolveMultiColumnPattern(bin.LeftExpression);
            var rightConstraint = ResolveMultiColumnPattern(bin.RightExpression);

            if (leftConstraint == null || rightConstraint == null)
                return null;

            // Same target column on both sides, e.g. B >= A AND B <= C gives {B, MinColumnRef A,
            // MaxColumnRef C}; when both halves set the same reference, the right half's value
            // wins.
            if (leftConstraint.ColumnName.Equals(rightConstraint.ColumnName))
            {
                var merged = new TableColumnConstraint { ColumnName = leftConstraint.ColumnName };
                if (leftConstraint.MinColumnRef != null) { merged.MinColumnRef = leftConstraint.MinColumnRef; merged.MinColumnRefOffsetDays = leftConstraint.MinColumnRefOffsetDays; }
                if (leftConstraint.MaxColumnRef != null) merged.MaxColumnRef = leftConstraint.MaxColumnRef;
                if (rightConstraint.MinColumnRef != null) { merged.MinColumnRef = rightConstraint.MinColumnRef; merged.MinColumnRefOffsetDays = rightConstraint.MinColumnRefOffsetDays; }
                if (rightConstraint.MaxColumnRef != null) merged.MaxColumnRef = rightConstraint.MaxColumnRef;
                return merged.HasConstraint ? merged : null;
            }

            // Chains through a middle column: A <= B AND B <= C gives left {A, Max B} and right
            // {B, Max C}, so the result targets B with Min A and Max C.
            if (leftConstraint.MaxColumnRef != null && leftConstraint.MaxColumnRef.Equals(rightConstraint.ColumnName.Name, StringComparison.OrdinalIgnoreCase))
                return new TableColumnConstraint { ColumnName = rightConstraint.ColumnName, MinColumnRef = leftConstraint.ColumnName.Name, MaxColumnRef = rightConstraint.MaxColumnRef };
            // The same chain written in the other order, B <= C AND A <= B, reaches the same
            // result by this mirrored check.
            if (rightConstraint.MaxColumnRef != null && rightConstraint.MaxColumnRef.Equals(leftConstraint.ColumnName.Name, StringComparison.OrdinalIgnoreCase))
                return new TableColumnConstraint { ColumnName = leftConstraint.ColumnName, MinColumnRef = rightConstraint.ColumnName.Name, MaxColumnRef = leftConstraint.MaxColumnRef };

            // Two columns bounding a shared third: A <= B AND C >= B gives left {A, Max B} and
            // right {C, Min B}, so the result targets B with Min A and Max C, its name rebuilt
            // from the bare string.
            if (leftConstraint.MaxColumnRef != null && rightConstraint.MinColumnRef != null && leftConstraint.MaxColumnRef.Equals(rightConstraint.MinColumnRef, StringComparison.OrdinalIgnoreCase))
                return new TableColumnConstraint { ColumnName = new QualifiedName(leftConstraint.MaxColumnRef, false), MinColumnRef = leftConstraint.ColumnName.Name, MaxColumnRef = rightConstraint.ColumnName.Name };

            // Unrelated pairs such as A < B AND C < D produce no constraint.
            return null;
        }

        if (bin.OperatorType is OperatorType.Equality or OperatorType.Inequality
            or OperatorType.GreaterThan or OperatorType.GreaterThanOrEqual
            or OperatorType.LessThan or OperatorType.LessThanOrEqual
            or OperatorType.NotGreaterThan or OperatorType.NotLessThan)
        {
            // Both operands must be plain column references for a column-to-column bound.
            var leftQn = ExtractColumnName(bin.LeftExpression);
            var rightQn = ExtractColumnName(bin.RightExpression);

            if (leftQn == null || rightQn == null)
                return null;

            if (bin.OperatorType == OperatorType.Inequality)
                return new TableColumnConstraint { ColumnName = leftQn, NotEqualColumnRef = rightQn.Name };

            // The constraint always targets the left column. A > B records Min B with offset 1, A
            // >= B records offset 0, and A < B or A <= B record Max B without an offset.
            var isLowerBound = bin.OperatorType is OperatorType.GreaterThan or OperatorType.GreaterThanOrEqual or OperatorType.NotLessThan;
            var isStrict = bin.OperatorType is OperatorType.GreaterThan or OperatorType.LessThan;

            var con = new TableColumnConstraint { ColumnName = leftQn };
            if (isLowerBound)
            {
                con.MinColumnRef = rightQn.Name;
                // A strict lower bound is stored as an offset of 1 from the referenced column; an
                // inclusive one uses 0.
                con.MinColumnRefOffsetDays = isStrict ? 1 : 0;
            }
            else
            {
                con.MaxColumnRef = rightQn.Name;
                if (bin.OperatorType == OperatorType.Equality)
                {
                    con.MinColumnRef = rightQn.Name;
                    con.MinColumnRefOffsetDays = 0;
                }
            }
            return con;
        }

        return null;
    }

    /// <summary>
    /// Collects distinct column references into a set; exactly one means the whole check can be
    /// resolved against that column, while zero or several give null.
    /// </summary>
    private static QualifiedName? FindImplicitColumn(Expression expr)
    {
        var columns = new HashSet<QualifiedName>();
        CollectColumnNames(expr, columns);
        return columns.Count == 1 ? columns.First() : null;
    }

    /// <summary>
    /// Returns null for nodes without a name or of any other kind, which makes
    /// ResolveMultiColumnPattern give up on that comparison.
    /// </summary>
    private static QualifiedName? ExtractColumnName(Expression expr) =>
        expr switch
        {
            Identifier { Name: not null } id => id.FullName2.AsQualified(),
            FullName { Obj.Name: not null } fn => fn.FullName2.AsQualified(),
            _ => null
        };

    /// <summary>
    /// Visits only where the tested column can sit: IN, BETWEEN and LIKE walk just their tested
    /// expression, not their value lists or bounds. Functions walk every parameter, so LEN(col)
    /// contributes col. Other node types add nothing.
    /// </summary>
    private static void CollectColumnNames(Expression expr, HashSet<QualifiedName> columns)
    {
        switch (expr)
        {
            case Identifier id:
                columns.Add((QualifiedName)id.FullName2);
                break;
            case FullName fn:
                columns.Add((QualifiedName)fn.FullName2);
                break;
            case BinaryExpression bin:
                CollectColumnNames(bin.LeftExpression, columns);
                CollectColumnNames(bin.RightExpression, columns);
                break;
            case InPredicate inPred:
                CollectColumnNames(inPred.Expression, columns);
                break;
            case BetweenExpression between:
                CollectColumnNames(between.Expression, columns);
                break;
            case LikeExpression like:
                CollectColumnNames(like.Expression, columns);
                break;
            // Functions with no parameters match no case and are skipped.
            case StandardFunctionExpression func when func.Parameters != null && func.Parameters.Length > 0:
                foreach (var param in func.Parameters)
                {
                    if (param.Expression != null)
                        CollectColumnNames(param.Expression, columns);
                }
                break;
        }
    }

    /// <summary>
    /// Dispatches by node kind; false means the shape is unsupported, and callers then discard
    /// whatever was written into c.
    /// </summary>
    private static bool TryMapExpression(Expression expr, QualifiedName columnName, TableColumnConstraint c) =>
        expr switch
        {
            BinaryExpression bin => TryMapBinary(bin, columnName, c),
            InPredicate inPred => TryMapInPredicate(inPred, columnName, c),
            BetweenExpression between => TryMapBetween(between, columnName, c),
            LikeExpression like => TryMapLike(like, columnName, c),
            _ => false
        };

    /// <summary>
    /// NOT LIKE and non-literal patterns are rejected. Trim strips every leading and trailing
    /// apostrophe, so the literal 'AB%' is stored as AB%.
    /// </summary>
    private static bool TryMapLike(LikeExpression like, QualifiedName columnName, TableColumnConstraint c)
    {
        if (like.Not) return false;
        if (!IsColumnExpression(like.Expression, columnName)) return false;
        if (like.Pattern is not StringLiteral patternLit) return false;

        c.LikePattern = patternLit.ValueText.Trim('\'');
        return true;
    }

    /// <summary>
    /// Only AND, OR and the ordering and equality operators are routed; every other operator
    /// returns false.
    /// </summary>
    private static bool TryMapBinary(BinaryExpression bin, QualifiedName columnName, TableColumnConstraint c) =>
        bin.OperatorType switch
        {
            OperatorType.And => TryMapAnd(bin, columnName, c),
            OperatorType.Or => TryMapOr(bin, columnName, c),
            OperatorType.Equality
                or OperatorType.GreaterThan
                or OperatorType.LessThan
                or OperatorType.GreaterThanOrEqual
                or OperatorType.LessThanOrEqual
                or OperatorType.NotGreaterThan
                or OperatorType.NotLessThan => TryMapComparison(bin, columnName, c),
            _ => false
        };

    private static bool TryMapBetween(BetweenExpression between, QualifiedName columnName, TableColumnConstraint c)
    {
        // NOT BETWEEN is rejected because it describes two disjoint ranges, which a single min and
        // max cannot express.
        if (between.Negated) return false;

        // LEN(col) BETWEEN 2 AND 50
        if (IsLenFunction(between.Expression, columnName))
        {
            if (TryGetNumeric(between.LeftExpression, out var minLen) &&
                TryGetNumeric(between.RightExpression, out var maxLen))
            {
                // Casting to int truncates fractional bounds, so 2.9 becomes a length of 2.
                c.MinLength = (int)minLen;
                c.MaxLength = (int)maxLen;
                return true;
            }
            return false;
        }

        // col BETWEEN '2020-01-01' AND '2025-12-31'
        if (IsColumnExpression(between.Expression, columnName))
        {
            // Dates are tried before numbers, so bounds that both parse as dates give an inclusive
            // date range; if only one end parses, the numeric attempt follows.
            if (TryGetDate(between.LeftExpression, out var minDate) &&
                TryGetDate(between.RightExpression, out var maxDate))
            {
                c.MinDate = minDate; c.MinDateInclusive = true;
                c.MaxDate = maxDate; c.MaxDateInclusive = true;
                return true;
            }

            // For example, col BETWEEN 1 AND 10 gives MinNumeric 1 and MaxNumeric 10, both
            // inclusive as BETWEEN requires.
            if (TryGetNumeric(between.LeftExpression, out var minNum) &&
                TryGetNumeric(between.RightExpression, out var maxNum))
            {
                c.MinNumeric = minNum; c.MinInclusive = true;
                c.MaxNumeric = maxNum; c.MaxInclusive = true;
                return true;
            }
        }

        return false;
    }

    private static bool TryMapAnd(BinaryExpression bin, QualifiedName columnName, TableColumnConstraint c)
    {
        // The whole AND is rejected when either side mentions a column other than columnName, as
        // ContainsColumnReference reports.
        if (ContainsColumnReference(bin.LeftExpression, columnName) ||
            ContainsColumnReference(bin.RightExpression, columnName))
        {
            return false;
        }

        // Each side maps into its own object so MergeBounds can compare the bounds instead of one
        // side overwriting the other.
        var left = new TableColumnConstraint { ColumnName = columnName };
        var right = new TableColumnConstraint { ColumnName = columnName };

        var leftOk = TryMapExpression(bin.LeftExpression, columnName, left);
        var rightOk = TryMapExpression(bin.RightExpression, columnName, right);

        // One mappable side is enough; an unmappable side is dropped. col >= 1 AND col < 10 merges
        // into Min 1 inclusive and Max 10 exclusive.
        if (!leftOk && !rightOk) return false;

        if (leftOk) MergeBounds(c, left);
        if (rightOk) MergeBounds(c, right);

        return true;
    }

    /// <summary>
    /// OR needs both sides mapped, and only discrete value lists survive the union. col = 1 OR col
    /// = 2 gives AllowedNumeric [1, 2]; duplicates are kept, so col = 1 OR col = 1 gives [1, 1].
    /// </summary>
    private static bool TryMapOr(BinaryExpression bin, QualifiedName columnName, TableColumnConstraint c)
    {
        if (ContainsColumnReference(bin.LeftExpression, columnName) ||
            ContainsColumnReference(bin.RightExpression, columnName))
        {
            return false;
        }

        var left = new TableColumnConstraint { ColumnName = columnName };
        var right = new TableColumnConstraint { ColumnName = columnName };

        if (!TryMapExpression(bin.LeftExpression, columnName, left) ||
            !TryMapExpression(bin.RightExpression, columnName, right))
            return false;

        // Missing lists count as empty so the spreads below work on every combination.
        var leftNum = left.AllowedNumeric ?? [];
        var rightNum = right.AllowedNumeric ?? [];
        var leftStr = left.AllowedStrings ?? [];
        var rightStr = right.AllowedStrings ?? [];
        var leftDt = left.AllowedDates ?? [];
        var rightDt = right.AllowedDates ?? [];

        if (leftNum.Length > 0 || rightNum.Length > 0)
            c.AllowedNumeric = [.. leftNum, .. rightNum];

        if (leftStr.Length > 0 || rightStr.Length > 0)
            c.AllowedStrings = [.. leftStr, .. rightStr];

        if (leftDt.Length > 0 || rightDt.Length > 0)
            c.AllowedDates = [.. leftDt, .. rightDt];

        // Ranges from either side are not carried over, so col > 5 OR col < 0 leaves c without
        // values, and the result rests on HasConstraint.
        return c.HasConstraint;
    }

    /// <summary>
    /// Handles three shapes: LEN(col) OP number, col OP value, and value OP col.
    /// </summary>
    private static bool TryMapComparison(BinaryExpression bin, QualifiedName columnName, TableColumnConstraint c)
    {
        var (left, right, op) = (bin.LeftExpression, bin.RightExpression, bin.OperatorType);

        // LEN is recognised only on the left; the flip below never applies to it, so 3 < LEN(col)
        // does not map.
        if (IsLenFunction(left, columnName) && IsValueExpression(right))
        {
            if (!TryGetNumeric(right, out var lenVal))
                return false;

            // Truncates a fractional length, so 4.5 becomes 4.
            var len = (int)lenVal;
            switch (op)
            {
                case OperatorType.GreaterThan:
                    // Strict length bounds become inclusive by one: LEN(col) > 3 gives MinLength
                    // 4, and LEN(col) < 10 gives MaxLength 9.
                    c.MinLength = len + 1;
                    return true;
                case OperatorType.GreaterThanOrEqual or OperatorType.NotLessThan:
                    c.MinLength = len;
                    return true;
                case OperatorType.LessThan:
                    c.MaxLength = len - 1;
                    return true;
                case OperatorType.LessThanOrEqual or OperatorType.NotGreaterThan:
                    c.MaxLength = len;
                    return true;
                case OperatorType.Equality:
                    // Equality pins the length exactly: LEN(col) = 5 sets both MinLength and
                    // MaxLength to 5.
                    c.MinLength = c.MaxLength = len;
                    return true;
                case OperatorType.Inequality:
                    if (right is StringLiteral lenStrLit)
                    {
                        c.NotEqualString = lenStrLit.ValueText.Trim('\'');
                        return true;
                    }
                    if (TryGetNumeric(right, out var notEqualVal))
                    {
                        c.NotEqualNumeric = notEqualVal;
                        return true;
                    }
                    return false;
                default:
                    return false;
            }
        }

        // Flip: value OP col → col FLIP(OP) value
        if (IsColumnExpression(right, columnName) && IsValueExpression(left))
        {
            (left, right) = (right, left);
            // For example, 5 < col becomes col > 5 and later MinNumeric 5, exclusive; Equality
            // passes through unchanged.
            op = FlipOperator(op);
        }

        // After any flip the column must be on the left and a constant on the right;
        // column-to-column comparisons stop here.
        if (!IsColumnExpression(left, columnName) || !IsValueExpression(right))
            return false;

        // String comparison (col = 'value')
        if (right is StringLiteral strLit)
        {
            // A string literal maps only under equality; any other operator against it gives no
            // constraint.
            if (op == OperatorType.Equality)
                c.AllowedStrings = [strLit.ValueText.Trim('\'')];

            return op == OperatorType.Equality;
        }

        // Date comparison
        if (TryGetDate(right, out var dateVal))
        {
            // Dates are tried before numbers, so a constant that parses as a date becomes a date
            // bound.
            ApplyDateBound(op, dateVal, c);
            return true;
        }

        // Numeric comparison
        if (TryGetNumeric(right, out var numVal))
        {
            ApplyNumericBound(op, numVal, c);
            return true;
        }

        return false;
    }

    /// <summary>
    /// Each bound carries its inclusivity flag, e.g. col &lt; 10 sets MaxNumeric 10 with
    /// MaxInclusive false. Operators not listed leave c untouched.
    /// </summary>
    private static void ApplyNumericBound(OperatorType op, double val, TableColumnConstraint c)
    {
        switch (op)
        {
            case OperatorType.Equality:
                c.AllowedNumeric = [val];
                break;
            case OperatorType.GreaterThan:
                c.MinNumeric = val;
                c.MinInclusive = false;
                break;
            case OperatorType.GreaterThanOrEqual or OperatorType.NotLessThan:
                c.MinNumeric = val;
                c.MinInclusive = true;
                break;
            case OperatorType.LessThan:
                c.MaxNumeric = val;
                c.MaxInclusive = false;
                break;
            case OperatorType.LessThanOrEqual or OperatorType.NotGreaterThan:
                c.MaxNumeric = val;
                c.MaxInclusive = true;
                break;
                // Inequality is unsupported for numeric columns; fall back to no constraint.
        }
    }

    /// <summary>
    /// Mirrors ApplyNumericBound for DateTime values, including the exclusive flags for strict
    /// comparisons.
    /// </summary>
    private static void ApplyDateBound(OperatorType op, DateTime val, TableColumnConstraint c)
    {
        switch (op)
        {
            case OperatorType.Equality:
                c.AllowedDates = [val];
                break;
            case OperatorType.GreaterThan:
                c.MinDate = val;
                c.MinDateInclusive = false;
                break;
            case OperatorType.GreaterThanOrEqual or OperatorType.NotLessThan:
                c.MinDate = val;
                c.MinDateInclusive = true;
                break;
            case OperatorType.LessThan:
                c.MaxDate = val;
                c.MaxDateInclusive = false;
                break;
            case OperatorType.LessThanOrEqual or OperatorType.NotGreaterThan:
                c.MaxDate = val;
                c.MaxDateInclusive = true;
                break;
                // Inequality is unsupported for date columns; fall back to no constraint.
        }
    }

    private static bool TryMapInPredicate(InPredicate inPred, QualifiedName columnName, TableColumnConstraint c)
    {
        // IN with a subquery and NOT IN are rejected, since neither is a fixed list of allowed
        // values.
        if (inPred.InQuery != null || inPred.Not)
            return false;

        if (!IsColumnExpression(inPred.Expression, columnName))
            return false;

        var exprs = inPred.InExpressions;
        // An empty or missing list gives no constraint.
        if (exprs == null || exprs.Length == 0)
            return false;

        var nums = new List<double>();
        var strs = new List<string>();
        var dates = new List<DateTime>();

        // Each element is classified in order as string literal, date, then number, so mixed lists
        // fill several arrays; col IN ('A', 'B') gives AllowedStrings [A, B]. One unrecognised
        // element rejects the whole list.
        foreach (var e in exprs)
        {
            if (e is StringLiteral strLit)
                strs.Add(strLit.ValueText.Trim('\''));
            else if (TryGetDate(e, out var dt))
                dates.Add(dt);
            else if (TryGetNumeric(e, out var num))
                nums.Add(num);
            else
                return false;
        }

        if (nums.Count > 0) c.AllowedNumeric = nums.ToArray();
        if (strs.Count > 0) c.AllowedStrings = strs.ToArray();
        if (dates.Count > 0) c.AllowedDates = dates.ToArray();

        return true;
    }

    /// <summary>
    /// Exact equality of FullName2 against the target; anything other than an identifier or name,
    /// such as a function call, does not count as the column.
    /// </summary>
    private static bool IsColumnExpression(Expression expr, QualifiedName columnName) =>
        expr switch
        {
            Identifier id => id.FullName2.Equals(columnName),
            FullName fn => fn.FullName2.Equals(columnName),
            _ => false
        };

    /// <summary>
    /// Only constants, date literals and LIKE nodes count as comparison values; column references
    /// do not.
    /// </summary>
    private static bool IsValueExpression(Expression expr) =>
        expr is ConstantExpression or DateLiteral or LikeExpression;

    /// <summary>
    /// Integer literals pass through decimal before becoming double. Other constants are parsed
    /// after trimming apostrophes, so '42' gives 42; double.TryParse uses the current culture.
    /// </summary>
    private static bool TryGetNumeric(Expression expr, out double value)
    {
        switch (expr)
        {
            case IntegerLiteral il:
                value = (double)il.AsDecimal(); return true;
            case RealLiteral rl:
                value = rl.AsDouble(); return true;
            case ConstantExpression ce when double.TryParse(ce.ValueText.Trim('\''), out value):
                return true;
            default:
                value = 0; return false;
        }
    }

    /// <summary>
    /// Checks three sources in order: the inner literal of a DateLiteral, a string literal, then
    /// any constant. Each is parsed with apostrophes trimmed, using DateTime.TryParse and the
    /// current culture.
    /// </summary>
    private static bool TryGetDate(Expression expr, out DateTime value)
    {
        if (expr is DateLiteral dl && DateTime.TryParse(dl.Literal.ValueText.Trim('\''), out value))
            return true;

        if (expr is StringLiteral sl && DateTime.TryParse(sl.ValueText.Trim('\''), out value))
            return true;

        if (expr is ConstantExpression ce && !double.TryParse(ce.ValueText.Trim('\''), out _) && DateTime.TryParse(ce.ValueText.Trim('\''), out value))
            return true;

        value = default;
        return false;
    }

    /// <summary>
    /// Returns true only when some identifier or name differs from columnName; references to
    /// columnName itself and all constants give false. Function calls fall to the default and are
    /// not searched.
    /// </summary>
    private static bool ContainsColumnReference(Expression expr, QualifiedName columnName) =>
        expr switch
        {
            Identifier id => !id.FullName2.Equals(columnName),
            FullName fn => !fn.FullName2.Equals(columnName),
            BinaryExpression bin => ContainsColumnReference(bin.LeftExpression, columnName)
                                    || ContainsColumnReference(bin.RightExpression, columnName),
            InPredicate inPred => inPred.InExpressions is not null
                                  && inPred.InExpressions.Any(e => ContainsColumnReference(e, columnName)),
            BetweenExpression between => ContainsColumnReference(between.LeftExpression, columnName)
                                         || ContainsColumnReference(between.RightExpression, columnName),
            LikeExpression like => ContainsColumnReference(like.Expression, columnName),
            ConstantExpression => false,
            DateLiteral => false,
            _ => false
        };

    /// <summary>
    /// Mirrors an ordering comparison when its operands swap sides; Equality and every other
    /// operator come back unchanged.
    /// </summary>
    private static OperatorType FlipOperator(OperatorType op) =>
        op switch
        {
            OperatorType.GreaterThan => OperatorType.LessThan,
            OperatorType.GreaterThanOrEqual => OperatorType.LessThanOrEqual,
            OperatorType.LessThan => OperatorType.GreaterThan,
            OperatorType.LessThanOrEqual => OperatorType.GreaterThanOrEqual,
            OperatorType.NotGreaterThan => OperatorType.NotLessThan,
            OperatorType.NotLessThan => OperatorType.NotGreaterThan,
            _ => op
        };

    /// <summary>
    /// Tightens target with source, keeping the larger minimum and the smaller maximum. The
    /// inclusivity flag travels with the winning bound: target min 1 inclusive plus source &gt; 3
    /// gives min 3 exclusive. Ties keep target's flag.
    /// </summary>
    private static void MergeBounds(TableColumnConstraint target, TableColumnConstraint source)
    {
        if (source.MinNumeric.HasValue)
        {
            if (!target.MinNumeric.HasValue || source.MinNumeric > target.MinNumeric)
            {
                target.MinNumeric = source.MinNumeric;
                target.MinInclusive = source.MinInclusive;
            }
        }

        if (source.MaxNumeric.HasValue)
        {
            if (!target.MaxNumeric.HasValue || source.MaxNumeric < target.MaxNumeric)
            {
                target.MaxNumeric = source.MaxNumeric;
                target.MaxInclusive = source.MaxInclusive;
            }
        }

        // Value lists and column references are not intersected; a non-empty list from source
        // replaces target's.
        if (source.AllowedNumeric?.Length > 0)
            target.AllowedNumeric = source.AllowedNumeric;

        // Column references carry over from source to target
        if (source.MinColumnRef != null)
            target.MinColumnRef = source.MinColumnRef;
        if (source.MaxColumnRef != null)
            target.MaxColumnRef = source.MaxColumnRef;

        if (source.AllowedStrings?.Length > 0)
            target.AllowedStrings = source.AllowedStrings;

        // Dates follow the same rule as numbers: the later minimum wins, and its inclusivity is
        // copied along with it.
        if (source.MinDate.HasValue)
        {
            if (!target.MinDate.HasValue || source.MinDate > target.MinDate)
            {
                target.MinDate = source.MinDate;
                target.MinDateInclusive = source.MinDateInclusive;
            }
        }

        // The earlier maximum date wins, together with its inclusivity flag.
        if (source.MaxDate.HasValue)
        {
            if (!target.MaxDate.HasValue || source.MaxDate < target.MaxDate)
            {
                target.MaxDate = source.MaxDate;
                target.MaxDateInclusive = source.MaxDateInclusive;
            }
        }

        if (source.AllowedDates?.Length > 0)
            target.AllowedDates = source.AllowedDates;

        if (source.MinLength != null && (target.MinLength == null || source.MinLength > target.MinLength))
            target.MinLength = source.MinLength;
        if (source.MaxLength != null && (target.MaxLength == null || source.MaxLength < target.MaxLength))
            target.MaxLength = source.MaxLength;
        if (source.LikePattern != null)
            target.LikePattern = source.LikePattern;
    }

    /// <summary>
    /// Matches LEN or LENGTH, case-insensitively, with exactly one argument that is the column
    /// itself. LEN(UPPER(col)) and two-argument calls do not count.
    /// </summary>
    private static bool IsLenFunction(Expression expr, QualifiedName columnName)
    {
        if (expr is not StandardFunctionExpression func)
            return false;

        if (!func.Name.Obj.Name.Equals("LEN", StringComparison.OrdinalIgnoreCase) &&
            !func.Name.Obj.Name.Equals("LENGTH", StringComparison.OrdinalIgnoreCase))
            return false;

        if (func.Parameters == null || func.Parameters.Length != 1)
            return false;

        return IsColumnExpression(func.Parameters[0].Expression, columnName);
    }
}
