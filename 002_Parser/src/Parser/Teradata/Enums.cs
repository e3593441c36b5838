/*
 * Enumerations for Teradata syntax: ALTER, DROP and HELP targets, column attributes and
 * constraints, data types, statistics collection, handlers, intervals, journaling, logging and
 * operators. Members take implicit values from 0 in declaration order, so inserting or reordering
 * a member changes the number of every later member. Most enums start with Invalid, making zero
 * mean unset. AlterTableActionKind (Add), BeginEndKind, DropObjectKind (Table), HandlerKind
 * (Continue), HelpKind (Table) and IndexKind (Plain) start with a real member instead, so an unset
 * value cannot be told from that first choice. ColumnConstraintType is public; the rest are
 * internal.
 */
namespace Parser.Teradata
{
    internal enum AddGroupKind { Invalid, Column, Parens, Row, System }
    internal enum AlterCompileKind { Invalid, Spl, Warning }
    internal enum AlterTableActionKind { Add, Drop, Rename, Modify, Option, ToCurrent }
    internal enum AlterTableActionVerb { Invalid, Modify, Release, Revalidate, Update }
    internal enum AlterTableKind { Invalid, Constraint, Function, HashIndex, Method, Procedure, SpecificMethod, Type, Zone }
    internal enum ArrayKeyword { Invalid, Array, Varray }
    internal enum BandKind { Invalid, For, Using }
    internal enum BeginEndKind { QueryLogging, Logging, IsolatedLoading, Transaction, Request }
    internal enum BodyForm { Invalid, Begin, Paren }
    internal enum ByKind { Invalid, Map, Specific }
    /// <summary>
    /// Unknown (1) is a real member distinct from Invalid (0), so an item explicitly marked unknown
    /// differs from one never set.
    /// </summary>
    internal enum CaseNItemType { Invalid, Unknown, NoCase, Expression }
    internal enum CharacteristicsForm { Invalid, Characteristics, IsolationLevel }
    internal enum CollectStatisticsObjectKind { Invalid, Statistics, Stats, Demographics }
    internal enum CollectStatisticsSpecKind { Invalid, Column, Index }
    /// <summary>
    /// None is 0, so a threshold with no unit is the default. Percent is 1 and Days is 2.
    /// </summary>
    internal enum CollectStatisticsThresholdUnit { None, Percent, Days }
    internal enum CollectStatisticsUsingKind { Invalid, Sample, Threshold, MaxIntervals, MaxValueLength }
    /// <summary>
    /// Opposite attributes are separate members, not one flag: NotNull (12) and Null (13),
    /// NoCompress (14) and Compress (15), AutoCompress (17) and NoAutoCompress (18).
    /// </summary>
    internal enum ColumnAttributeType
    {
        Invalid, Uppercase, CaseSpecific, Constraint, Generated, NotCaseSpecific, Format, Title,
        Named, Default, WithDefault, CharacterSet, NotNull, Null, NoCompress, Compress, CompressUsing,
        AutoCompress, NoAutoCompress, InlineLength, StorageFormat, CompressAllBut, Identity, Collate, AsTemporal
    }
    /// <summary>
    /// Overlaps ConstraintType with different numbers: PrimaryKey is 3 here and 1 there, so the two
    /// enums must not be cast into each other.
    /// </summary>
    public enum ColumnConstraintType
    {
        Invalid, Nullability, Unique, PrimaryKey, Referential, Check, Default, Identity
    }
    internal enum CommentIsAs { Invalid, As, Is }
    internal enum ConstraintFunctionAction { Invalid, Add, Drop }
    internal enum ConstraintFunctionDml { Invalid, Delete, Insert, Select, Update }
    internal enum ConstraintItemKind { Invalid, NotNull, Null, Values, Insert, Update, Delete, Select }
    internal enum ConstraintKind { Invalid, Bare, Check, ColumnCheck, PrimaryKey, Unique }
    /// <summary>
    /// Starts with Unknown rather than Invalid. The Oracle-named members OracleScope (7) and
    /// OracleWithRowid (8) come last.
    /// </summary>
    internal enum ConstraintType { Unknown, PrimaryKey, UniqueKey, ForeignKey, Check, Default, Nullability, OracleScope, OracleWithRowid }
    /// <summary>
    /// Related types are not grouped by number: TimeTz (17) and TimestampTz (18) follow Xml rather
    /// than Time (8) and Timestamp (9). UserDefined is last at 30.
    /// </summary>
    internal enum DataType
    {
        Invalid, SmallInt, Int, BigInt, Real, Float, Numeric, Date, Time, Timestamp,
        Char, VarChar, VarByte, Blob, Interval, Json, Xml, TimeTz, TimestampTz, ByteInt, Period,
        Byte, Graphics, VarGraphics, LongVarchar, LongVargraphic, Clob, StGeometry, StGeography, StMbr, UserDefined
    }
    internal enum DefaultType { Invalid, User, Date, Time, Expression }
    internal enum Determinism { Invalid, Deterministic, NotDeterministic }
    internal enum Distribution { Invalid, Contiguous, Sparse }
    /// <summary>
    /// Table is 0, so a default value reads as DROP TABLE. Constraint is last at 30.
    /// </summary>
    internal enum DropObjectKind
    {
        Table, TemporaryTable, View, Macro, Procedure, Trigger, Function, Type,
        Database, User, Profile, Role, Index, JoinIndex, HashIndex, Statistics, ErrorTable, Transform,
        SpecificFunction, Authorization, ForeignTable, ExternalRole, FunctionMapping, GlopSet,
        Map, Cast, DefaultJournalTable, Ordering, Zone, Schema, Constraint
    }
    internal enum EnabledKw { Invalid, Disabled, Enabled }
    internal enum ExplainStatistics { Invalid, WithStatistics, WithNoStatistics }
    internal enum ExtractField { Invalid, Day, Hour, Minute, Month, Second, Year }
    internal enum ForCompress { Invalid, Compress, Decompress }
    internal enum FrameDirection { Invalid, Preceding, Following }
    internal enum FrameKind { Invalid, Range, Rows }
    internal enum FunctionMappingItemKind { Invalid, Server, Security, Using, For, MapJson, UsingParam }
    internal enum GeneratedType { Invalid, ByDefault, Always }
    internal enum GroupByClauseItemKind { Invalid, Rollup, Cube, GroupingSets, Expression }
    internal enum HandlerConditionKind { SqlState, SqlException, SqlWarning, NotFound, Named }
    internal enum HandlerKind { Continue, Exit, Undo }
    internal enum HelpKind { Table, View, Column, Index, Statistics, Database, User, Macro, Procedure, Trigger, Function, Type, Constraint, Session, Cast, JoinIndex, HashIndex, Method, SpecificMethod, SpecificFunction, Transform, Schema, Other }
    internal enum InExpressionType { Invalid, Query, ExpressionList }
    internal enum InOutKw { Invalid, In, Out }
    internal enum IndexKind { Plain, Join, Hash }
    internal enum IndexOptionOrderingType { Invalid, Default, Values, Hash }
    internal enum IndexOrderKind { Invalid, Values, Hash, Parens, Bare }
    internal enum InitiateAnalysisKind { Invalid, Index, Partition }
    /// <summary>
    /// Single units Year through Second are 1 to 6, the same numbers IntervalType uses, so a
    /// single-unit value keeps its meaning through a cast. Combined ranges begin at YearToMonth (7)
    /// and have no IntervalType match. Zero is None here but Invalid there.
    /// </summary>
    internal enum IntervalRestrictionType
    {
        None, Year, Month, Day, Hour, Minute, Second,
        YearToMonth, DayToHour, DayToMinute, DayToSecond,
        HourToMinute, HourToSecond, MinuteToSecond
    }
    internal enum IntervalType { Invalid, Year, Month, Day, Hour, Minute, Second }
    internal enum InvalidForm { Invalid, Generic, IgnoreQueryband, Queryband, Drop }
    internal enum JournalBeforeAfter { Invalid, After, Before }
    internal enum JournalLead { Invalid, After, Before, Dual, Local, No, NotLocal }
    internal enum LimitKind { Invalid, Sqltext, Summary, Threshold }
    internal enum LimitMetric { Invalid, Cputime, Cputimenorm, Elapsedsec, Elapsedtime, Iocount }
    internal enum LockLevel { Invalid, Read }
    /// <summary>
    /// A single operation per value, not flags, so All is its own member (20) rather than a
    /// combination of the others.
    /// </summary>
    internal enum LoggingOperationName { Invalid, Insert, Delete, Update, Select, Grant, Drop, Create, Override, Dump, Checkpoint, Database, Macro, Method, Function, Procedure, Udttype, Udtusage, Udtmethod, User, All }
    internal enum LoggingScope { Invalid, Each, First }
    internal enum MethodKind { Invalid, Constructor, Instance, Specific }
    internal enum NormalizeOnType { Invalid, Overlaps, MeetsOrOverlaps, OverlapsOrMeets }
    internal enum NullInputKind { Invalid, CalledOnNullInput, ReturnsNullOnNullInput }
    internal enum NullsOrder { Invalid, First, Last }
    internal enum ObjectKind { Invalid, Authorization, Column, Database, Function, HashIndex, JoinIndex, Macro, Map, Method, Procedure, Profile, Role, SpecificFunction, SpecificMethod, Table, Trigger, Type, User, View }
    internal enum OnCommitRowsType { None, Delete, Preserve }
    /// <summary>
    /// Off is 2, not 0, so zero maps to Invalid rather than Off. EnabledKw follows the same pattern
    /// with Disabled at 1.
    /// </summary>
    internal enum OnOff { Invalid, On, Off }
    /// <summary>
    /// PIntersect, PNormalize and PExcept (15 to 17) follow the ordinary operators. The numbers say
    /// nothing about precedence.
    /// </summary>
    internal enum OperatorType
    {
        Invalid, Addition, Subtraction, Multiplication, Division, Equality, Inequality,
        GreaterThan, LessThan, GreaterThanOrEqual, LessThanOrEqual, And, Or, Modulo, Concatenation,
        PIntersect, PNormalize, PExcept
    }
    internal enum OrderingKind { Invalid, Full, Partial }
}
