/*
 * Validates lakehouse connections by reusing the base warehouse rules and adding workspace and
 * database ID checks that apply only when the connection is a target.
 */
using FluentValidation;

using Meta.ConnInfos;
using Meta.Validators.Shared;

namespace Meta.Validators.DbConnInfo;

public class FabricLakehouseConnInfoValidator : AbstractValidator<FabricLakehouseConnInfo>
{
    public FabricLakehouseConnInfoValidator(ConnectionSide side = ConnectionSide.Unknown)
    {
        Include(new FabricConnInfoValidator());

        // The side comes from the constructor, not from the validated object, so it is fixed for
        // this validator instance; with the default Unknown, none of these rules ever run.
        When(a => side == ConnectionSide.Target, () =>
        {
            RuleFor(a => a.Workspace)
                .NotEmpty();

            RuleFor(a => a.DatabaseId)
                .IsGuidOrEmpty();

            // This second Workspace rule applies only when IsPrivateLinkServer reports true for
            // the server; otherwise only NotEmpty applies.
            RuleFor(a => a.Workspace)
                .IsGuidOrEmpty()
                .When(a => FabricConnInfo.IsPrivateLinkServer(a.Server))
                .WithMessage("The fabric connection does not support private link connections with a provided workspace GUID. Replace the workspace GUID in the server name with the prefix 'onelake'.");

            // The database ID may be empty for ordinary targets but is required behind a private
            // link.
            RuleFor(a => a.DatabaseId)
                .NotEmpty()
                .When(a => FabricConnInfo.IsPrivateLinkServer(a.Server))
                .WithMessage("The fabric connection requires a database ID. Add it in the connection settings.");
        });
    }
}
