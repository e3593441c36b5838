/*
 * Requires the lakehouse workspace and database values to be GUIDs, using the shared IsGuid rule.
 */
using FluentValidation;
using Meta.FileStorage;
using Meta.Validators.Shared;

namespace Meta.Validators.Storage;

public class FabricLakehouseStorageValidator : AbstractValidator<FabicLakehouseStorageConnInfo>
{
	public FabricLakehouseStorageValidator()
	{
		RuleFor(x => x.LakehouseWorkspace).IsGuid();
		RuleFor(x => x.LakehouseDatabase).IsGuid();
	}
}
