/*
 * Chooses when mail is sent: never, always or only on error. Each member serializes under its own
 * name and carries a readable description.
 */
using System.ComponentModel;
using System.ComponentModel.DataAnnotations;

using Util.Attributes;

namespace Util.Email;

/// <summary>The different scenarios of <see cref="Mailer"/> behavior based.</summary>
public enum MailerBehavior
{
    /// <summary>
    /// Don't send email.
    /// </summary>
    [System.Runtime.Serialization.EnumMember(Value = nameof(Never))]
    [Description("Never send email")]
    [EnumMemberFallback("Never send email", "Never send")]
    Never = 0,

    [System.Runtime.Serialization.EnumMember(Value = nameof(Always))]
    [Description(nameof(Always))]
    Always = 1,

    /// <summary>
    /// The description "On error" is also listed as a fallback string, as "Never send email" is for
    /// Never.
    /// </summary>
    [System.Runtime.Serialization.EnumMember(Value = nameof(OnError))]
    [Description("On error")]
    [EnumMemberFallback("On error")]
    OnError = 2
}
