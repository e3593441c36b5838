/*
 * Checks an Azure storage connection before use. The connection string, container and directory
 * are always required. The remaining rules are grouped by login method, and only the group whose
 * AuthenticationType matches runs. A SAS connection is therefore never asked for a client secret,
 * and an AAD password connection never has its token checked.
 */
using System;
using System.Globalization;
using FluentValidation;
using Meta.ConnInfos;
using Meta.Validators.Shared;

namespace Meta.Validators.DbConnInfo;

public class AzureConnInfoValidator : AbstractValidator<AzureConnInfo>
{
    private void AadPassword()
    {
        RuleFor(_ => _.Username).NotEmpty();
        RuleFor(_ => _.Password).NotEmpty();
    }

    /// <summary>
    /// Scans the token's query-style parts for se= entries. For
    /// "?sv=x&amp;se=2030-01-01T00%3A00%3A00Z", the value is unescaped to "2030-01-01T00:00:00Z",
    /// parsed with invariant culture and compared to the current time in UTC. If several se= parts
    /// parse, the last one decides. A token with no se= part or an unparsable one counts as valid,
    /// and a null token gives an empty loop and true.
    /// </summary>
    private static bool ValidateSasTokenExpiration(string? sasToken)
    {
        var just = true;

        foreach (var segment in sasToken?.TrimStart('?').Split('&', StringSplitOptions.RemoveEmptyEntries) ?? [])
        {
            if (segment.StartsWithSimple("se=") && DateTimeOffset.TryParse(Uri.UnescapeDataString(segment.Substring(3)),
                   DateTimeFormatInfo.InvariantInfo, out var dateTimeOffset))
            {
                just = dateTimeOffset.UtcDateTime > DateTimeOffset.UtcNow;
            }
        }

        return just;
    }
    private void Sas()
    {
        RuleFor(_ => _.SasToken).NotEmpty();
        
        // The expiry rule runs only for a non-null token, so a missing token reports just the
        // NotEmpty failure.
        RuleFor(_ => _.SasToken)
            .Must(ValidateSasTokenExpiration)
            .When(v => v.SasToken != null)
            .WithMessage("SaS token has expired.");
    }
    private void AadServicePrincipal()
    {
        RuleFor(_ => _.ClientId)
            .IsGuid();
        RuleFor(_ => _.ClientSecret)
            .NotEmpty();
    }
    public AzureConnInfoValidator()
    {
        RuleFor(_ => _.ConnectionString).NotEmpty();
        RuleFor(_ => _.Container).NotEmpty();
        RuleFor(_ => _.Directory).NotEmpty();
        When(v => v.AuthenticationType == AzureAuthenticationType.AadPassword, AadPassword);
        When(v => v.AuthenticationType == AzureAuthenticationType.Sas, Sas);
        When(v => v.AuthenticationType == AzureAuthenticationType.AadServicePrincipal, AadServicePrincipal);
    }
}
