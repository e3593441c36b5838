/*
 * Checks a BigQuery connection description before use. The project id is always required.
 * Credential text is checked according to the chosen credential type. The dataset id is required
 * only when the connection is the target side. The side is fixed when the validator is built, so
 * each side needs its own validator instance.
 */
using System;
using FluentValidation;
using Meta.ConnInfos;
using Meta.Databases.Google;
using Util.Extensions;

namespace Meta.Validators.DbConnInfo
{
    public class BigQueryConnInfoValidator : AbstractValidator<BigQueryConnInfo>
    {
        public BigQueryConnInfoValidator(ConnectionSide side = ConnectionSide.Unknown)
        {
            RuleFor(x => x.ProjectId)
                .NotEmpty()
                .WithName(nameof(BigQueryConnInfo.ProjectId));

            When(c => c.GoogleCredential.Type == GoogleCredentialType.Json, () =>
            {
                RuleFor(c => c.GoogleCredential.Json)
                    .NotEmpty()
                    .Must(IsValidJson)
                    .WithMessage($"{nameof(BigQueryConnInfo.GoogleCredential)} must be a valid {GoogleCredentialType.Json.DisplayName()}.")
                    .WithName(GoogleCredentialType.Json.DisplayName());
            });

            When(c => c.GoogleCredential.Type == GoogleCredentialType.JsonFile, () =>
            {
                RuleFor(c => c.GoogleCredential.JsonFile)
                    .NotEmpty()
                    .WithName(GoogleCredentialType.JsonFile.DisplayName());
            });

            When(x => side == ConnectionSide.Target, () =>
            {
                RuleFor(c => c.DatasetId)
                    .NotEmpty()
                    .WithName(nameof(BigQueryConnInfo.DatasetId));
            });
        }

        /// <summary>
        /// Blank text fails before parsing, which also keeps null away from the parser. Parsing
        /// checks only the syntax, so any valid JSON value passes, even a bare number such as "42".
        /// </summary>
        private static bool IsValidJson(string text)
        {
            if (String.IsNullOrWhiteSpace(text))
            {
                return false;
            }
            try
            {
                System.Text.Json.JsonDocument.Parse(text);
                return true;
            }
            catch (System.Text.Json.JsonException)
            {
                return false;
            }
        }
    }
}
