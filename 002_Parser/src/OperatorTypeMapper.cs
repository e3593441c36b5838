/*
 * Converts operator, fetch-mode, full-text function and referential-action enums between the T-SQL
 * parser's own types and the dialect-neutral Omni model, using one switch per direction. Each
 * switch names every member it accepts and throws ArgumentOutOfRangeException, carrying the
 * offending value, for anything else, such as an integer cast to the enum. Assignment operators,
 * full-text functions and referential actions convert both ways and round-trip exactly, while
 * fetch mode converts only toward Omni.
 */
using MsOmni = Parser.Omni;
using Parser.TSQL.Base;

/// <summary>
/// Holds no state, so every method is a pure lookup whose result depends only on its argument.
/// </summary>
internal static class OperatorTypeMapper
{
    /// <summary>
    /// Maps each assignment operator to the Omni member of the same name, so AdditionAssignment
    /// stays AdditionAssignment; Invalid passes through as Invalid instead of throwing.
    /// </summary>
    internal static MsOmni.AssignmentOperatorType ToOmniAssignmentOperator(AssignmentOperatorType assignmentOperatorType)
    {
        // The discard arm is needed because a C# enum can hold any value of its underlying type;
        // without it the compiler warns, and an unlisted value would raise
        // SwitchExpressionException instead of the argument exception with the parameter name.
        MsOmni.AssignmentOperatorType result = assignmentOperatorType switch
        {
            AssignmentOperatorType.Invalid => MsOmni.AssignmentOperatorType.Invalid,
            AssignmentOperatorType.Assignment => MsOmni.AssignmentOperatorType.Assignment,
            AssignmentOperatorType.AdditionAssignment => MsOmni.AssignmentOperatorType.AdditionAssignment,
            AssignmentOperatorType.SubtractionAssignment => MsOmni.AssignmentOperatorType.SubtractionAssignment,
            AssignmentOperatorType.MultiplicationAssignment => MsOmni.AssignmentOperatorType.MultiplicationAssignment,
            AssignmentOperatorType.DivisionAssignment => MsOmni.AssignmentOperatorType.DivisionAssignment,
            AssignmentOperatorType.ModuloAssignment => MsOmni.AssignmentOperatorType.ModuloAssignment,
            AssignmentOperatorType.AndAssignment => MsOmni.AssignmentOperatorType.AndAssignment,
            AssignmentOperatorType.XorAssignment => MsOmni.AssignmentOperatorType.XorAssignment,
            AssignmentOperatorType.OrAssignment => MsOmni.AssignmentOperatorType.OrAssignment,
            _ => throw new ArgumentOutOfRangeException(nameof(assignmentOperatorType), assignmentOperatorType, null),
        };

        return result;
    }

    /// <summary>
    /// Inverse of ToOmniAssignmentOperator: passing that method's output in here returns the
    /// original value. For example, XorAssignment goes to Omni XorAssignment and comes back as
    /// XorAssignment.
    /// </summary>
    internal static AssignmentOperatorType ToTsqlAssignmentOperator(
        MsOmni.AssignmentOperatorType semanticAssignmentOperatorType)
    {
        AssignmentOperatorType result = semanticAssignmentOperatorType switch
        {
            MsOmni.AssignmentOperatorType.Invalid => AssignmentOperatorType.Invalid,
            MsOmni.AssignmentOperatorType.Assignment => AssignmentOperatorType.Assignment,
            MsOmni.AssignmentOperatorType.AdditionAssignment => AssignmentOperatorType.AdditionAssignment,
            MsOmni.AssignmentOperatorType.SubtractionAssignment => AssignmentOperatorType.SubtractionAssignment,
            MsOmni.AssignmentOperatorType.MultiplicationAssignment => AssignmentOperatorType
                .MultiplicationAssignment,
            MsOmni.AssignmentOperatorType.DivisionAssignment => AssignmentOperatorType.DivisionAssignment,
            MsOmni.AssignmentOperatorType.ModuloAssignment => AssignmentOperatorType.ModuloAssignment,
            MsOmni.AssignmentOperatorType.AndAssignment => AssignmentOperatorType.AndAssignment,
            MsOmni.AssignmentOperatorType.XorAssignment => AssignmentOperatorType.XorAssignment,
            MsOmni.AssignmentOperatorType.OrAssignment => AssignmentOperatorType.OrAssignment,
            _ => throw new ArgumentOutOfRangeException(nameof(semanticAssignmentOperatorType),
                semanticAssignmentOperatorType, null),
        };

        return result;
    }

    /// <summary>
    /// Converts a fetch direction to Omni. Unspecified maps to Unspecified, so a missing direction
    /// is kept as missing and not replaced by a default such as Next.
    /// </summary>
    internal static MsOmni.FetchMode ToOmniFetchMode(FetchMode FetchMode)
    {
        MsOmni.FetchMode result = FetchMode switch
        {
            FetchMode.Unspecified => MsOmni.FetchMode.Unspecified,
            FetchMode.Next => MsOmni.FetchMode.Next,
            FetchMode.Prior => MsOmni.FetchMode.Prior,
            FetchMode.First => MsOmni.FetchMode.First,
            FetchMode.Last => MsOmni.FetchMode.Last,
            FetchMode.Absolute => MsOmni.FetchMode.Absolute,
            FetchMode.Relative => MsOmni.FetchMode.Relative,
            _ => throw new ArgumentOutOfRangeException(nameof(FetchMode), FetchMode, null),
        };

        return result;
    }

    /// <summary>
    /// Converts Omni to T-SQL for the two table-valued full-text functions. Only FreeTextTable,
    /// ContainsTable and Invalid are accepted; any other Omni value throws.
    /// </summary>
    internal static FullTextSearchFunctionType ToTsqlFullTextSearchFunctionType(
        MsOmni.FullTextSearchFunctionType semanticFullTextSearchFunctionType)
    {
        FullTextSearchFunctionType result = semanticFullTextSearchFunctionType switch
        {
            MsOmni.FullTextSearchFunctionType.Invalid => FullTextSearchFunctionType.Invalid,
            MsOmni.FullTextSearchFunctionType.FreeTextTable => FullTextSearchFunctionType.FreeTextTable,
            MsOmni.FullTextSearchFunctionType.ContainsTable => FullTextSearchFunctionType.ContainsTable,
            _ => throw new ArgumentOutOfRangeException(nameof(semanticFullTextSearchFunctionType),
                semanticFullTextSearchFunctionType, null),
        };

        return result;
    }

    /// <summary>
    /// T-SQL to Omni counterpart of ToTsqlFullTextSearchFunctionType, accepting the same three
    /// members.
    /// </summary>
    internal static MsOmni.FullTextSearchFunctionType ToOmniFullTextSearchFunctionType(
        FullTextSearchFunctionType fullTextSearchFunctionType)
    {
        MsOmni.FullTextSearchFunctionType result = fullTextSearchFunctionType switch
        {
            FullTextSearchFunctionType.Invalid => MsOmni.FullTextSearchFunctionType.Invalid,
            FullTextSearchFunctionType.FreeTextTable => MsOmni.FullTextSearchFunctionType.FreeTextTable,
            FullTextSearchFunctionType.ContainsTable => MsOmni.FullTextSearchFunctionType.ContainsTable,
            _ => throw new ArgumentOutOfRangeException(nameof(fullTextSearchFunctionType), fullTextSearchFunctionType,
                null),
        };

        return result;
    }

    /// <summary>
    /// Converts an Omni referential action to a T-SQL foreign key action. The only name that
    /// differs is NotSpecified, which becomes Undefined; the rest keep their names, so Cascade
    /// stays Cascade.
    /// </summary>
    internal static ForeignKeyAction ToTsqlForeignKeyAction(MsOmni.ReferentialActionType type)
    {
        ForeignKeyAction result = type switch
        {
            MsOmni.ReferentialActionType.Invalid => ForeignKeyAction.Invalid,
            MsOmni.ReferentialActionType.NotSpecified => ForeignKeyAction.Undefined,
            MsOmni.ReferentialActionType.NoAction => ForeignKeyAction.NoAction,
            MsOmni.ReferentialActionType.Cascade => ForeignKeyAction.Cascade,
            MsOmni.ReferentialActionType.SetNull => ForeignKeyAction.SetNull,
            MsOmni.ReferentialActionType.SetDefault => ForeignKeyAction.SetDefault,
            _ => throw new ArgumentOutOfRangeException(nameof(type), type, null),
        };

        return result;
    }

    /// <summary>
    /// Reverse of ToTsqlForeignKeyAction: Undefined goes back to NotSpecified, so an unspecified
    /// action stays distinct from an explicit NoAction in both models.
    /// </summary>
    internal static MsOmni.ReferentialActionType ToOmniReferentialAction(ForeignKeyAction foreignKeyAction)
    {
        MsOmni.ReferentialActionType result = foreignKeyAction switch
        {
            ForeignKeyAction.Invalid => MsOmni.ReferentialActionType.Invalid,
            ForeignKeyAction.Undefined => MsOmni.ReferentialActionType.NotSpecified,
            ForeignKeyAction.NoAction => MsOmni.ReferentialActionType.NoAction,
            ForeignKeyAction.Cascade => MsOmni.ReferentialActionType.Cascade,
            ForeignKeyAction.SetNull => MsOmni.ReferentialActionType.SetNull,
            ForeignKeyAction.SetDefault => MsOmni.ReferentialActionType.SetDefault,
            _ => throw new ArgumentOutOfRangeException(nameof(foreignKeyAction), foreignKeyAction, null),
        };

        return result;
    }
}
