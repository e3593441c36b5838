/*
 * Chooses between dropping and recreating target tables or expecting them to exist. Each member
 * carries an EnumMember name, fallback spellings, a description and an XmlEnum name.
 */
using System.Runtime.Serialization;
using System.ComponentModel;
using Util.Attributes;
using System.Xml.Serialization;

namespace ReplicationEngine.Options
{
    /// <summary>
    ///     Decides whether to drop existing tables or re-use them.
    /// </summary>
    public enum TableCreation
    {
        /// <summary>
        /// XmlSerializer writes this member as Create, its XmlEnum name, which differs from its
        /// EnumMember value, Recreate.
        /// </summary>
        [EnumMember(Value="Recreate")]
        [EnumMemberFallback("RECREATE", "RECREATE TABLES", "CREATE", "CREATE TABLES")]
        [Description("Recreate")]
        [XmlEnum("Create")]
        Recreate = 0,
        [EnumMember(Value="ExpectExisting")]
        [EnumMemberFallback("EXPECTEXISTING", "EXISTING", "EXPECT EXISTING", "EXPECT EXISTING TABLES")]
        [Description("Expect existing")]
        [XmlEnum("Expect existing")]
        ExpectExisting = 1
    }
}
