/*
 * Column null handling: keep the default, or force NULL or NOT NULL; each member has serialized
 * and display text.
 */
using System.Runtime.Serialization;
using System.ComponentModel;
using Util.Attributes;

namespace ReplicationEngine.Options
{
    /// <summary>
    ///     Decides whether column is NULL or NOT NULL by force or default.
    /// </summary>
    public enum Nullability
    {
        [EnumMember(Value="Default")]
        [Description("Default")]
        Default = 0,
        [EnumMember(Value="Null")]
        [Description("Force NULL")]
        Null = 1,
        /// <summary>
        /// Only NotNull carries a second spelling, NOT NULL, beside its EnumMember name.
        /// </summary>
        [EnumMember(Value="NotNull")]
        [EnumMemberFallback("NOT NULL")]
        [Description("Force NOT NULL")]
        NotNull = 2
    }
}
