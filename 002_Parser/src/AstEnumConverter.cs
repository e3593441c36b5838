/*
 * Converts enum values one for one between the shared Omni kinds and the T-SQL kinds for
 * assignment operators, fetch modes, full-text search functions and referential actions. Each
 * method is a switch expression that lists every member it knows. Any value outside that list,
 * such as an integer cast to the enum, throws ArgumentOutOfRangeException naming the parameter and
 * the value. Paired methods are inverses, so a listed value converted one way and back comes out
 * unchanged.
 */
using System;
using Parser.TSQL.Base;

internal static class AstEnumConverter
{
    /// <summary>
    /// Members map by matching names, e.g. Omni AdditionAssignment becomes T-SQL
    /// AdditionAssignment; Invalid is an ordinary arm and passes through rather than throwing.
    /// </summary>
    internal static AssignmentOperatorType ToTSqlAssignmentOperatorType(Parser.Omni.AssignmentOperatorType type)
    {
        return type switch
        {
            Parser.Omni.AssignmentOperatorType.Invalid => AssignmentOperatorType.Invalid,
            Parser.Omni.AssignmentOperatorType.Assignment => AssignmentOperatorType.Assignment,
            Parser.Omni.AssignmentOperatorType.AdditionAssignment => AssignmentOperatorType.AdditionAssignment,
            Parser.Omni.AssignmentOperatorType.SubtractionAssignment => AssignmentOperatorType.SubtractionAssignment,
            Parser.Omni.AssignmentOperatorType.MultiplicationAssignment => AssignmentOperatorType.MultiplicationAssignment,
            Parser.Omni.AssignmentOperatorType.DivisionAssignment => AssignmentOperatorType.DivisionAssignment,
            Parser.Omni.AssignmentOperatorType.ModuloAssignment => AssignmentOperatorType.ModuloAssignment,
            Parser.Omni.AssignmentOperatorType.AndAssignment => AssignmentOperatorType.AndAssignment,
            Parser.Omni.AssignmentOperatorType.XorAssignment => AssignmentOperatorType.XorAssignment,
            Parser.Omni.AssignmentOperatorType.OrAssignment => AssignmentOperatorType.OrAssignment,
            _ => throw new ArgumentOutOfRangeException(nameof(type), type, null)
        };
    }
    /// <summary>
    /// Inverse of ToTSqlAssignmentOperatorType with the same ten arms, so a new operator member
    /// must be added to both switches or the missing direction throws.
    /// </summary>
    internal static Parser.Omni.AssignmentOperatorType ToOmniAssignmentOperatorType(AssignmentOperatorType type)
    {
        return type switch
        {
            AssignmentOperatorType.Invalid => Parser.Omni.AssignmentOperatorType.Invalid,
            AssignmentOperatorType.Assignment => Parser.Omni.AssignmentOperatorType.Assignment,
            AssignmentOperatorType.AdditionAssignment => Parser.Omni.AssignmentOperatorType.AdditionAssignment,
            AssignmentOperatorType.SubtractionAssignment => Parser.Omni.AssignmentOperatorType.SubtractionAssignment,
            AssignmentOperatorType.MultiplicationAssignment => Parser.Omni.AssignmentOperatorType.MultiplicationAssignment,
            AssignmentOperatorType.DivisionAssignment => Parser.Omni.AssignmentOperatorType.DivisionAssignment,
            AssignmentOperatorType.ModuloAssignment => Parser.Omni.AssignmentOperatorType.ModuloAssignment,
            AssignmentOperatorType.AndAssignment => Parser.Omni.AssignmentOperatorType.AndAssignment,
            AssignmentOperatorType.XorAssignment => Parser.Omni.AssignmentOperatorType.XorAssignment,
            AssignmentOperatorType.OrAssignment => Parser.Omni.AssignmentOperatorType.OrAssignment,
            _ => throw new ArgumentOutOfRangeException(nameof(type), type, null)
        };
    }

    /// <summary>
    /// Only the T-SQL to Omni direction of fetch modes is here (AstConverter.ToTsqlFetchMode goes
    /// back); Unspecified maps to Unspecified rather than throwing, so an unset mode still converts.
    /// </summary>
    internal static Parser.Omni.FetchMode ToOmniFetchMode(Parser.TSQL.Base.FetchMode mode)
    {
        // Members are matched by name, not numeric value, so the two enums may number their
        // members differently without changing the result.
        return mode switch
        {
            Parser.TSQL.Base.FetchMode.Unspecified => Parser.Omni.FetchMode.Unspecified,
            Parser.TSQL.Base.FetchMode.Next => Parser.Omni.FetchMode.Next,
            Parser.TSQL.Base.FetchMode.Prior => Parser.Omni.FetchMode.Prior,
            Parser.TSQL.Base.FetchMode.First => Parser.Omni.FetchMode.First,
            Parser.TSQL.Base.FetchMode.Last => Parser.Omni.FetchMode.Last,
            Parser.TSQL.Base.FetchMode.Absolute => Parser.Omni.FetchMode.Absolute,
            Parser.TSQL.Base.FetchMode.Relative => Parser.Omni.FetchMode.Relative,
            _ => throw new ArgumentOutOfRangeException(nameof(mode), mode, null)
        };
    }

    /// <summary>
    /// Besides Invalid, only FreeTextTable and ContainsTable are recognised; any other Omni value
    /// throws, so a new full-text function kind needs an arm here and in
    /// ToOmniFullTextSearchFunctionType.
    /// </summary>
    internal static FullTextSearchFunctionType ToTSqlFullTextSearchFunctionType(Parser.Omni.FullTextSearchFunctionType mode)
    {
        return mode switch
        {
            Parser.Omni.FullTextSearchFunctionType.Invalid => FullTextSearchFunctionType.Invalid,
            Parser.Omni.FullTextSearchFunctionType.FreeTextTable => FullTextSearchFunctionType.FreeTextTable,
            Parser.Omni.FullTextSearchFunctionType.ContainsTable => FullTextSearchFunctionType.ContainsTable,
            _ => throw new ArgumentOutOfRangeException(nameof(mode), mode, null)
        };
    }
    internal static Parser.Omni.FullTextSearchFunctionType ToOmniFullTextSearchFunctionType(FullTextSearchFunctionType mode)
    {
        // A T-SQL value without an arm throws instead of falling back to Invalid, so callers get
        // an error rather than a silent default.
        return mode switch
        {
            FullTextSearchFunctionType.Invalid => Parser.Omni.FullTextSearchFunctionType.Invalid,
            FullTextSearchFunctionType.FreeTextTable => Parser.Omni.FullTextSearchFunctionType.FreeTextTable,
            FullTextSearchFunctionType.ContainsTable => Parser.Omni.FullTextSearchFunctionType.ContainsTable,
            _ => throw new ArgumentOutOfRangeException(nameof(mode), mode, null)
        };
    }
    /// <summary>
    /// This is the one mapping whose names differ: Omni NotSpecified becomes T-SQL Undefined.
    /// NoAction stays a separate member, so an unstated action is kept apart from an explicit NO
    /// ACTION. Cascade, SetNull and SetDefault keep their names.
    /// </summary>
    internal static Parser.TSQL.Base.ForeignKeyAction ToTSqlForeignKeyAction(Parser.Omni.ReferentialActionType type)
    {
        return type switch
        {
            Parser.Omni.ReferentialActionType.Invalid => Parser.TSQL.Base.ForeignKeyAction.Invalid,
            Parser.Omni.ReferentialActionType.NotSpecified => Parser.TSQL.Base.ForeignKeyAction.Undefined,
            Parser.Omni.ReferentialActionType.NoAction => Parser.TSQL.Base.ForeignKeyAction.NoAction,
            Parser.Omni.ReferentialActionType.Cascade => Parser.TSQL.Base.ForeignKeyAction.Cascade,
            Parser.Omni.ReferentialActionType.SetNull => Parser.TSQL.Base.ForeignKeyAction.SetNull,
            Parser.Omni.ReferentialActionType.SetDefault => Parser.TSQL.Base.ForeignKeyAction.SetDefault,
            _ => throw new ArgumentOutOfRangeException(nameof(type), type, null)
        };
    }

    /// <summary>
    /// Reverse of ToTSqlForeignKeyAction; for example Undefined goes to NotSpecified, and passing
    /// that back through ToTSqlForeignKeyAction yields Undefined again.
    /// </summary>
    internal static Parser.Omni.ReferentialActionType ToOmniReferentialActionType(Parser.TSQL.Base.ForeignKeyAction type)
    {
        return type switch
        {
            Parser.TSQL.Base.ForeignKeyAction.Invalid => Parser.Omni.ReferentialActionType.Invalid,
            Parser.TSQL.Base.ForeignKeyAction.Undefined => Parser.Omni.ReferentialActionType.NotSpecified,
            Parser.TSQL.Base.ForeignKeyAction.NoAction => Parser.Omni.ReferentialActionType.NoAction,
            Parser.TSQL.Base.ForeignKeyAction.Cascade => Parser.Omni.ReferentialActionType.Cascade,
            Parser.TSQL.Base.ForeignKeyAction.SetNull => Parser.Omni.ReferentialActionType.SetNull,
            Parser.TSQL.Base.ForeignKeyAction.SetDefault => Parser.Omni.ReferentialActionType.SetDefault,
            _ => throw new ArgumentOutOfRangeException(nameof(type), type, null)
        };
    }
}
