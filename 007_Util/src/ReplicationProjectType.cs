/*
 * Lists the kinds of replication project, each serialized, described and displayed under its own
 * name, except the row-version kind, which shows a spaced label.
 */
using System.ComponentModel;
using System.ComponentModel.DataAnnotations;
using System.Runtime.Serialization;

using Util.Attributes;

namespace Util;

/// <summary>
///     The replication project types.
/// </summary>
public enum ReplicationProjectType
{
    [EnumMember(Value = nameof(Conversion))]
    [Description(nameof(Conversion))]
    [Display(Name = nameof(Conversion))]
    Conversion = 1,

    [EnumMember(Value = nameof(Replication))]
    [Description(nameof(Replication))]
    [Display(Name = nameof(Replication))]
    [EnumMemberFallback("DATAREPLICATION", "DataSynchronization")]
    Replication = 2,

    /// <summary>
    /// The value jumps from 2 to 4, so a stored 3 matches no named member.
    /// </summary>
    [EnumMember(Value = nameof(ReplicationByRowVersion))]
    [Description("Replication by row version")]
    [Display(Name = "Replication by row version")]
    ReplicationByRowVersion = 4,

    [EnumMember(Value = nameof(Bi))]
    [Description("Bidirectional replication")]
    [Display(Name = "Bidirectional replication")]
    Bi = 5,

    [EnumMember(Value = nameof(CsvToDb))]
    [Description(nameof(CsvToDb))]
    [Display(Name = nameof(CsvToDb))]
    CsvToDb = 6,

    [EnumMember(Value = nameof(Custom))]
    [Description(nameof(Custom))]
    [Display(Name = nameof(Custom))]
    Custom = 7,

    [EnumMember(Value = nameof(DataComparison))]
    [Description("Data comparison")]
    [Display(Name = "Data comparison")]
    DataComparison = 8
}
