/*
 * Validates Fabric warehouse settings by first including the shared Fabric rules. Only when the
 * validator is built for the target side does it also validate the import storage, and it requires
 * a GUID TenantId when staging goes through a Fabric lakehouse with service-principal
 * authentication.
 */
using FluentValidation;
using Meta.ConnInfos;
using Meta.FileStorage;
using Meta.Validators.Shared;
using Meta.Validators.Storage;

namespace Meta.Validators.DbConnInfo;

public class FabricWarehouseConnInfoValidator : AbstractValidator<FabricWarehouseConnInfo>
{
    public FabricWarehouseConnInfoValidator(ConnectionSide side = ConnectionSide.Unknown)
    {
        Include(new FabricConnInfoValidator());

        // The side is fixed when the validator is constructed, so a validator built with the
        // default Unknown never applies these target rules.
        When(connInfo => side == ConnectionSide.Target, () =>
        {
            RuleFor(x => x.ImportStorageInfo)
                .SetValidator(
                    new StorageConnInfoValidator(EngineType.Unknown));

            When(x => x is
                    { ImportOnly: false, ImportStorageInfo.StorageType: StorageType.FabricLakehouse } and
                    { ImportStorageInfo.AzureConnInfo.AuthenticationType: AzureAuthenticationType.AadServicePrincipal },
                () =>
                {
                    RuleFor(x => x.TenantId)
                        .IsGuid();
                });
        });
    }
}
