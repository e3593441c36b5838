/*
 * Converts enum values between the TSQL parser's syntax tree and the database-neutral Omni model,
 * using one small switch method per enum pair. It also holds a case-insensitive table that maps
 * function names to their alias targets. Every method is a pure lookup that reads no instance
 * state. A listed member goes to its counterpart, and a null nullable input stays null. Any value
 * the switch does not list, such as a number cast to the enum type, ends in an
 * ArgumentOutOfRangeException that carries the rejected value. Most pairs run in both directions
 * and rename some members along the way, so a value round-trips only where both directions list
 * matching members one-to-one.
 */
using Parser.TSQL;
using Parser.TSQL.Base;
using System;
using System.Collections.Generic;
using System.Text;
using Omni = Parser.Omni;
using TSQL = Parser.TSQL;

internal partial class AstConverter
{
    private int aliasCounter;
    private bool aliasRewriteActive;
    private string label;
    private int errorCount;

    public AstConverter()
    {
    }

    #region Helpers

    /// <summary>
    /// Function-name alias lookup built with StringComparer.OrdinalIgnoreCase, so a key matches in
    /// any letter case. Keys and values are resolved through StringResolver once, when the type is
    /// first initialised, and the table is exposed only as IReadOnlyDictionary. Several keys share
    /// the same value, so many spellings fold onto one target and the map cannot be inverted into a
    /// one-to-one reverse table. The initializer uses indexer assignment. If two keys resolve to
    /// strings that are equal ignoring case, the later entry replaces the earlier one instead of
    /// throwing.
    /// </summary>
    internal static readonly IReadOnlyDictionary<string, string> FunctionAliases = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase)
    {
        [StringResolver.GetString(-322558377)] = StringResolver.GetString(-322558392),
        [StringResolver.GetString(-322546670)] = StringResolver.GetString(-322546681),
        [StringResolver.GetString(-322558344)] = StringResolver.GetString(-322558353),
        [StringResolver.GetString(-322558367)] = StringResolver.GetString(-322561641),
        [StringResolver.GetString(-322561656)] = StringResolver.GetString(-322561606),
        [StringResolver.GetString(-322561617)] = StringResolver.GetString(-322561569),
        [StringResolver.GetString(-322561586)] = StringResolver.GetString(-322561600),
        [StringResolver.GetString(-322561550)] = StringResolver.GetString(-322561564),
        [StringResolver.GetString(-322561770)] = StringResolver.GetString(-322561787),
        [StringResolver.GetString(-322561741)] = StringResolver.GetString(-322561564),
        [StringResolver.GetString(-322561698)] = StringResolver.GetString(-322561787),
        [StringResolver.GetString(-322561722)] = StringResolver.GetString(-322561672),
        [StringResolver.GetString(-322561687)] = StringResolver.GetString(-322561889),
        [StringResolver.GetString(-322561899)] = StringResolver.GetString(-322561641),
        [StringResolver.GetString(-322561914)] = StringResolver.GetString(-322561861),
        [StringResolver.GetString(-322561873)] = StringResolver.GetString(-322561861),
        [StringResolver.GetString(-322561827)] = StringResolver.GetString(-322561846),
        [StringResolver.GetString(-322561793)] = StringResolver.GetString(-322561810),
        [StringResolver.GetString(-322561820)] = StringResolver.GetString(-322561810),
        [StringResolver.GetString(-322562032)] = StringResolver.GetString(-322561985),
        [StringResolver.GetString(-322561998)] = StringResolver.GetString(-322561810),
        [StringResolver.GetString(-322562011)] = StringResolver.GetString(-322561985),
        [StringResolver.GetString(-322561961)] = StringResolver.GetString(-322561972),
        [StringResolver.GetString(-322561982)] = StringResolver.GetString(-322548047),
        [StringResolver.GetString(-322561099)] = StringResolver.GetString(-322548096),
    };

    /// <summary>
    /// Maps each TSQL assignment operator, plain and compound, to the Omni member of the same name.
    /// Although this is an instance method, it uses no instance state. Example: AdditionAssignment,
    /// the T-SQL += form, returns Omni AdditionAssignment.
    /// </summary>
    internal Omni.AssignmentOperatorType ToOmniAssignmentOperatorType(TSQL.Base.AssignmentOperatorType x)
    {
        // Every case returns, so leaving the switch means no case matched and control goes to the
        // throw after it.
        switch (x)
        {
            // Invalid is carried across as Omni Invalid rather than rejected, so only values
            // outside the listed members throw.
            case TSQL.Base.AssignmentOperatorType.Invalid:
                return Omni.AssignmentOperatorType.Invalid;
            case TSQL.Base.AssignmentOperatorType.Assignment:
                return Omni.AssignmentOperatorType.Assignment;
            case TSQL.Base.AssignmentOperatorType.AdditionAssignment:
                return Omni.AssignmentOperatorType.AdditionAssignment;
            case TSQL.Base.AssignmentOperatorType.SubtractionAssignment:
                return Omni.AssignmentOperatorType.SubtractionAssignment;
            case TSQL.Base.AssignmentOperatorType.MultiplicationAssignment:
                return Omni.AssignmentOperatorType.MultiplicationAssignment;
            case TSQL.Base.AssignmentOperatorType.DivisionAssignment:
                return Omni.AssignmentOperatorType.DivisionAssignment;
            case TSQL.Base.AssignmentOperatorType.ModuloAssignment:
                return Omni.AssignmentOperatorType.ModuloAssignment;
            case TSQL.Base.AssignmentOperatorType.AndAssignment:
                return Omni.AssignmentOperatorType.AndAssignment;
            case TSQL.Base.AssignmentOperatorType.XorAssignment:
                return Omni.AssignmentOperatorType.XorAssignment;
            case TSQL.Base.AssignmentOperatorType.OrAssignment:
                return Omni.AssignmentOperatorType.OrAssignment;
        }
        // Reached only when no case returned, for example a number cast to the enum such as 999.
        // The input is kept as the exception's ActualValue, and the message is left at its default
        // because null is passed.
        throw new ArgumentOutOfRangeException(StringResolver.GetString(-322562532), x, null);
    }

    /// <summary>
    /// Inverse of ToOmniAssignmentOperatorType over the same ten members, so converting to Omni and
    /// back returns the original value for each of them.
    /// </summary>
    internal TSQL.Base.AssignmentOperatorType ToTsqlAssignmentOperatorType(Omni.AssignmentOperatorType x)
    {
        switch (x)
        {
            case Omni.AssignmentOperatorType.Invalid:
                return TSQL.Base.AssignmentOperatorType.Invalid;
            case Omni.AssignmentOperatorType.Assignment:
                return TSQL.Base.AssignmentOperatorType.Assignment;
            case Omni.AssignmentOperatorType.AdditionAssignment:
                return TSQL.Base.AssignmentOperatorType.AdditionAssignment;
            case Omni.AssignmentOperatorType.SubtractionAssignment:
                return TSQL.Base.AssignmentOperatorType.SubtractionAssignment;
            case Omni.AssignmentOperatorType.MultiplicationAssignment:
                return TSQL.Base.AssignmentOperatorType.MultiplicationAssignment;
            case Omni.AssignmentOperatorType.DivisionAssignment:
                return TSQL.Base.AssignmentOperatorType.DivisionAssignment;
            case Omni.AssignmentOperatorType.ModuloAssignment:
                return TSQL.Base.AssignmentOperatorType.ModuloAssignment;
            case Omni.AssignmentOperatorType.AndAssignment:
                return TSQL.Base.AssignmentOperatorType.AndAssignment;
            case Omni.AssignmentOperatorType.XorAssignment:
                return TSQL.Base.AssignmentOperatorType.XorAssignment;
            case Omni.AssignmentOperatorType.OrAssignment:
                return TSQL.Base.AssignmentOperatorType.OrAssignment;
        }
        // As in the forward direction, an unlisted value falls out of the switch and throws here
        // with the input attached.
        throw new ArgumentOutOfRangeException(StringResolver.GetString(-322562541), x, null);
    }

    /// <summary>
    /// Converts the cursor fetch direction to Omni. The mapping is not one-to-one, because two TSQL
    /// members end up on the same Omni member.
    /// </summary>
    internal Omni.FetchMode ToOmniFetchMode(TSQL.Base.FetchMode x)
    {
        switch (x)
        {
            case TSQL.Base.FetchMode.Unspecified:
                return Omni.FetchMode.Unspecified;
            // Invalid is folded into Unspecified instead of being kept. After conversion, a fetch
            // mode that was Invalid looks the same as one that was Unspecified, so a caller that
            // must tell them apart has to check the TSQL value before converting.
            case TSQL.Base.FetchMode.Invalid:
                return Omni.FetchMode.Unspecified;
            case TSQL.Base.FetchMode.Next:
                return Omni.FetchMode.Next;
            case TSQL.Base.FetchMode.Prior:
                return Omni.FetchMode.Prior;
            case TSQL.Base.FetchMode.First:
                return Omni.FetchMode.First;
            case TSQL.Base.FetchMode.Last:
                return Omni.FetchMode.Last;
            case TSQL.Base.FetchMode.Absolute:
                return Omni.FetchMode.Absolute;
            case TSQL.Base.FetchMode.Relative:
                return Omni.FetchMode.Relative;
        }
        // Reached for any value the switch does not list, such as a number cast to FetchMode.
        throw new ArgumentOutOfRangeException(StringResolver.GetString(-322562554), x, null);
    }

    /// <summary>
    /// Reverse of ToOmniFetchMode over the seven Omni members, so a fetch direction round-trips.
    /// </summary>
    internal TSQL.Base.FetchMode ToTsqlFetchMode(Omni.FetchMode x)
    {
        switch (x)
        {
            case Omni.FetchMode.Unspecified:
                return TSQL.Base.FetchMode.Unspecified;
            case Omni.FetchMode.Next:
                return TSQL.Base.FetchMode.Next;
            case Omni.FetchMode.Prior:
                return TSQL.Base.FetchMode.Prior;
            case Omni.FetchMode.First:
                return TSQL.Base.FetchMode.First;
            case Omni.FetchMode.Last:
                return TSQL.Base.FetchMode.Last;
            case Omni.FetchMode.Absolute:
                return TSQL.Base.FetchMode.Absolute;
            case Omni.FetchMode.Relative:
                return TSQL.Base.FetchMode.Relative;
        }
        throw new ArgumentOutOfRangeException(StringResolver.GetString(-322562554), x, null);
    }

    /// <summary>
    /// Translates the kind of full-text table function, FreeTextTable or ContainsTable, and keeps
    /// Invalid as its own value. Any other value throws.
    /// </summary>
    internal Omni.FullTextSearchFunctionType ToOmniFullTextSearchFunctionType(Parser.TSQL.Base.FullTextSearchFunctionType x)
    {
        switch (x)
        {
            case Parser.TSQL.Base.FullTextSearchFunctionType.Invalid:
                return Omni.FullTextSearchFunctionType.Invalid;
            case Parser.TSQL.Base.FullTextSearchFunctionType.FreeTextTable:
                return Omni.FullTextSearchFunctionType.FreeTextTable;
            case Parser.TSQL.Base.FullTextSearchFunctionType.ContainsTable:
                return Omni.FullTextSearchFunctionType.ContainsTable;
        }
        throw new ArgumentOutOfRangeException(StringResolver.GetString(-322562512), x, null);
    }

    /// <summary>
    /// Reverse of ToOmniFullTextSearchFunctionType over the same three members, so the two methods
    /// round-trip.
    /// </summary>
    internal TSQL.Base.FullTextSearchFunctionType ToTsqlFullTextSearchFunctionType(Omni.FullTextSearchFunctionType x)
    {
        switch (x)
        {
            case Omni.FullTextSearchFunctionType.Invalid:
                return TSQL.Base.FullTextSearchFunctionType.Invalid;
            case Omni.FullTextSearchFunctionType.FreeTextTable:
                return TSQL.Base.FullTextSearchFunctionType.FreeTextTable;
            case Omni.FullTextSearchFunctionType.ContainsTable:
                return TSQL.Base.FullTextSearchFunctionType.ContainsTable;
        }
        throw new ArgumentOutOfRangeException(StringResolver.GetString(-322562499), x, null);
    }

    /// <summary>
    /// Converts an Omni referential action to the TSQL foreign-key action enum. Five members keep
    /// their names. The one rename is handled in the case below.
    /// </summary>
    internal TSQL.Base.ForeignKeyAction ToTsqlForeignKeyAction(Parser.Omni.ReferentialActionType x)
    {
        switch (x)
        {
            case Omni.ReferentialActionType.Invalid:
                return TSQL.Base.ForeignKeyAction.Invalid;
            // NotSpecified and Undefined are the only pair with different names.
            // ToOmniReferentialActionType maps Undefined back to NotSpecified, so the two methods
            // round-trip over all six members.
            case Omni.ReferentialActionType.NotSpecified:
                return TSQL.Base.ForeignKeyAction.Undefined;
            case Omni.ReferentialActionType.NoAction:
                return TSQL.Base.ForeignKeyAction.NoAction;
            case Omni.ReferentialActionType.Cascade:
                return TSQL.Base.ForeignKeyAction.Cascade;
            case Omni.ReferentialActionType.SetNull:
                return TSQL.Base.ForeignKeyAction.SetNull;
            case Omni.ReferentialActionType.SetDefault:
                return TSQL.Base.ForeignKeyAction.SetDefault;
        }
        throw new ArgumentOutOfRangeException(StringResolver.GetString(-322562521), x, null);
    }

    /// <summary>
    /// Reverse of ToTsqlForeignKeyAction. Example: Cascade returns Cascade, and Undefined returns
    /// NotSpecified. Any value outside the six listed members throws.
    /// </summary>
    internal Parser.Omni.ReferentialActionType ToOmniReferentialActionType(TSQL.Base.ForeignKeyAction x)
    {
        switch (x)
        {
            case TSQL.Base.ForeignKeyAction.Invalid:
                return Omni.ReferentialActionType.Invalid;
            case TSQL.Base.ForeignKeyAction.Undefined:
                return Omni.ReferentialActionType.NotSpecified;
            case TSQL.Base.ForeignKeyAction.NoAction:
                return Omni.ReferentialActionType.NoAction;
            case TSQL.Base.ForeignKeyAction.Cascade:
                return Omni.ReferentialActionType.Cascade;
            case TSQL.Base.ForeignKeyAction.SetNull:
                return Omni.ReferentialActionType.SetNull;
            case TSQL.Base.ForeignKeyAction.SetDefault:
                return Omni.ReferentialActionType.SetDefault;
        }
        throw new ArgumentOutOfRangeException(StringResolver.GetString(-322562470), x, null);
    }

    /// <summary>
    /// Maps binary operators to Omni: arithmetic, comparison, logical, bitwise and the two
    /// old-style join operators. Unlike most methods here, it has no Invalid case. Only the twenty
    /// listed members convert, and every other value reaches the default branch and throws.
    /// </summary>
    internal Omni.OperatorType ToOmniOperatorType(TSQL.Base.OperatorType x)
    {
        switch (x)
        {
            case TSQL.Base.OperatorType.Addition:
                return Omni.OperatorType.Addition;
            case TSQL.Base.OperatorType.Subtraction:
                return Omni.OperatorType.Subtraction;
            case TSQL.Base.OperatorType.Multiplication:
                return Omni.OperatorType.Multiplication;
            case TSQL.Base.OperatorType.Division:
                return Omni.OperatorType.Division;
            case TSQL.Base.OperatorType.Equality:
                return Omni.OperatorType.Equality;
            case TSQL.Base.OperatorType.Inequality:
                return Omni.OperatorType.Inequality;
            case TSQL.Base.OperatorType.GreaterThan:
                return Omni.OperatorType.GreaterThan;
            case TSQL.Base.OperatorType.LessThan:
                return Omni.OperatorType.LessThan;
            case TSQL.Base.OperatorType.GreaterThanOrEqual:
                return Omni.OperatorType.GreaterThanOrEqual;
            case TSQL.Base.OperatorType.LessThanOrEqual:
                return Omni.OperatorType.LessThanOrEqual;
            case TSQL.Base.OperatorType.And:
                return Omni.OperatorType.And;
            case TSQL.Base.OperatorType.Or:
                return Omni.OperatorType.Or;
            case TSQL.Base.OperatorType.BitwiseAnd:
                return Omni.OperatorType.BitwiseAnd;
            case TSQL.Base.OperatorType.Modulo:
                return Omni.OperatorType.Modulo;
            case TSQL.Base.OperatorType.BitwiseOr:
                return Omni.OperatorType.BitwiseOr;
            case TSQL.Base.OperatorType.BitwiseXor:
                return Omni.OperatorType.BitwiseXor;
            case TSQL.Base.OperatorType.NotGreaterThan:
                return Omni.OperatorType.NotGreaterThan;
            case TSQL.Base.OperatorType.NotLessThan:
                return Omni.OperatorType.NotLessThan;
            // The two old-style join operators cross over. TSQL OldStyleLeftJoin yields Omni
            // OldStyleRightJoin, and TSQL OldStyleRightJoin yields Omni OldStyleLeftJoin. Code
            // that reads the Omni result therefore sees the opposite name from the TSQL tree.
            case TSQL.Base.OperatorType.OldStyleLeftJoin:
                return Omni.OperatorType.OldStyleRightJoin;
            case TSQL.Base.OperatorType.OldStyleRightJoin:
                return Omni.OperatorType.OldStyleLeftJoin;
            // Any value outside the twenty listed members throws here, with the input kept as
            // ActualValue.
            default:
                throw new ArgumentOutOfRangeException(StringResolver.GetString(-322562479), x, null);
        }
    }

    /// <summary>
    /// Converts how query expressions are combined (Union, UnionAll, Except, Intersect). None and
    /// Invalid pass through as their own Omni values, and every other value throws.
    /// </summary>
    internal Omni.QueryJoinType ToOmniQueryJoinType(Parser.TSQL.Base.QueryJoinType x)
    {
        switch (x)
        {
            case Parser.TSQL.Base.QueryJoinType.None:
                return Omni.QueryJoinType.None;
            case Parser.TSQL.Base.QueryJoinType.Invalid:
                return Omni.QueryJoinType.Invalid;
            case Parser.TSQL.Base.QueryJoinType.Union:
                return Omni.QueryJoinType.Union;
            case Parser.TSQL.Base.QueryJoinType.UnionAll:
                return Omni.QueryJoinType.UnionAll;
            case Parser.TSQL.Base.QueryJoinType.Except:
                return Omni.QueryJoinType.Except;
            case Parser.TSQL.Base.QueryJoinType.Intersect:
                return Omni.QueryJoinType.Intersect;
            default:
                throw new ArgumentOutOfRangeException(StringResolver.GetString(-322562492), x, null);
        }
    }

    /// <summary>
    /// Reverse of ToOmniQueryJoinType over the same six members, so the pair round-trips. The
    /// default branch catches all other values.
    /// </summary>
    internal TSQL.Base.QueryJoinType ToTsqlQueryJoinType(Omni.QueryJoinType x)
    {
        switch (x)
        {
            case Omni.QueryJoinType.None:
                return TSQL.Base.QueryJoinType.None;
            case Omni.QueryJoinType.Invalid:
                return TSQL.Base.QueryJoinType.Invalid;
            case Omni.QueryJoinType.Union:
                return TSQL.Base.QueryJoinType.Union;
            case Omni.QueryJoinType.UnionAll:
                return TSQL.Base.QueryJoinType.UnionAll;
            case Omni.QueryJoinType.Except:
                return TSQL.Base.QueryJoinType.Except;
            case Omni.QueryJoinType.Intersect:
                return TSQL.Base.QueryJoinType.Intersect;
            default:
                throw new ArgumentOutOfRangeException(StringResolver.GetString(-322562437), x, null);
        }
    }

    /// <summary>
    /// Static, so it can be called without an instance. Converts the four join kinds and drops the
    /// Join suffix of the TSQL names; for example, LeftOuterJoin becomes LeftOuter. There is no
    /// Invalid or None case, so any other TSQL member throws instead of being carried over.
    /// </summary>
    static Omni.TableJoinType ToOmniTableJoinType(TSQL.Base.TableJoinType x)
    {
        switch (x)
        {
            case TSQL.Base.TableJoinType.InnerJoin:
                return Omni.TableJoinType.Inner;
            case TSQL.Base.TableJoinType.LeftOuterJoin:
                return Omni.TableJoinType.LeftOuter;
            case TSQL.Base.TableJoinType.RightOuterJoin:
                return Omni.TableJoinType.RightOuter;
            case TSQL.Base.TableJoinType.FullOuterJoin:
                return Omni.TableJoinType.FullOuter;
            default:
                throw new ArgumentOutOfRangeException(StringResolver.GetString(-322562450), x, null);
        }
    }

    /// <summary>
    /// Converts an optional join hint. A null input returns null without entering the switch. A
    /// value that is present must be one of the seven listed hints, or the method throws.
    /// </summary>
    static Omni.TableJoinHintType? ToOmniNullableTableJoinHintType(Parser.TSQL.Base.TableJoinHintType? x)
    {
        if (x.HasValue)
        {
            switch (x.Value)
            {
                case TSQL.Base.TableJoinHintType.Hash:
                    return Omni.TableJoinHintType.Hash;
                case TSQL.Base.TableJoinHintType.Loop:
                    return Omni.TableJoinHintType.Loop;
                case TSQL.Base.TableJoinHintType.Merge:
                    return Omni.TableJoinHintType.Merge;
                case TSQL.Base.TableJoinHintType.Redistribute:
                    return Omni.TableJoinHintType.Redistribute;
                case TSQL.Base.TableJoinHintType.Reduce:
                    return Omni.TableJoinHintType.Reduce;
                case TSQL.Base.TableJoinHintType.Remote:
                    return Omni.TableJoinHintType.Remote;
                case TSQL.Base.TableJoinHintType.Replicate:
                    return Omni.TableJoinHintType.Replicate;
                default:
                    // The exception's ActualValue is the nullable input itself, which always has a
                    // value at this point.
                    throw new ArgumentOutOfRangeException(StringResolver.GetString(-322562459), x, null);
            }
        }

        // Reached only when x has no value, so an absent hint stays absent in the Omni tree.
        return null;
    }

    /// <summary>
    /// Omni-to-TSQL direction of the join hint mapping. Null stays null, and each listed hint maps
    /// to the TSQL member of the same name. The cases appear in a different order from the forward
    /// method, which does not change any result.
    /// </summary>
    internal TSQL.Base.TableJoinHintType? ToTsqlNullableTableJoinHintType(Omni.TableJoinHintType? x)
    {
        if (x.HasValue)
        {
            switch (x.Value)
            {
                case Parser.Omni.TableJoinHintType.Loop:
                    return TSQL.Base.TableJoinHintType.Loop;
                case Parser.Omni.TableJoinHintType.Hash:
                    return TSQL.Base.TableJoinHintType.Hash;
                case Parser.Omni.TableJoinHintType.Merge:
                    return TSQL.Base.TableJoinHintType.Merge;
                case Parser.Omni.TableJoinHintType.Remote:
                    return TSQL.Base.TableJoinHintType.Remote;
                case Parser.Omni.TableJoinHintType.Replicate:
                    return TSQL.Base.TableJoinHintType.Replicate;
                case Parser.Omni.TableJoinHintType.Redistribute:
                    return TSQL.Base.TableJoinHintType.Redistribute;
                case Parser.Omni.TableJoinHintType.Reduce:
                    return TSQL.Base.TableJoinHintType.Reduce;
                default:
                    // An Omni hint without a case above throws here, with the nullable input kept
                    // as ActualValue.
                    throw new ArgumentOutOfRangeException(StringResolver.GetString(-322565736), x, null);
            }
        }
        // No hint on the Omni side means no hint on the TSQL side.
        return null;
    }

    /// <summary>
    /// Converts the action of a MERGE matched clause, Set or Delete. There is no Invalid case, so
    /// any value other than these two throws.
    /// </summary>
    static TSQL.Base.MergeMatchedType ToTsqlMergeMatchedType(Omni.MergeMatchedType x)
    {
        switch (x)
        {
            case Parser.Omni.MergeMatchedType.Set:
                return Parser.TSQL.Base.MergeMatchedType.Set;
            case Parser.Omni.MergeMatchedType.Delete:
                return Parser.TSQL.Base.MergeMatchedType.Delete;
            default:
                throw new ArgumentOutOfRangeException(StringResolver.GetString(-322565745), x, null);
        }
    }

    /// <summary>
    /// Inverse of ToTsqlMergeMatchedType. The cases are listed in the opposite order, which does
    /// not affect the result, and the pair round-trips over Set and Delete.
    /// </summary>
    static Omni.MergeMatchedType ToOmniMergeMatchedType(TSQL.Base.MergeMatchedType x)
    {
        switch (x)
        {
            case Parser.TSQL.Base.MergeMatchedType.Delete:
                return Parser.Omni.MergeMatchedType.Delete;
            case Parser.TSQL.Base.MergeMatchedType.Set:
                return Parser.Omni.MergeMatchedType.Set;
            default:
                throw new ArgumentOutOfRangeException(StringResolver.GetString(-322565758), x, null);
        }
    }

    /// <summary>
    /// Converts which branch of a MERGE a clause belongs to: Matched, NotMatchedBySource or
    /// NotMatchedByTarget. The names are identical on both sides, and any other value throws.
    /// </summary>
    static TSQL.Base.MergeMatchType ToTsqlMergeMatchType(Omni.MergeMatchType x)
    {
        switch (x)
        {
            case Parser.Omni.MergeMatchType.Matched:
                return Parser.TSQL.Base.MergeMatchType.Matched;
            case Parser.Omni.MergeMatchType.NotMatchedBySource:
                return Parser.TSQL.Base.MergeMatchType.NotMatchedBySource;
            case Parser.Omni.MergeMatchType.NotMatchedByTarget:
                return Parser.TSQL.Base.MergeMatchType.NotMatchedByTarget;
            default:
                throw new ArgumentOutOfRangeException(StringResolver.GetString(-322565703), x, null);
        }
    }

    /// <summary>
    /// Inverse of ToTsqlMergeMatchType over the same three members, so the two methods round-trip.
    /// </summary>
    static Omni.MergeMatchType ToOmniMergeMatchType(TSQL.Base.MergeMatchType x)
    {
        switch (x)
        {
            case Parser.TSQL.Base.MergeMatchType.Matched:
                return Parser.Omni.MergeMatchType.Matched;
            case Parser.TSQL.Base.MergeMatchType.NotMatchedBySource:
                return Parser.Omni.MergeMatchType.NotMatchedBySource;
            case Parser.TSQL.Base.MergeMatchType.NotMatchedByTarget:
                return Parser.Omni.MergeMatchType.NotMatchedByTarget;
            default:
                throw new ArgumentOutOfRangeException(StringResolver.GetString(-322565716), x, null);
        }
    }

    /// <summary>
    /// Converts the insert form of a MERGE not-matched clause, Values or DefaultValues. Unlike the
    /// matched-clause mapping, Invalid is listed here and passes through instead of throwing.
    /// </summary>
    static TSQL.Base.MergeNotMatchedType ToTsqlMergeNotMatchedType(Omni.MergeNotMatchedType x)
    {
        switch (x)
        {
            case Parser.Omni.MergeNotMatchedType.Invalid:
                return Parser.TSQL.Base.MergeNotMatchedType.Invalid;
            case Parser.Omni.MergeNotMatchedType.Values:
                return Parser.TSQL.Base.MergeNotMatchedType.Values;
            case Parser.Omni.MergeNotMatchedType.DefaultValues:
                return Parser.TSQL.Base.MergeNotMatchedType.DefaultValues;
            default:
                throw new ArgumentOutOfRangeException(StringResolver.GetString(-322565725), x, null);
        }
    }

    /// <summary>
    /// Inverse of ToTsqlMergeNotMatchedType over the same three members, including Invalid, so the
    /// pair round-trips.
    /// </summary>
    static Omni.MergeNotMatchedType ToOmniMergeNotMatchedType(TSQL.Base.MergeNotMatchedType x)
    {
        switch (x)
        {
            case Parser.TSQL.Base.MergeNotMatchedType.Invalid:
                return Parser.Omni.MergeNotMatchedType.Invalid;
            case Parser.TSQL.Base.MergeNotMatchedType.Values:
                return Parser.Omni.MergeNotMatchedType.Values;
            case Parser.TSQL.Base.MergeNotMatchedType.DefaultValues:
                return Parser.Omni.MergeNotMatchedType.DefaultValues;
            default:
                throw new ArgumentOutOfRangeException(StringResolver.GetString(-322565674), x, null);
        }
    }

    /// <summary>
    /// Converts PercentileCont and PercentileDisc to their same-named Omni members. Any other value
    /// throws.
    /// </summary>
    static Parser.Omni.PercentileFunctionType ToOmniPercentileFunctionType(Parser.TSQL.Base.PercentileFunctionType x)
    {
        switch (x)
        {
            case Parser.TSQL.Base.PercentileFunctionType.PercentileCont:
                return Parser.Omni.PercentileFunctionType.PercentileCont;
            case Parser.TSQL.Base.PercentileFunctionType.PercentileDisc:
                return Parser.Omni.PercentileFunctionType.PercentileDisc;
            default:
                throw new ArgumentOutOfRangeException(StringResolver.GetString(-322565683), x, null);
        }
    }

    /// <summary>
    /// Converts an Omni permission kind to the TSQL enum. Members map one-to-one by name, apart
    /// from the single casing difference noted below. An Omni permission without a case here fails
    /// at run time, so each new Omni member needs a matching case.
    /// </summary>
    static Parser.TSQL.Base.PermissionType ToTsqlPermissionType(Parser.Omni.PermissionType x)
    {
        switch (x)
        {
            case Parser.Omni.PermissionType.Alter:
                return Parser.TSQL.Base.PermissionType.Alter;
            case Parser.Omni.PermissionType.AlterAnyApplicationRole:
                return Parser.TSQL.Base.PermissionType.AlterAnyApplicationRole;
            case Parser.Omni.PermissionType.AlterAnyAssembly:
                return Parser.TSQL.Base.PermissionType.AlterAnyAssembly;
            case Parser.Omni.PermissionType.AlterAnyAsymmetricKey:
                return Parser.TSQL.Base.PermissionType.AlterAnyAsymmetricKey;
            case Parser.Omni.PermissionType.AlterAnyCertificate:
                return Parser.TSQL.Base.PermissionType.AlterAnyCertificate;
            case Parser.Omni.PermissionType.AlterAnyContract:
                return Parser.TSQL.Base.PermissionType.AlterAnyContract;
            case Parser.Omni.PermissionType.AlterAnyDatabase:
                return Parser.TSQL.Base.PermissionType.AlterAnyDatabase;
            case Parser.Omni.PermissionType.AlterAnyEndpoint:
                return Parser.TSQL.Base.PermissionType.AlterAnyEndpoint;
            case Parser.Omni.PermissionType.AlterAnyEventNotification:
                return Parser.TSQL.Base.PermissionType.AlterAnyEventNotification;
            case Parser.Omni.PermissionType.AlterAnyFullTextCatalog:
                return Parser.TSQL.Base.PermissionType.AlterAnyFullTextCatalog;
            case Parser.Omni.PermissionType.AlterAnyLogin:
                return Parser.TSQL.Base.PermissionType.AlterAnyLogin;
            case Parser.Omni.PermissionType.AlterAnyMessageType:
                return Parser.TSQL.Base.PermissionType.AlterAnyMessageType;
            case Parser.Omni.PermissionType.AlterAnyRemoteServiceBinding:
                return Parser.TSQL.Base.PermissionType.AlterAnyRemoteServiceBinding;
            case Parser.Omni.PermissionType.AlterAnyRole:
                return Parser.TSQL.Base.PermissionType.AlterAnyRole;
            case Parser.Omni.PermissionType.AlterAnyRoute:
                return Parser.TSQL.Base.PermissionType.AlterAnyRoute;
            case Parser.Omni.PermissionType.AlterAnySchema:
                return Parser.TSQL.Base.PermissionType.AlterAnySchema;
            case Parser.Omni.PermissionType.AlterAnyService:
                return Parser.TSQL.Base.PermissionType.AlterAnyService;
            case Parser.Omni.PermissionType.AlterAnySymmetricKey:
                return Parser.TSQL.Base.PermissionType.AlterAnySymmetricKey;
            case Parser.Omni.PermissionType.AlterAnyUser:
                return Parser.TSQL.Base.PermissionType.AlterAnyUser;
            case Parser.Omni.PermissionType.AlterTrace:
                return Parser.TSQL.Base.PermissionType.AlterTrace;
            case Parser.Omni.PermissionType.AuthenticateServer:
                return Parser.TSQL.Base.PermissionType.AuthenticateServer;
            case Parser.Omni.PermissionType.Control:
                return Parser.TSQL.Base.PermissionType.Control;
            case Parser.Omni.PermissionType.ControlServer:
                return Parser.TSQL.Base.PermissionType.ControlServer;
            case Parser.Omni.PermissionType.CreateAnyDatabase:
                return Parser.TSQL.Base.PermissionType.CreateAnyDatabase;
            // This is the only pair whose names differ: Omni writes DDL in capitals, while TSQL
            // writes Ddl. A search by exact member name therefore finds only one side.
            case Parser.Omni.PermissionType.CreateDDLEventNotification:
                return Parser.TSQL.Base.PermissionType.CreateDdlEventNotification;
            case Parser.Omni.PermissionType.Delete:
                return Parser.TSQL.Base.PermissionType.Delete;
            case Parser.Omni.PermissionType.Execute:
                return Parser.TSQL.Base.PermissionType.Execute;
            case Parser.Omni.PermissionType.Insert:
                return Parser.TSQL.Base.PermissionType.Insert;
            case Parser.Omni.PermissionType.References:
                return Parser.TSQL.Base.PermissionType.References;
            case Parser.Omni.PermissionType.Select:
                return Parser.TSQL.Base.PermissionType.Select;
            case Parser.Omni.PermissionType.Update:
                return Parser.TSQL.Base.PermissionType.Update;
            case Parser.Omni.PermissionType.ViewAnyDefinition:
                return Parser.TSQL.Base.PermissionType.ViewAnyDefinition;
            case Parser.Omni.PermissionType.ViewDefinition:
                return Parser.TSQL.Base.PermissionType.ViewDefinition;
            case Parser.Omni.PermissionType.ViewServerState:
                return Parser.TSQL.Base.PermissionType.ViewServerState;
            // Reached for any Omni permission without a case above, with the rejected value
            // carried as ActualValue.
            default:
                throw new ArgumentOutOfRangeException(StringResolver.GetString(-322565696), x, null);
        }
    }
    #endregion Helpers
}
