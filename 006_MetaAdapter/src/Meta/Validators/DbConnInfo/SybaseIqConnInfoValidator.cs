/*
 * Requires server, username and database on a shared ConnInfo; unlike the SQL Server rules, this
 * validator does not check the port.
 */
using FluentValidation;
using Meta.ConnInfos;

namespace Meta.Validators.DbConnInfo;

public class SybaseIqConnInfoValidator : AbstractValidator<ConnInfo>
{
	public SybaseIqConnInfoValidator()
	{
		RuleFor(x => x.Server).NotEmpty();
		RuleFor(x => x.Username).NotEmpty();
		RuleFor(x => x.Database).NotEmpty();
	}
}
