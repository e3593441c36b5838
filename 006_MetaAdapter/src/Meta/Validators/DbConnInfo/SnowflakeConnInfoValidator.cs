/*
 * Requires a Snowflake host ending in the cloud domain suffix, a port in range, and a username and
 * database.
 */
using FluentValidation;
using Meta.ConnInfos;
using Meta.Validators.Shared;

namespace Meta.Validators.DbConnInfo;

public class SnowflakeConnInfoValidator : AbstractValidator<SnowflakeConnInfo>
{
	public SnowflakeConnInfoValidator()
	{
		RuleFor(x => x.Host).HasSuffix(".snowflakecomputing.com");
		RuleFor(x => x.Port).ValidPortRange();
		RuleFor(x => x.Username).NotEmpty();
		RuleFor(x => x.Database).NotEmpty();
	}
}
