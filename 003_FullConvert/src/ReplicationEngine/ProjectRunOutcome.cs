/*
 * Outcomes of a run. Each member carries a Description text for display and an EnumMember string
 * for serializers that honor it. Values run from 1 to 5.
 */
using System;
using System.Runtime.Serialization;
using System.Linq;
using Util.Attributes;
using System.ComponentModel;

#nullable enable

namespace ReplicationEngine
{
    /// <summary>
    ///     <para>Represents the outcome of a replication (or other one-time) run of a <see cref="Project" />.</para>
    /// </summary>
    /// <remarks>
    ///     <para>ViewModel can not make accurate guesses about the nature of operation exceptions (<see cref="System.Exception" /> instances). They do not share a common type or hierarchy and it would
    ///     be risky stretch them. Error messages like "Failed opening SQL connection." could mean anything from wrong authentication to TCP Port 1433 being blocked. This outcome enum acts as a
    ///     intermediary that sits between the worker (producing results) and the user interface (consuming them).</para>
    ///     <para>As soon as the outcome values is known it should be reported as early and broadly as possible. The worker for example may detect connection failure by seeing a known C# exception.
    ///     It will then forward that exception and the outcome to its parent work item (e.g. the hosting Connect work item). The worker will not set the <see cref="Project.RunOutcome" /> directly.
    ///     Neither will the work item either, because it might not know whether it is a connection or target problem. The engine main level takes over and reads the outcome from the most nested
    ///     work item or worker. Then it can apply and its outcome to the <see cref="Project" />.</para>
    /// </remarks>
    public enum ProjectRunOutcome
    {
        /// <summary>
        /// No member is 0, so a default-initialized field holds a value that names no outcome and
        /// has no Description.
        /// </summary>
        [DescriptionAttribute("Perfect")]
        [EnumMember(Value="Perfect")]
        Perfect = 1,
        /// <summary>
        /// Every EnumMember string repeats its member name, while the Description texts differ
        /// (HasErrors shows as Errored). Serializers that honor EnumMember use these literal
        /// strings, so the strings stay the same even if a member is renamed.
        /// </summary>
        [DescriptionAttribute("Errored")]
        [EnumMember(Value="HasErrors")]
        HasErrors = 2,
        [DescriptionAttribute("Canceled")]
        [EnumMember(Value="UserCanceled")]
        UserCanceled = 3,
        /// <summary>
        /// Fatal error and Connection failed are display texts with spaces, unlike their EnumMember
        /// strings.
        /// </summary>
        [DescriptionAttribute("Fatal error")]
        [EnumMember(Value="FatalError")]
        FatalError = 4,
        [DescriptionAttribute("Connection failed")]
        [EnumMember(Value="ConnectionFailed")]
        ConnectionFailed = 5,
    }
}
