/*
 * Choices for copying data into the target. Each carries a serialized name, plus a display name
 * and description that users see.
 */
using System.ComponentModel;
using System.ComponentModel.DataAnnotations;
using System.Runtime.Serialization;

namespace ReplicationEngine.Options
{
    /// <summary>
    ///     Determines how data will be copied over to the target database.
    /// </summary>
    public enum DataCopying
    {
        [EnumMember(Value="None")]
        [Display(Name="None", Description="Remove all records from the target. Do not copy anything from the source.")]
        None = 0,
        [EnumMember(Value="Everything")]
        [Display(Name="Everything", Description="Remove all records from the target. Copy all records from the source.")]
        Everything = 1,
        /// <summary>
        /// Serialized and named as Delta but displayed as Added records. Its description says new
        /// rows are found by key columns.
        /// </summary>
        [EnumMember(Value="Delta")]
        [Display(Name="Added records", Description="Find and insert new records from the source to the target using the key columns.")]
        Delta = 2,
        /// <summary>
        /// Per its description, existing target rows stay in place, so each run copies every source
        /// record again on top of them.
        /// </summary>
        [EnumMember(Value="Append")]
        [Display(Name="Append records", Description="Do not tuch existing data. Copy all records from the source.")]
        Append = 3,
        // The copy modes by storage temperature that the console engine names.
        [EnumMember(Value="FullHot")]
        FullHot = 4,
        [EnumMember(Value="FullWarm")]
        FullWarm = 5,
        [EnumMember(Value="ColdHot")]
        ColdHot = 6,
        [EnumMember(Value="ColdWarm")]
        ColdWarm = 7
    }
}
