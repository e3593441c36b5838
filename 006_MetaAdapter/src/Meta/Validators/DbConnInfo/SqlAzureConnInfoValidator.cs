/*
 * Checks Azure SQL settings, where the credentials that are required depend on the authentication
 * type.
 */
using FluentValidation;
using Meta.ConnInfos;
using Meta.Validators.Shared;

namespace Meta.Validators.DbConnInfo;

public class SqlAzureConnInfoValidator : AbstractValidator<SqlAzureConnInfo>
{
	public SqlAzureConnInfoValidator()
	{
		RuleFor(x => x.Server).HasSuffix(".database.windows.net");
		When(a => a.AuthenticationType is SqlServerAuthenticationType.SqlServer or SqlServerAuthenticationType.AadPassword, () =>
		{
			RuleFor(a => a.Username).NotEmpty();
			// This inner When narrows the outer one, so SqlServer authentication needs only a
			// username, while AadPassword needs a password as well.
			RuleFor(a => a.Password).NotEmpty().When(a => a.AuthenticationType == SqlServerAuthenticationType.AadPassword);
		});
		RuleFor(a => a.Database).NotEmpty();
	}
}
