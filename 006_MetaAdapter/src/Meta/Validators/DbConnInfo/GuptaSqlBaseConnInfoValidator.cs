/*
 * Checks SQLBase connection settings: a server in 'host,port' form, a port in the valid range, a
 * user name and a database.
 */
using FluentValidation;
using Meta.Validators.Shared;

namespace Meta.Validators.DbConnInfo;

public class GuptaSqlBaseConnInfoValidator : AbstractValidator<Meta.ConnInfo>
{
    public GuptaSqlBaseConnInfoValidator()
    {
        RuleFor(x => x.Server)
            .NotEmpty()
            .Must(static v =>
            {
                var isValid = !string.IsNullOrEmpty(v);
                if (isValid)
                    isValid = v!.Split(',').Length == 2;

                return isValid;
            })
            .WithMessage(
                "Supplied server name invalid ('{PropertyValue}')." +
                Environment.NewLine + "Supply name or IP address and port separated by a comma");

        RuleFor(x => x.Port)
            .ValidPortRange();
        RuleFor(x => x.Username)
            .NotEmpty();
        RuleFor(x => x.Database)
            .NotEmpty();
    }
}
