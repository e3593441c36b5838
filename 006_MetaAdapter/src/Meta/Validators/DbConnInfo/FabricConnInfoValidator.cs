/*
 * Validates a warehouse connection: server and database must be filled in, the server must end
 * with a fixed suffix, and service-principal logins get extra credential checks. The lakehouse and
 * mirrored validators pull these rules in through Include.
 */
using FluentValidation;

using Meta.ConnInfos;
using Meta.Validators.Shared;

using Util.Extensions;

namespace Meta.Validators.DbConnInfo;

public class FabricConnInfoValidator : AbstractValidator<FabricConnInfo>
{
    public FabricConnInfoValidator()
    {
        RuleFor(a => a.Server)
            .NotEmpty()
            .HasSuffix(StringResolver.GetString(1332253493));

        RuleFor(a => a.Database)
            .NotEmpty();

        // These rules run only for service-principal logins, so other authentication types skip
        // all credential checks.
        When(a => a.AuthenticationType == SqlServerAuthenticationType.AadServicePrincipal, () =>
        {
            RuleFor(a => a.ClientId)
                .IsGuid()
                .WithName(a => a.DisplayName(nameof(FabricConnInfo.ClientId)));

            RuleFor(a => a.ClientSecret)
                .NotEmpty();

            // The tenant ID may be left blank, unlike the client ID, which must pass IsGuid.
            RuleFor(a => a.TenantId)
                .IsGuidOrEmpty();
        });
    }
}
