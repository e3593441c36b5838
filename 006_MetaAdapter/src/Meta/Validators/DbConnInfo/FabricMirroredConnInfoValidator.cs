/*
 * Validates mirrored-database connections on top of the included base warehouse rules. The
 * connection side passed to the constructor chooses the extra rules: sources using a service
 * principal must supply a client ID and secret, and targets must name a workspace, with database
 * ID and private-link checks matching the lakehouse validator. Targets using a service principal
 * repeat the base credential checks.
 */
using FluentValidation;

using Meta.ConnInfos;
using Meta.Validators.Shared;

namespace Meta.Validators.DbConnInfo;

public class FabricMirroredConnInfoValidator : AbstractValidator<FabricMirroredConnInfo>
{
    public FabricMirroredConnInfoValidator(ConnectionSide side = ConnectionSide.Unknown)
    {
        // The included rules already check Server, Database and the service-principal fields for
        // every side; the rules below run in addition to them.
        Include(new FabricConnInfoValidator());

        RuleFor(a => a.Server)
            .NotEmpty();

        RuleFor(a => a.Database)
            .NotEmpty();

        // For a service-principal source, the client ID must also be non-empty, on top of the
        // IsGuid rule that comes from the included base rules.
        When(a => side == ConnectionSide.Source && a.AuthenticationType == SqlServerAuthenticationType.AadServicePrincipal, () =>
        {
            RuleFor(a => a.ClientSecret)
                .NotEmpty();

            RuleFor(a => a.ClientId)
                .NotEmpty();
        });

        // Same as the lakehouse target rules: workspace required, and a database ID required when
        // the server is a private link.
        When(a => side == ConnectionSide.Target, () =>
        {
            RuleFor(a => a.Workspace)
                .NotEmpty();

            RuleFor(a => a.DatabaseId)
                .IsGuidOrEmpty();

            RuleFor(a => a.Workspace)
                .IsGuidOrEmpty()
                .When(a => FabricConnInfo.IsPrivateLinkServer(a.Server))
                .WithMessage("The fabric connection does not support private link connections with a provided workspace GUID. Replace the workspace GUID in the server name with the prefix 'onelake'.");

            RuleFor(a => a.DatabaseId)
                .NotEmpty()
                .When(a => FabricConnInfo.IsPrivateLinkServer(a.Server))
                .WithMessage("The fabric connection requires a database ID. Add it in the connection settings.");
        });

        // Target service-principal logins get the same client ID, secret and tenant checks the
        // included base rules already apply.
        When(a => side == ConnectionSide.Target && a.AuthenticationType == SqlServerAuthenticationType.AadServicePrincipal, () =>
        {
            RuleFor(a => a.ClientId)
                .IsGuid();

            RuleFor(a => a.ClientSecret)
                .NotEmpty();

            RuleFor(a => a.TenantId)
                .IsGuidOrEmpty();
        });
    }
}
