/*
 * Requires either the ODBC connection string or the DSN, depending on OdbcConnMode; in any other
 * mode neither field is checked.
 */
using FluentValidation;

namespace Meta.Validators.DbConnInfo;

public class OdbcConnInfoValidator : AbstractValidator<ConnInfo>
{
    public OdbcConnInfoValidator()
    {
        When(c => c.OdbcConnMode == OdbcConnectionMode.ConnectionString, () => { RuleFor(x => x.OdbcConnectionString).NotEmpty(); });

        When(c => c.OdbcConnMode == OdbcConnectionMode.Dsn, () => { RuleFor(x => x.OdbcDsn).NotEmpty(); });
    }
}
