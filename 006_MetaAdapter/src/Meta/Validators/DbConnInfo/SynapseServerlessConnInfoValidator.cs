/*
 * Validates serverless warehouse connection settings in the same way as the dedicated form.
 * Credentials are checked only for the SqlServer and AadPassword sign-in types, so other types
 * need no credential fields here. Storage checks depend on the side passed to the constructor.
 */
using FluentValidation;
using Meta.Databases.SynapseServerless;
using Meta.ConnInfos;

namespace Meta.Validators.DbConnInfo
{
    public class SynapseServerlessConnInfoValidator : AbstractValidator<SynapseServerlessConnInfo>
    {
        public SynapseServerlessConnInfoValidator(ConnectionSide side = ConnectionSide.Unknown)
        {
            RuleFor(item => item.Server).NotEmpty();
            RuleFor(item => item.Database).NotEmpty();
            When(item => item.AuthenticationType == SqlServerAuthenticationType.SqlServer || item.AuthenticationType == SqlServerAuthenticationType.AadPassword, () =>
            {
                RuleFor(item => item.Username).NotEmpty();
                // Password is required only with AadPassword; SqlServer needs just Username.
                When(item => item.AuthenticationType == SqlServerAuthenticationType.AadPassword, () => RuleFor(item => item.Password).NotEmpty());
            });

            When(item => side == ConnectionSide.Target && !item.ImportOnly, () =>
            {
                RuleFor(item => item.AzureConnInfo.ConnectionString).NotEmpty().WithMessage(Localization.GuidNotEmpty);
                // Only the Sas type adds a token requirement; other storage sign-in types need
                // just the connection string.
                When(
                    item => item.AzureConnInfo.AuthenticationType == AzureAuthenticationType.Sas,
                    () => RuleFor(item => item.AzureConnInfo.SasToken).NotEmpty());
            });

            When(item => side == ConnectionSide.Source && item.DataRead == SynapseServerlessConnInfo.DataReadType.PolyBase, () =>
            {
                // A missing storage info is reported by NotNull, and the child validator then runs
                // only on a non-null value.
                RuleFor(item => item.ExportStorageInfo.AzureConnInfo).NotNull().SetValidator(new AzureConnInfoValidator());
            });
        }
    }
}
