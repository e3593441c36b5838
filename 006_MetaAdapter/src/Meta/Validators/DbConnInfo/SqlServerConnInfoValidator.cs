/*
 * Checks SQL Server settings held in the shared ConnInfo type, where port and database are always
 * required and the authentication type decides which of server, username and password are.
 */
using FluentValidation;
using Meta.ConnInfos;
using Meta.Validators.Shared;

namespace Meta.Validators.DbConnInfo;

public class SqlServerConnInfoValidator : AbstractValidator<ConnInfo>
{
	public SqlServerConnInfoValidator()
	{
		// AadPassword therefore needs server, username and password, while AadInteractive needs
		// only the username of those three.
		RuleFor(x => x.Server).NotEmpty().When(a => a.SqlServerAuthenticationType is not (SqlServerAuthenticationType.Windows or SqlServerAuthenticationType.AadInteractive));
		RuleFor(x => x.Port).ValidPortRange();
		RuleFor(x => x.Username).NotEmpty().When(a => a.SqlServerAuthenticationType != SqlServerAuthenticationType.Windows);
		RuleFor(x => x.Password).NotEmpty().When(a => a.SqlServerAuthenticationType == SqlServerAuthenticationType.AadPassword);
		RuleFor(x => x.Database).NotEmpty();
	}
}
