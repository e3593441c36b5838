/*
 * Connection scope of a worker, with Description text for display and EnumMember names for
 * serialization.
 */
using System.ComponentModel;
using ReplicationEngine.Options;
using System.Runtime.Serialization;

#nullable enable

namespace ReplicationEngine
{
    /// <summary>
    ///     Value representing whether a worker must connect to source, target or ingestion domain in availability of different protocols.
    /// </summary>
    public enum WorkerConnectivity
    {
        /// <summary>
        /// Values start at 3, so zero, the default, names no member.
        /// </summary>
        [EnumMember(Value="SourceAndTarget")]
        [Description("Source and Target")]
        SourceAndTarget = 3,
        [EnumMember(Value="Ingestion")]
        [Description("Ingestion")]
        Ingestion = 4,
    }
}
