/*
 * Validates an Azure SQL Hyperscale connection. The server name must carry the
 * .database.windows.net suffix and the database is required. Login fields are checked only for SQL
 * Server and AAD password logins.
 */
using FluentValidation;
using Meta.ConnInfos;
using Meta.Validators.Shared;

namespace Meta.Validators.DbConnInfo;

public class AzureSqlHyperscaleConnInfoValidator : AbstractValidator<AzureSqlHyperscaleConnInfo>
{
    private void UserNameAndPasswordAuthentication()
    {
        RuleFor(_ => _.Username).NotEmpty();
        // Inside this group the username is required for both logins, but the password only for
        // AadPassword, so a SqlServer login passes with an empty password.
        RuleFor(_ => _.Password).NotEmpty()
            .When(_ => _.AuthenticationType == SqlServerAuthenticationType.AadPassword);
    }
    public AzureSqlHyperscaleConnInfoValidator()
    {
        RuleFor(_ => _.Server)
            .HasSuffix(".database.windows.net");
        When(_ => _.AuthenticationType is SqlServerAuthenticationType.SqlServer or SqlServerAuthenticationType.AadPassword, UserNameAndPasswordAuthentication);
        RuleFor(_ => _.Database).NotEmpty();
    }
}
