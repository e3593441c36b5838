/*
 * Requires a MySQL connection to have a valid port, a user name and a database; the server is not
 * checked here.
 */
using FluentValidation;
using Meta.Validators.Shared;

namespace Meta.Validators.DbConnInfo;

public class MySQLConnInfoValidator : AbstractValidator<Meta.ConnInfo>
{
    public MySQLConnInfoValidator()
    {
        RuleFor(x => x.Port)
            .ValidPortRange();
        RuleFor(x => x.Username)
            .NotEmpty();
        RuleFor(x => x.Database)
            .NotEmpty();
    }
}
