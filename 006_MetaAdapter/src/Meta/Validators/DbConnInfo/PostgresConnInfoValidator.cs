/*
 * Checks Postgres settings: server, username and database must be set and the port must be in
 * range, while certificate files are required only for the SSL modes that use them.
 */
using FluentValidation;
using Meta.Databases.Postgres;
using Meta.Validators.Shared;

namespace Meta.Validators.DbConnInfo;

public class PostgresConnInfoValidator : AbstractValidator<PostgresConnInfo>
{
	public PostgresConnInfoValidator()
	{
		RuleFor(x => x.Server).NotEmpty();
		RuleFor(x => x.Port).ValidPortRange();
		RuleFor(x => x.Username).NotEmpty();
		RuleFor(x => x.Database).NotEmpty();
		When(a => a.Ssl.Mode is PostgresSslMode.Require or PostgresSslMode.Verify or PostgresSslMode.VerifyCA, () =>
		{
			RuleFor(a => a.Ssl.CertificateFile).NotEmptyWithName(a => a?.Ssl, StringResolver.GetString(1332252969));
		});

		// VerifyCA also meets the first When, so it needs both the certificate file and the CA
		// certificate file.
		When(a => a.Ssl.Mode == PostgresSslMode.VerifyCA, () =>
		{
			RuleFor(a => a.Ssl.CaCertificateFile).NotEmptyWithName(a => a?.Ssl, StringResolver.GetString(1332252983));
		});
	}
}
