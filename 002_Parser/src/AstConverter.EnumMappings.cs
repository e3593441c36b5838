/*
 * Converts enumeration values between the parser's T-SQL enums (Base) and the dialect-neutral Omni
 * enums, using one switch expression per enumeration. Each method is a pure mapping with no shared
 * state, so the methods can be called in any order. Query options, table hints, limited table
 * hints and clustering convert in both directions, and each pair inverts the other for every
 * listed member. Permissions, index kinds, column constraints and data types map one way, from
 * Base to Omni. Most methods throw ArgumentOutOfRangeException for a value they do not name, but
 * the index conversion falls back to Standard instead.
 */
using System;
using Base = Parser.TSQL.Base;
using Omni = Parser.Omni;
using OmniType = Parser.Base.OmniType;

internal partial class AstConverter
{
    /// <summary>
    /// Maps each listed permission to the Omni member with the same name, except
    /// CreateDdlEventNotification, which Omni spells CreateDDLEventNotification; a rename on either
    /// side must update that arm by hand. A switch on an enum matches by numeric value. So an
    /// integer cast to Base.PermissionType that equals no listed member, or any member not listed
    /// here, reaches the discard arm and throws ArgumentOutOfRangeException with the parameter name
    /// and the offending value. Passing null as the message leaves the exception's default text.
    /// </summary>
    private static Omni.PermissionType ToOmniPermissionType(Base.PermissionType value) =>
        value switch
        {
            Base.PermissionType.Alter => Omni.PermissionType.Alter,
            Base.PermissionType.AlterAnyApplicationRole => Omni.PermissionType.AlterAnyApplicationRole,
            Base.PermissionType.AlterAnyAssembly => Omni.PermissionType.AlterAnyAssembly,
            Base.PermissionType.AlterAnyAsymmetricKey => Omni.PermissionType.AlterAnyAsymmetricKey,
            Base.PermissionType.AlterAnyCertificate => Omni.PermissionType.AlterAnyCertificate,
            Base.PermissionType.AlterAnyContract => Omni.PermissionType.AlterAnyContract,
            Base.PermissionType.AlterAnyDatabase => Omni.PermissionType.AlterAnyDatabase,
            Base.PermissionType.AlterAnyEndpoint => Omni.PermissionType.AlterAnyEndpoint,
            Base.PermissionType.AlterAnyEventNotification => Omni.PermissionType.AlterAnyEventNotification,
            Base.PermissionType.AlterAnyFullTextCatalog => Omni.PermissionType.AlterAnyFullTextCatalog,
            Base.PermissionType.AlterAnyLogin => Omni.PermissionType.AlterAnyLogin,
            Base.PermissionType.AlterAnyMessageType => Omni.PermissionType.AlterAnyMessageType,
            Base.PermissionType.AlterAnyRemoteServiceBinding => Omni.PermissionType.AlterAnyRemoteServiceBinding,
            Base.PermissionType.AlterAnyRole => Omni.PermissionType.AlterAnyRole,
            Base.PermissionType.AlterAnyRoute => Omni.PermissionType.AlterAnyRoute,
            Base.PermissionType.AlterAnySchema => Omni.PermissionType.AlterAnySchema,
            Base.PermissionType.AlterAnyService => Omni.PermissionType.AlterAnyService,
            Base.PermissionType.AlterAnySymmetricKey => Omni.PermissionType.AlterAnySymmetricKey,
            Base.PermissionType.AlterAnyUser => Omni.PermissionType.AlterAnyUser,
            Base.PermissionType.AlterTrace => Omni.PermissionType.AlterTrace,
            Base.PermissionType.AuthenticateServer => Omni.PermissionType.AuthenticateServer,
            Base.PermissionType.Control => Omni.PermissionType.Control,
            Base.PermissionType.ControlServer => Omni.PermissionType.ControlServer,
            Base.PermissionType.CreateAnyDatabase => Omni.PermissionType.CreateAnyDatabase,
            Base.PermissionType.CreateDdlEventNotification => Omni.PermissionType.CreateDDLEventNotification,
            Base.PermissionType.Delete => Omni.PermissionType.Delete,
            Base.PermissionType.Execute => Omni.PermissionType.Execute,
            Base.PermissionType.Insert => Omni.PermissionType.Insert,
            Base.PermissionType.References => Omni.PermissionType.References,
            Base.PermissionType.Select => Omni.PermissionType.Select,
            Base.PermissionType.Update => Omni.PermissionType.Update,
            Base.PermissionType.ViewAnyDefinition => Omni.PermissionType.ViewAnyDefinition,
            Base.PermissionType.ViewDefinition => Omni.PermissionType.ViewDefinition,
            Base.PermissionType.ViewServerState => Omni.PermissionType.ViewServerState,
            _ => throw new ArgumentOutOfRangeException(nameof(value), value, null)
        };

    /// <summary>
    /// Converts query options from Omni to Base and accepts only Label and Hint; anything else
    /// throws. With ToOmniQueryOptionType it forms a round trip: Omni Label becomes Base Label and
    /// then Omni Label again, so converting a value one way and back returns the value you started
    /// with.
    /// </summary>
    private static Base.QueryOptionType ToBaseQueryOptionType(Omni.QueryOptionType value) =>
        value switch
        {
            Omni.QueryOptionType.Label => Base.QueryOptionType.Label,
            Omni.QueryOptionType.Hint => Base.QueryOptionType.Hint,
            _ => throw new ArgumentOutOfRangeException(nameof(value), value, null)
        };

    /// <summary>
    /// Reverses ToBaseQueryOptionType with the same two arms. If a member is added to either
    /// enumeration, both methods need a matching arm; otherwise the new value throws in whichever
    /// direction lacks it.
    /// </summary>
    private static Omni.QueryOptionType ToOmniQueryOptionType(Base.QueryOptionType value) =>
        value switch
        {
            Base.QueryOptionType.Label => Omni.QueryOptionType.Label,
            Base.QueryOptionType.Hint => Omni.QueryOptionType.Hint,
            _ => throw new ArgumentOutOfRangeException(nameof(value), value, null)
        };

    /// <summary>
    /// Converts the twenty named table hints from Omni to Base by identical name. Invalid is mapped
    /// like any other member rather than rejected, so an Omni Invalid comes back as Base Invalid
    /// instead of raising an exception. Only values outside the listed twenty raise
    /// ArgumentOutOfRangeException.
    /// </summary>
    private static Base.TableHintType ToBaseTableHintType(Omni.TableHintType value) =>
        value switch
        {
            Omni.TableHintType.Invalid => Base.TableHintType.Invalid,
            Omni.TableHintType.FastFirstRow => Base.TableHintType.FastFirstRow,
            Omni.TableHintType.HoldLock => Base.TableHintType.HoldLock,
            Omni.TableHintType.NoLock => Base.TableHintType.NoLock,
            Omni.TableHintType.NoWait => Base.TableHintType.NoWait,
            Omni.TableHintType.PagLock => Base.TableHintType.PagLock,
            Omni.TableHintType.ReadCommitted => Base.TableHintType.ReadCommitted,
            Omni.TableHintType.ReadCommittedLock => Base.TableHintType.ReadCommittedLock,
            Omni.TableHintType.ReadPast => Base.TableHintType.ReadPast,
            Omni.TableHintType.ReadUncommitted => Base.TableHintType.ReadUncommitted,
            Omni.TableHintType.RepeatableRead => Base.TableHintType.RepeatableRead,
            Omni.TableHintType.RowLock => Base.TableHintType.RowLock,
            Omni.TableHintType.Serializable => Base.TableHintType.Serializable,
            Omni.TableHintType.TabLock => Base.TableHintType.TabLock,
            Omni.TableHintType.TabLockX => Base.TableHintType.TabLockX,
            Omni.TableHintType.UpdLock => Base.TableHintType.UpdLock,
            Omni.TableHintType.XLock => Base.TableHintType.XLock,
            Omni.TableHintType.Index => Base.TableHintType.Index,
            Omni.TableHintType.ForceSeek => Base.TableHintType.ForceSeek,
            Omni.TableHintType.NoExpand => Base.TableHintType.NoExpand,
            _ => throw new ArgumentOutOfRangeException(nameof(value), value, null)
        };

    /// <summary>
    /// Mirrors ToBaseTableHintType over the same twenty members, so
    /// ToBaseTableHintType(ToOmniTableHintType(x)) returns x for each of them. For example, Base
    /// NoLock goes to Omni NoLock and back to Base NoLock. Keep the two arm lists in step whenever
    /// hints are added.
    /// </summary>
    private static Omni.TableHintType ToOmniTableHintType(Base.TableHintType value) =>
        value switch
        {
            Base.TableHintType.Invalid => Omni.TableHintType.Invalid,
            Base.TableHintType.FastFirstRow => Omni.TableHintType.FastFirstRow,
            Base.TableHintType.HoldLock => Omni.TableHintType.HoldLock,
            Base.TableHintType.NoLock => Omni.TableHintType.NoLock,
            Base.TableHintType.NoWait => Omni.TableHintType.NoWait,
            Base.TableHintType.PagLock => Omni.TableHintType.PagLock,
            Base.TableHintType.ReadCommitted => Omni.TableHintType.ReadCommitted,
            Base.TableHintType.ReadCommittedLock => Omni.TableHintType.ReadCommittedLock,
            Base.TableHintType.ReadPast => Omni.TableHintType.ReadPast,
            Base.TableHintType.ReadUncommitted => Omni.TableHintType.ReadUncommitted,
            Base.TableHintType.RepeatableRead => Omni.TableHintType.RepeatableRead,
            Base.TableHintType.RowLock => Omni.TableHintType.RowLock,
            Base.TableHintType.Serializable => Omni.TableHintType.Serializable,
            Base.TableHintType.TabLock => Omni.TableHintType.TabLock,
            Base.TableHintType.TabLockX => Omni.TableHintType.TabLockX,
            Base.TableHintType.UpdLock => Omni.TableHintType.UpdLock,
            Base.TableHintType.XLock => Omni.TableHintType.XLock,
            Base.TableHintType.Index => Omni.TableHintType.Index,
            Base.TableHintType.ForceSeek => Omni.TableHintType.ForceSeek,
            Base.TableHintType.NoExpand => Omni.TableHintType.NoExpand,
            _ => throw new ArgumentOutOfRangeException(nameof(value), value, null)
        };

    /// <summary>
    /// Limited hints are a separate enumeration from TableHintType, and this switch lists its own
    /// set of twenty. It includes KeepIdentity, KeepDefaults, IgnoreConstraints and IgnoreTriggers,
    /// and it has no arms for NoLock, ReadUncommitted, Index or ForceSeek. An Omni value with no
    /// arm here throws, even if its name appears in the full hint switch. Each hint must therefore
    /// be converted with the method for its own enumeration.
    /// </summary>
    private static Base.TableHintLimitedType ToBaseTableHintLimitedType(Omni.TableHintLimitedType value) =>
        value switch
        {
            Omni.TableHintLimitedType.Invalid => Base.TableHintLimitedType.Invalid,
            Omni.TableHintLimitedType.KeepIdentity => Base.TableHintLimitedType.KeepIdentity,
            Omni.TableHintLimitedType.KeepDefaults => Base.TableHintLimitedType.KeepDefaults,
            Omni.TableHintLimitedType.FastFirstRow => Base.TableHintLimitedType.FastFirstRow,
            Omni.TableHintLimitedType.HoldLock => Base.TableHintLimitedType.HoldLock,
            Omni.TableHintLimitedType.IgnoreConstraints => Base.TableHintLimitedType.IgnoreConstraints,
            Omni.TableHintLimitedType.IgnoreTriggers => Base.TableHintLimitedType.IgnoreTriggers,
            Omni.TableHintLimitedType.NoWait => Base.TableHintLimitedType.NoWait,
            Omni.TableHintLimitedType.PagLock => Base.TableHintLimitedType.PagLock,
            Omni.TableHintLimitedType.ReadCommitted => Base.TableHintLimitedType.ReadCommitted,
            Omni.TableHintLimitedType.ReadCommittedLock => Base.TableHintLimitedType.ReadCommittedLock,
            Omni.TableHintLimitedType.ReadPast => Base.TableHintLimitedType.ReadPast,
            Omni.TableHintLimitedType.RepeatableRead => Base.TableHintLimitedType.RepeatableRead,
            Omni.TableHintLimitedType.RowLock => Base.TableHintLimitedType.RowLock,
            Omni.TableHintLimitedType.Serializable => Base.TableHintLimitedType.Serializable,
            Omni.TableHintLimitedType.TabLock => Base.TableHintLimitedType.TabLock,
            Omni.TableHintLimitedType.TabLockX => Base.TableHintLimitedType.TabLockX,
            Omni.TableHintLimitedType.UpdLock => Base.TableHintLimitedType.UpdLock,
            Omni.TableHintLimitedType.XLock => Base.TableHintLimitedType.XLock,
            Omni.TableHintLimitedType.NoExpand => Base.TableHintLimitedType.NoExpand,
            _ => throw new ArgumentOutOfRangeException(nameof(value), value, null)
        };

    /// <summary>
    /// Inverts ToBaseTableHintLimitedType over the same twenty members, Invalid included. The order
    /// of the arms does not affect the result, because each arm tests a distinct constant.
    /// </summary>
    private static Omni.TableHintLimitedType ToOmniTableHintLimitedType(Base.TableHintLimitedType value) =>
        value switch
        {
            Base.TableHintLimitedType.Invalid => Omni.TableHintLimitedType.Invalid,
            Base.TableHintLimitedType.KeepIdentity => Omni.TableHintLimitedType.KeepIdentity,
            Base.TableHintLimitedType.KeepDefaults => Omni.TableHintLimitedType.KeepDefaults,
            Base.TableHintLimitedType.FastFirstRow => Omni.TableHintLimitedType.FastFirstRow,
            Base.TableHintLimitedType.HoldLock => Omni.TableHintLimitedType.HoldLock,
            Base.TableHintLimitedType.IgnoreConstraints => Omni.TableHintLimitedType.IgnoreConstraints,
            Base.TableHintLimitedType.IgnoreTriggers => Omni.TableHintLimitedType.IgnoreTriggers,
            Base.TableHintLimitedType.NoWait => Omni.TableHintLimitedType.NoWait,
            Base.TableHintLimitedType.PagLock => Omni.TableHintLimitedType.PagLock,
            Base.TableHintLimitedType.ReadCommitted => Omni.TableHintLimitedType.ReadCommitted,
            Base.TableHintLimitedType.ReadCommittedLock => Omni.TableHintLimitedType.ReadCommittedLock,
            Base.TableHintLimitedType.ReadPast => Omni.TableHintLimitedType.ReadPast,
            Base.TableHintLimitedType.RepeatableRead => Omni.TableHintLimitedType.RepeatableRead,
            Base.TableHintLimitedType.RowLock => Omni.TableHintLimitedType.RowLock,
            Base.TableHintLimitedType.Serializable => Omni.TableHintLimitedType.Serializable,
            Base.TableHintLimitedType.TabLock => Omni.TableHintLimitedType.TabLock,
            Base.TableHintLimitedType.TabLockX => Omni.TableHintLimitedType.TabLockX,
            Base.TableHintLimitedType.UpdLock => Omni.TableHintLimitedType.UpdLock,
            Base.TableHintLimitedType.XLock => Omni.TableHintLimitedType.XLock,
            Base.TableHintLimitedType.NoExpand => Omni.TableHintLimitedType.NoExpand,
            _ => throw new ArgumentOutOfRangeException(nameof(value), value, null)
        };

    /// <summary>
    /// Unlike the other conversions, this one never throws: the discard arm turns every value not
    /// named, whatever its numeric value, into Omni Standard. Two parser kinds collapse into one
    /// result, because both Columnstore and NonClusteredColumnstore give NonClusteredColumnstore,
    /// so the Omni value cannot show which one was written. For example, Base Spatial gives
    /// Spatial, Base Columnstore gives NonClusteredColumnstore, and any parser kind without an arm
    /// gives Standard.
    /// </summary>
    private static Omni.IndexType ToOmniIndexType(Base.IndexType value) =>
        value switch
        {
            Base.IndexType.Columnstore => Omni.IndexType.NonClusteredColumnstore,
            Base.IndexType.ClusteredColumnstore => Omni.IndexType.ClusteredColumnstore,
            Base.IndexType.NonClusteredColumnstore => Omni.IndexType.NonClusteredColumnstore,
            Base.IndexType.Spatial => Omni.IndexType.Spatial,
            Base.IndexType.Unique => Omni.IndexType.Unique,
            Base.IndexType.Unknown => Omni.IndexType.Unknown,
            _ => Omni.IndexType.Standard
        };

    /// <summary>
    /// Is an instance method rather than static, although its body reads no instance state. It
    /// converts None, Clustered and NonClustered by name and throws ArgumentOutOfRangeException for
    /// anything else; None is accepted like the other two, not treated as an error.
    /// </summary>
    internal Base.KeyClusteredType ToBaseKeyClusteredType(Omni.KeyClusteredType value) =>
        value switch
        {
            Omni.KeyClusteredType.None => Base.KeyClusteredType.None,
            Omni.KeyClusteredType.Clustered => Base.KeyClusteredType.Clustered,
            Omni.KeyClusteredType.NonClustered => Base.KeyClusteredType.NonClustered,
            _ => throw new ArgumentOutOfRangeException(nameof(value), value, null)
        };

    /// <summary>
    /// Inverts ToBaseKeyClusteredType, so each of the three members round-trips to itself.
    /// </summary>
    internal Omni.KeyClusteredType ToOmniKeyClusteredType(Base.KeyClusteredType value) =>
        value switch
        {
            Base.KeyClusteredType.None => Omni.KeyClusteredType.None,
            Base.KeyClusteredType.Clustered => Omni.KeyClusteredType.Clustered,
            Base.KeyClusteredType.NonClustered => Omni.KeyClusteredType.NonClustered,
            _ => throw new ArgumentOutOfRangeException(nameof(value), value, null)
        };

    /// <summary>
    /// Renames two kinds on the way: ForeignKey becomes Referential and UniqueKey becomes Unique,
    /// while the other four keep their names. The method reads no instance state. Any constraint
    /// kind outside these six throws ArgumentOutOfRangeException.
    /// </summary>
    private Omni.ColumnConstraintType ToOmniColumnConstraintType(Base.ColumnConstraintType value) =>
        value switch
        {
            Base.ColumnConstraintType.Check => Omni.ColumnConstraintType.Check,
            Base.ColumnConstraintType.Default => Omni.ColumnConstraintType.Default,
            Base.ColumnConstraintType.ForeignKey => Omni.ColumnConstraintType.Referential,
            Base.ColumnConstraintType.Nullability => Omni.ColumnConstraintType.Nullability,
            Base.ColumnConstraintType.PrimaryKey => Omni.ColumnConstraintType.PrimaryKey,
            Base.ColumnConstraintType.UniqueKey => Omni.ColumnConstraintType.Unique,
            _ => throw new ArgumentOutOfRangeException(nameof(value), value, null)
        };

    /// <summary>
    /// Maps each named parser data type to an OmniType and throws ArgumentOutOfRangeException for
    /// any type it does not name. The mapping is not one to one, so an OmniType result does not
    /// always reveal which T-SQL type produced it.
    /// </summary>
    internal static OmniType ToOmniType(Base.DataType value)
    {
        // Several arms change the name. Float becomes Double while Real becomes Float, so an
        // OmniType Float always came from Real and never from Float. SysName becomes Varchar, so
        // both Varchar and SysName yield Varchar. UserDefined becomes UserDefinedType.
        // TimeStampRowId and RowVersion stay distinct, each mapping to its own OmniType member.
        // Every other listed type keeps its name, for example Base Xml gives OmniType Xml.
        return value switch
        {
            Base.DataType.Table => OmniType.Table,
            Base.DataType.BigInt => OmniType.BigInt,
            Base.DataType.Decimal => OmniType.Decimal,
            Base.DataType.Int => OmniType.Int,
            Base.DataType.SmallInt => OmniType.SmallInt,
            Base.DataType.Money => OmniType.Money,
            Base.DataType.TinyInt => OmniType.TinyInt,
            Base.DataType.SmallMoney => OmniType.SmallMoney,
            Base.DataType.Bit => OmniType.Bit,
            Base.DataType.Float => OmniType.Double,
            Base.DataType.DateTime => OmniType.DateTime,
            Base.DataType.SmallDateTime => OmniType.SmallDateTime,
            Base.DataType.Char => OmniType.Char,
            Base.DataType.Varchar => OmniType.Varchar,
            Base.DataType.Text => OmniType.Text,
            Base.DataType.NChar => OmniType.NChar,
            Base.DataType.NVarchar => OmniType.NVarchar,
            Base.DataType.NText => OmniType.NText,
            Base.DataType.Binary => OmniType.Binary,
            Base.DataType.VarBinary => OmniType.VarBinary,
            Base.DataType.Image => OmniType.Image,
            Base.DataType.Cursor => OmniType.Cursor,
            Base.DataType.TimeStampRowId => OmniType.TimeStampRowId,
            Base.DataType.SqlVariant => OmniType.SqlVariant,
            Base.DataType.UniqueIdentifier => OmniType.UniqueIdentifier,
            Base.DataType.Xml => OmniType.Xml,
            Base.DataType.VarcharMax => OmniType.VarcharMax,
            Base.DataType.NVarcharMax => OmniType.NVarcharMax,
            Base.DataType.VarBinaryMax => OmniType.VarBinaryMax,
            Base.DataType.SysName => OmniType.Varchar,
            Base.DataType.Real => OmniType.Float,
            Base.DataType.Numeric => OmniType.Numeric,
            Base.DataType.UserDefined => OmniType.UserDefinedType,
            Base.DataType.DateTime2 => OmniType.DateTime2,
            Base.DataType.Date => OmniType.Date,
            Base.DataType.Time => OmniType.Time,
            Base.DataType.DateTimeOffset => OmniType.DateTimeOffset,
            Base.DataType.HierarchyId => OmniType.HierarchyId,
            Base.DataType.Geometry => OmniType.Geometry,
            Base.DataType.Geography => OmniType.Geography,
            Base.DataType.RowVersion => OmniType.RowVersion,
            _ => throw new ArgumentOutOfRangeException(nameof(value), value, null)
        };
    }
}
