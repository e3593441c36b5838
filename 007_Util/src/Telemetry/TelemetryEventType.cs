/*
 * Names the client telemetry events, each serialized as a short hyphenated wire name grouped by
 * prefix: app, license, wizard, project, connection, data type and run.
 */
namespace Util.Telemetry;

using System.Runtime.Serialization;


/// <summary>
/// The client telemetry events.
/// </summary>
public enum TelemetryEventType
{
    /// <summary>
    /// Only this member has an explicit value and the rest count up from it, so AppStart is 1 and
    /// RunError is 22. Inserting a member shifts the number of every member after it.
    /// </summary>
    [EnumMember(Value = "tel-changed")]
    TelemetryChangedEvent = 0,

    [EnumMember(Value = "app-start")]
    AppStart,

    [EnumMember(Value = "app-stop")]
    AppStop,

    [EnumMember(Value = "app-error")]
    AppError,

    [EnumMember(Value = "app-crash")]
    AppCrash,

    [EnumMember(Value = "lic-act")]
    LicenseActivate,

    [EnumMember(Value = "lic-deact")]
    LicenseDeactivate,

    [EnumMember(Value = "lic-error")]
    LicenseError,

    [EnumMember(Value = "wiz-start")]
    WizStart,

    [EnumMember(Value = "wiz-source")]
    WizSource,

    [EnumMember(Value = "wiz-target")]
    WizTarget,

    [EnumMember(Value = "wiz-finish")]
    WizFinish,

    /// <summary>
    /// The wire name "wiz-detection" does not follow the member name WizDbDetect.
    /// </summary>
    [EnumMember(Value = "wiz-detection")]
    WizDbDetect,

    [EnumMember(Value = "proj-create")]
    ProjectCreate,

    [EnumMember(Value = "proj-open")]
    ProjectOpen,

    [EnumMember(Value = "proj-error")]
    ProjectError,

    [EnumMember(Value = "conn-source")]
    ConnSource,

    [EnumMember(Value = "conn-target")]
    ConnTarget,

    [EnumMember(Value = "conn-error")]
    ConnError,

    [EnumMember(Value = "datatype-unknown")]
    DataTypeUnknown,

    [EnumMember(Value = "run-start")]
    RunStart,

    [EnumMember(Value = "run-finish")]
    RunFinish,

    [EnumMember(Value = "run-error")]
    RunError,

    /// <summary>
    /// The figures of a finished run (its report dictionary), sent for analysis.
    /// </summary>
    [EnumMember(Value = "analytics")]
    Analytics
}
