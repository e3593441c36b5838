/*
 * Data validation modes, from comparing record counts up to comparing every row and column. Each
 * mode carries a serialized name and a description.
 */
using System.ComponentModel;
using System.ComponentModel.DataAnnotations;
using System.Runtime.Serialization;

namespace ReplicationEngine.Options
{
    public enum DataValidation
    {
        /// <summary>
        /// Only None lacks a Display attribute, so code that reads Display finds none on it.
        /// </summary>
        [EnumMember(Value="None")]
        [Description("None")]
        None = 0,
        [EnumMember(Value="RecordCount")]
        [Description("Record count")]
        [Display(Name = "Record count", Description = "Compares the record count of the source and target tables.")]
        RecordCount = 1,
        /// <summary>
        /// No member has the value 2: TableHash is 3, so the numbers are not consecutive.
        /// </summary>
        [EnumMember(Value="TableHash")]
        [Description("Table hash comparison")]
        [Display(Name = "Table hash comparison", Description = "Creates a hash of all of the data in the source and target tables and then compares it.")]
        TableHash = 3,
        [EnumMember(Value="RecordComparison")]
        [Description("Record comparison")]
        [Display(Name = "Record comparison", Description = "Compares the row/column values of all data between source and target tables.")]
        RecordComparison = 4,
        // A comparison of the key columns only.
        [EnumMember(Value="KeyOnly")]
        [Description("Key comparison")]
        KeyOnly = 5
    }
}
