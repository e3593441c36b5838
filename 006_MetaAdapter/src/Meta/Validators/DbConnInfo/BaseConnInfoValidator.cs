/*
 * Applies the generic connection checks: port range, username and database always, and a server
 * name for every engine except Firebird.
 */
using FluentValidation;
using Meta.ConnInfos;
using Meta.Validators.Shared;

namespace Meta.Validators.DbConnInfo;

public class BaseConnInfoValidator : AbstractValidator<ConnInfo>
{
    private void FileBaseValidator()
    {
        RuleFor(_ => _.Server).NotEmpty();
    }
    public BaseConnInfoValidator()
    {
        // Firebird is exempt from the server check, so a Firebird connection with no server still
        // passes.
        When(_ => _.Type != EngineType.Firebird, FileBaseValidator);

        RuleFor(_ => _.Port).ValidPortRange();
        RuleFor(_ => _.Username).NotEmpty();
        RuleFor(_ => _.Database).NotEmpty();
    }
}
