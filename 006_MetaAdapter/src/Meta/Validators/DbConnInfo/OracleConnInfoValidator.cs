/*
 * Checks Oracle settings: the server and port only for direct connections, and the user name, SID
 * and enum modes in every case. A wallet location is required whenever encryption is on.
 */
using FluentValidation;
using Meta.Validators.Shared;

namespace Meta.Validators.DbConnInfo;

public class OracleConnInfoValidator : AbstractValidator<ConnInfo>
{
    public OracleConnInfoValidator()
    {
        When(c => c.OracleConnectType == OracleConnectionType.Direct, () =>
        {
            RuleFor(x => x.Server).NotEmpty();
            RuleFor(x => x.Port).ValidPortRange();
        });
        RuleFor(x => x.Username).NotEmpty();

        // IsInEnum rejects integer values cast to the enum that match no declared member.
        RuleFor(x => x.OracleConnMode).IsInEnum();
        RuleFor(x => x.OracleSidMode).IsInEnum();
        RuleFor(x => x.OracleSid).NotEmpty();

        When(x => x.Encrypted, () =>
        {
            RuleFor(x => x.OracleWalletLocation)
                .NotEmpty()
                .WithMessage($"{Meta.ConnInfo.Validation.OracleWalletLocation} can not be empty when {Meta.ConnInfo.Validation.OracleEncrypted} is true");
        });
    }
}
