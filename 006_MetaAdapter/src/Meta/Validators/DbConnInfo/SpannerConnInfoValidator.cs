/*
 * Checks a Spanner connection description. Project, instance and database are always required.
 * Credential text is checked according to the chosen credential type, and each failed check has
 * its own message. For the target side with Dataflow import, the Cloud Storage connection inside
 * the import storage settings is checked by its own storage validator as a nested rule.
 */
using System;
using FluentValidation;
using Meta.Databases.Google;
using Meta.Databases.Spanner;
using Meta.FileStorage.GoogleCloud;
using Meta.Validators.Storage;
using Util.Extensions;

namespace Meta.Validators.DbConnInfo
{
    public class SpannerConnInfoValidator : AbstractValidator<SpannerConnInfo>
    {
        public SpannerConnInfoValidator(ConnectionSide side = ConnectionSide.Unknown)
        {
            RuleFor(x => x.ProjectId).NotEmpty();
            RuleFor(x => x.InstanceId).NotEmpty();
            RuleFor(x => x.Database).NotEmpty();

            When(c => c.GoogleCredential.Type == GoogleCredentialType.Json, () =>
            {
                RuleFor(c => c.GoogleCredential.Json)
                    .NotEmpty()
                    .WithMessage("Google credential JSON must not be empty.")
                    .Must(IsValidJson)
                    .WithMessage($"{nameof(SpannerConnInfo.GoogleCredential)} must be a valid {GoogleCredentialType.Json.DisplayName()}.");
            });

            When(c => c.GoogleCredential.Type == GoogleCredentialType.JsonFile, () =>
            {
                RuleFor(c => c.GoogleCredential.JsonFile).NotEmpty()
                    .WithMessage("connInfo must be a valid JSON file");
            });

            // The side comes from the constructor and the import type from the object being
            // validated, and both must match. A source-side connection, or one not using Dataflow,
            // never has its storage checked.
            When(x => side == ConnectionSide.Target && x.ImportType == SpannerConnInfo.ImportDataType.Dataflow, () =>
            {
                RuleFor(c => c.ImportStorageInfo.GoogleCloudStorageConnInfo).SetValidator(new GoogleCloudStorageConnInfoValidator());
            });
        }

        /// <summary>
        /// Blank text fails, and any text JsonDocument can parse passes.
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
