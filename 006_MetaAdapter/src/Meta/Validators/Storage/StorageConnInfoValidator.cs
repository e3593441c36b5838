/*
 * Validates a storage connection by picking rules from its StorageType, so only the settings block
 * for the chosen storage is checked. Each cloud type hands its nested settings to that type's own
 * validator. LocalStorage only needs a staging folder, and only when the engine passed to the
 * constructor is neither CSV nor Parquet.
 */
using FluentValidation;
using Meta;
using Meta.ConnInfos;
using Meta.FileStorage;
using Meta.FileStorage.GoogleCloud;
using Meta.Validators.DbConnInfo;

namespace Meta.Validators.Storage
{

    public class StorageConnInfoValidator : AbstractValidator<StorageConnInfo>
    {
        /// <summary>
        /// type defaults to Unknown, so the staging-folder rule applies unless a caller names CSV
        /// or Parquet.
        /// </summary>
        // The shared validator for storages of no particular engine, which Storage uses.
        public static StorageConnInfoValidator Validator { get; } = new();

        public StorageConnInfoValidator(EngineType type = EngineType.Unknown)
        {
            When(a => a.StorageType == StorageType.AmazonS3, () =>
            {
                RuleFor(a => a.AmazonS3ConnInfo).SetValidator(new AmazonS3ConnInfoValidator());
            });

            // Both Azure storage kinds are checked against the same AzureConnInfo rules.
            When(a => a.StorageType == StorageType.AzureStorage || a.StorageType == StorageType.AzureKeyVaultService, () =>
            {
                RuleFor(a => a.AzureConnInfo).SetValidator(new AzureConnInfoValidator());
            });

            When(a => a.StorageType == StorageType.FabricLakehouse, () =>
            {
                RuleFor(a => a.FabicLakehouseStorageConnInfo).SetValidator(new FabricLakehouseStorageValidator());
            });

            When(a => a.StorageType == StorageType.GoogleCloudStorage, () =>
            {
                RuleFor(a => a.GoogleCloudStorageConnInfo).SetValidator(new GoogleCloudStorageConnInfoValidator());
            });

            // Example: LocalStorage with type Parquet matches no When block, so an empty
            // StagingFolder still passes.
            When(a => a.StorageType == StorageType.LocalStorage && !(type == EngineType.CSV || type == EngineType.Parquet), () =>
            {
                RuleFor(a => a.StagingFolder).NotEmpty().WithMessage("Please provide a value for Staging Folder");
            });
            
        }
    }
}
