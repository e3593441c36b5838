/*
 * Requires the bucket URL and both parts of the access key; WithName sets the label each message
 * shows.
 */
using FluentValidation;
using Meta.ConnInfos;

namespace Meta.Validators.Storage;

public class AmazonS3ConnInfoValidator : AbstractValidator<AmazonS3ConnInfo>
{
	public AmazonS3ConnInfoValidator()
	{
		RuleFor(x => x.BucketUrl).NotEmpty().WithName("Bucket URL");
		RuleFor(x => x.AccessKeyId).NotEmpty().WithName("Access key ID");
		RuleFor(x => x.AccessKeySecret).NotEmpty().WithName("Access key secret");
	}
}
