/*
 * Extension methods that bundle common FluentValidation rule chains for settings properties:
 * prefix and suffix checks, a port range, a required field with a display name, and GUID format
 * checks. Each method returns the builder, so callers can chain more rules after it.
 */
using FluentValidation;
using Util.Extensions;

namespace Meta.Validators.Shared;

public static class Validators
{
    public static IRuleBuilderOptions<T, string> HasPrefix<T>(
        this IRuleBuilder<T, string> ruleBuilder,
        string prefix
    ) =>
        ruleBuilder
            .NotEmpty()
            .Must(it => it.StartsWithSimple(prefix))
            .WithMessage($"'{{PropertyName}}' must start with '{prefix}'.")
            .Must(it => it != prefix)
            .WithMessage($"'{{PropertyName}}' must have something after '{prefix}'.");

    /// <summary>
    /// The same checks as HasPrefix, applied to the end of the value. With the suffix ".json",
    /// "a.json" passes, while ".json" alone fails the second message.
    /// </summary>
    public static IRuleBuilderOptions<T, string> HasSuffix<T>(
        this IRuleBuilder<T, string> ruleBuilder,
        string suffix
    ) =>
        ruleBuilder
            .NotEmpty()
            .Must(it => it.EndsWithSimple(suffix))
            .WithMessage($"'{{PropertyName}}' must end with '{suffix}'.")
            .Must(it => it != suffix)
            .WithMessage($"'{{PropertyName}}' must have something before '{suffix}'.");

    /// <summary>
    /// NotEmpty rejects 0, the default for int, and InclusiveBetween bounds the rest. So 1 and
    /// 65535 pass, while 0, -1 and 65536 fail.
    /// </summary>
    public static IRuleBuilderOptions<T, int> ValidPortRange<T>(this IRuleBuilder<T, int> ruleBuilder) =>
        ruleBuilder.NotEmpty().InclusiveBetween(1, 65535);

    /// <summary>
    /// The error label comes from Display on the parent object. When that Name is null,
    /// propertyName is used as the label instead.
    /// </summary>
    public static IRuleBuilderOptions<T, TProperty> NotEmptyWithName<T, TProperty>(
        this IRuleBuilderInitial<T, TProperty> options,
        Func<T, object?> getParentObject,
        string propertyName
    ) =>
        options
            .NotEmpty()
            .WithName(item => getParentObject(item).Display(propertyName).Name ?? propertyName);

    public static IRuleBuilderOptions<T, TProperty> IsGuid<T, TProperty>(this IRuleBuilder<T, TProperty> ruleBuilder) =>
        ruleBuilder.NotEmpty().SetValidator(new GuidValidator<T, TProperty>());

    public static IRuleBuilderOptions<T, TProperty> IsGuidOrEmpty<T, TProperty>(
        this IRuleBuilder<T, TProperty> ruleBuilder
    ) => ruleBuilder.SetValidator(new GuidOrEmptyValidator<T, TProperty>());
}
