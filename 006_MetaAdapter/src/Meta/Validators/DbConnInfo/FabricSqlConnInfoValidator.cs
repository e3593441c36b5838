/*
 * Validates Fabric SQL connection settings: a non-empty server ending in the on-demand Synapse
 * host suffix, a database name, and credentials that depend on the authentication type. When no
 * DbUniqueId is given, the database name itself must end in a dash and a GUID, which
 * IsSuffixedGuid checks.
 */
using FluentValidation;
using Meta.ConnInfos;
using Meta.Validators.Shared;
using Util.Extensions;

namespace Meta.Validators.DbConnInfo;

public class FabricSqlConnInfoValidator : AbstractValidator<FabricSqlConnInfo>
{
    public FabricSqlConnInfoValidator()
    {
        RuleFor(x => x.Server)
            .NotEmpty()
            .HasSuffix("-ondemand.sql.azuresynapse.net");

        RuleFor(x => x.DbUniqueId)
            .IsGuidOrEmpty()
            .WithName(c => c.DisplayName(FabricSqlConnInfo.Validation.DbUniqueIdName));

        RuleFor(x => x.Database)
            .NotEmpty();

        // IsGuidOrEmpty above lets an empty DbUniqueId pass, and in that case the database name
        // must carry the GUID suffix instead.
        When(x => x.DbUniqueId.IsNullOrWhiteSpace(), () =>
        {
            RuleFor(x => x.Database)
                .Must(IsSuffixedGuid)
                .WithMessage("Database name must end with '_OD' when DbUniqueId is not provided");
        });

        When(c => c.AuthenticationType == SqlServerAuthenticationType.AadServicePrincipal, () =>
        {
            RuleFor(x => x.ClientId)
                .IsGuid()
                .WithName(c => c.DisplayName(FabricSqlConnInfo.Validation.ClientId));

            RuleFor(x => x.ClientSecret)
                .NotEmpty();
        });

        When(c => c.AuthenticationType == SqlServerAuthenticationType.AadPassword, () =>
        {
            RuleFor(x => x.Username)
                .NotEmpty();

            RuleFor(x => x.Password)
                .NotEmpty()
                .When(c => c.AuthenticationType == SqlServerAuthenticationType.AadPassword);
        });
    }

    internal static bool IsSuffixedGuid(string? candidate)
    {
        var isValid = false;
        if (!candidate.HasContent())
            return isValid;

        const int GuidLength = 36;

        // The name needs at least 38 characters: 36 for the GUID, one dash, and at least one
        // character before the dash.
        if (candidate!.Length < GuidLength + 2)
            return isValid;

        // For a 42-character name the index is 42 - 37 = 5, which is the character just before the
        // last 36.
        var index = candidate.Length - (GuidLength + 1);
        if (candidate[index] != '-')
            return isValid;

        // Format "D" accepts only the hyphenated 8-4-4-4-12 form, with no braces.
        isValid = Guid.TryParseExact(candidate.AsSpan()[^GuidLength..], "D".AsSpan(), out _);
        return isValid;
    }
}
