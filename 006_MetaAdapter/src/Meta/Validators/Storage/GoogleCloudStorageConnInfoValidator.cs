/*
 * Requires a Google Cloud Storage bucket name and holds a helper that tests whether a string
 * parses as JSON.
 */
using System.Text.Json;
using FluentValidation;
using Meta.FileStorage.GoogleCloud;
using Util.Extensions;

namespace Meta.Validators.Storage;

public class GoogleCloudStorageConnInfoValidator : AbstractValidator<GoogleCloudStorageConnInfo>
{
	public GoogleCloudStorageConnInfoValidator()
	{
		RuleFor(x => x.BucketName).NotEmpty().WithName("Bucket name");
	}

	/// <summary>
	/// Returns false for null or empty text and for text that JsonDocument.Parse rejects, and true
	/// otherwise.
	/// </summary>
	private static bool IsJsonValid(string value)
	{
		if (value.IsNullOrEmpty())
			return false;

		try
		{
			JsonDocument.Parse(value);
			return true;
		}
		catch (JsonException)
		{
			return false;
		}
	}
}
