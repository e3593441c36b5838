/*
 * Checks connection settings for the dedicated warehouse. Server and Database are always required.
 * Which credential fields are required depends on the sign-in type. Storage settings are checked
 * only for the side passed to the constructor, and the lambdas capture that side once per
 * instance. With the default Unknown, neither storage block runs.
 */
using FluentValidation;
using Meta.ConnInfos;

namespace Meta.Validators.DbConnInfo
{
    public class SynapseConnInfoValidator : AbstractValidator<SynapseConnInfo>
    {
        public SynapseConnInfoValidator(ConnectionSide side = ConnectionSide.Unknown)
        {
            RuleFor(item => item.Server).NotEmpty();
            RuleFor(item => item.Database).NotEmpty();
            // SqlServer requires only Username, and AadPassword requires Username and Password.
            // Any other type skips this block.
            When(item => item.AuthenticationType == SqlServerAuthenticationType.SqlServer || item.AuthenticationType == SqlServerAuthenticationType.AadPassword, () =>
            {
                RuleFor(item => item.Username).NotEmpty();
                When(item => item.AuthenticationType == SqlServerAuthenticationType.AadPassword, () => RuleFor(item => item.Password).NotEmpty());
            });
            When(item => item.AuthenticationType == SqlServerAuthenticationType.AadServicePrincipal, () =>
            {
                RuleFor(item => item.ClientId).NotEmpty().WithMessage(Localization.GuidNotEmpty);
                RuleFor(item => item.ClientSecret).NotEmpty().WithMessage(Localization.GuidNotEmpty);
            });


            // Targets marked ImportOnly skip the storage checks. SasToken is required only when
            // the storage sign-in type is Sas.
            When(item => side == ConnectionSide.Target && !item.ImportOnly, () =>
            {
                RuleFor(item => item.AzureConnInfo.ConnectionString).NotEmpty().WithMessage(Localization.GuidNotEmpty);
                When(
                    item => item.AzureConnInfo.AuthenticationType == AzureAuthenticationType.Sas,
                    () => RuleFor(item => item.AzureConnInfo.SasToken).NotEmpty().WithMessage(Localization.GuidNotEmpty));
            });

            When(item => side == ConnectionSide.Source && item.DataRead == SynapseConnInfo.DataReadType.PolyBase, () =>
            {
                // A null value fails at NotNull, and FluentValidation does not run the child
                // validator on null.
                RuleFor(item => item.ExportStorageInfo.AzureConnInfo).NotNull().SetValidator(new AzureConnInfoValidator());
            });
        }
    }
}
