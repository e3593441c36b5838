/*
 * The message texts the connection validators report with, in FluentValidation's
 * placeholder form.
 */
namespace Meta.Validators;

public static class Localization
{
    public const string GuidNotEmpty = "'{PropertyName}' must not be empty.";
}
