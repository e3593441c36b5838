/*
 * Registers English message templates under FluentValidation's default language, so a validator
 * that looks up one of these keys gets the text shown here with its braces filled in. The
 * templates cover general rule messages, column length and key limits, and GUIDs. All of them are
 * registered in the constructor and held for the manager's lifetime.
 */
using FluentValidation;
using FluentValidation.Resources;

namespace Meta.Validators.Defaults
{
    public class DefaultLanguageManager : LanguageManager
    {
        // FluentValidation's own default culture, which the translations are registered under.
        private const string DefaultLanguage = "en";

        /// <summary>
        /// Each AddTranslation stores one key-to-template pair for DefaultLanguage only. A later
        /// call with the same key and culture replaces the earlier text, and this constructor gives
        /// other cultures no entry.
        /// </summary>
        public DefaultLanguageManager()
        {
            // The square brackets are literal text. Only {AnyValues} is replaced, with whatever
            // text the raising validator registers for it.
            this.AddTranslation(
                DefaultLanguage,
                "AnyError",
                "'{PropertyName}' must be one of [{AnyValues}].");
            // With {ComparisonValue} set to 18, the text ends with greater than or equal to "18",
            // because the escaped quotes are printed around the number.
            this.AddTranslation(
                DefaultLanguage,
                "GreaterThanOrEqualError",
                "'{PropertyName}' must be greater than or equal to \"{ComparisonValue}\".");
            this.AddTranslation(
                DefaultLanguage,
                "GreaterThanError",
                "'{PropertyName}' must be greater than \"{ComparisonValue}\".");
            this.AddTranslation(
                DefaultLanguage,
                "LessThanOrEqualError",
                "'{PropertyName}' must be less than or equal to \"{ComparisonValue}\".");
            this.AddTranslation(
                DefaultLanguage,
                "LessThanError",
                "'{PropertyName}' must be less than \"{ComparisonValue}\".");
            // With a limit of 5 and seven characters entered, the text reads 'must be 5 characters
            // or fewer. You entered 7 characters.'; {TotalLength} is the actual length of the
            // value.
            this.AddTranslation(DefaultLanguage, "MaximumLengthError", "The length of '{PropertyName}' must be {MaxLength} characters or fewer. You entered {TotalLength} characters.");
            this.AddTranslation(
                DefaultLanguage,
                "MinimumLengthError",
                "The length of '{PropertyName}' must be at least {MinLength} characters.");
            this.AddTranslation(
                DefaultLanguage,
                "EmailError",
                "'{PropertyName}' is not a valid email address.");
            this.AddTranslation(
                DefaultLanguage,
                "PascalCaseError",
                "'{PropertyName}' is not a valid PascalCase.");
            // These four Comparison keys name another property through {ComparisonPropertyName}
            // instead of printing a fixed value, so the raising rule must register that argument.
            this.AddTranslation(
                DefaultLanguage,
                "GreaterThanOrEqualComparisonError",
                "'{PropertyName}' must be greater than or equal to '{ComparisonPropertyName}'.");
            this.AddTranslation(
                DefaultLanguage,
                "GreaterThanComparisonError",
                "'{PropertyName}' must be greater than '{ComparisonPropertyName}'.");
            this.AddTranslation(
                DefaultLanguage,
                "LessThanOrEqualComparisonError",
                "'{PropertyName}' must be less than or equal to '{ComparisonPropertyName}'.");
            this.AddTranslation(
                DefaultLanguage,
                "LessThanComparisonError",
                "'{PropertyName}' must be less than '{ComparisonPropertyName}'.");
            // With bounds 2 and 4 and six characters entered, the text reads 'must be between 2
            // and 4 characters. You entered 6 characters.'
            this.AddTranslation(
                DefaultLanguage,
                "LengthError",
                "'{PropertyName}' must be between {MinLength} and {MaxLength} characters. You entered {TotalLength} characters.");
            // NotEmptyError and NotNullError have different keys, but both tell the user the value
            // is empty. EmptyError and NullError further down say the reverse.
            this.AddTranslation(
                DefaultLanguage,
                "NotEmptyError",
                "'{PropertyName}' should not be empty.");
            this.AddTranslation(
                DefaultLanguage,
                "NotEqualError",
                "'{PropertyName}' should not be equal to '{ComparisonValue}'.");
            this.AddTranslation(
                DefaultLanguage,
                "NotNullError",
                "'{PropertyName}' must not be empty.");
            // The synchronous and async predicate keys share one generic text, in which only
            // {PropertyName} is filled.
            this.AddTranslation(
                DefaultLanguage,
                "PredicateError",
                "'{PropertyName}' is not valid.");
            this.AddTranslation(
                DefaultLanguage,
                "AsyncPredicateError",
                "'{PropertyName}' is not valid.");
            this.AddTranslation(
                DefaultLanguage,
                "RegularExpressionError",
                "'{PropertyName}' is not in the correct format.");
            this.AddTranslation(
                DefaultLanguage,
                "EqualError",
                "'{PropertyName}' must be equal to '{ComparisonValue}'.");
            // The single required length is printed through {MaxLength}, so the raising rule must
            // register the exact length under that name.
            this.AddTranslation(
                DefaultLanguage,
                "ExactLengthError",
                "'{PropertyName}' must be {MaxLength} characters in length. You entered {TotalLength} characters.");
            // With bounds 1 and 10 and 12 entered, the text reads 'must be between 1 and 10. You
            // entered 12.' The exclusive template below differs only by the '(exclusive)' marker.
            this.AddTranslation(
                DefaultLanguage,
                "InclusiveBetweenError",
                "'{PropertyName}' must be between {From} and {To}. You entered {PropertyValue}.");
            this.AddTranslation(
                DefaultLanguage,
                "ExclusiveBetweenError",
                "'{PropertyName}' must be between {From} and {To} (exclusive). You entered {PropertyValue}.");
            this.AddTranslation(
                DefaultLanguage,
                "CreditCardError",
                "'{PropertyName}' is not a valid credit card number.");
            // Four values are printed in order: the actual digit count, the allowed precision, the
            // actual scale and the allowed scale.
            this.AddTranslation(
                DefaultLanguage,
                "ScalePrecisionError",
                "The value has '{Digits}' digits in total, only '{ExpectedPrecision}' allowed, and the number of decimals is '{ActualScale}', only '{ExpectedScale}' allowed.");
            this.AddTranslation(
                DefaultLanguage,
                "EmptyError",
                "'{PropertyName}' should be empty.");
            this.AddTranslation(
                DefaultLanguage,
                "NullError",
                "'{PropertyName}' must be empty.");
            this.AddTranslation(
                DefaultLanguage,
                "EnumError",
                "'{PropertyName}' has a range of values which does not include '{PropertyValue}'.");
            // The remaining templates describe table and column rules such as sub elements,
            // primary keys, indexes and character types. Each rule that raises one must register
            // every placeholder named in its text.
            this.AddTranslation(
                DefaultLanguage,
                "RequiredSubElementIsNotInitializedError",
                "'{PropertyName}' is required except the first sub element.");
            this.AddTranslation(
                DefaultLanguage,
                "TeradataPrimaryIndexError",
                "'{PropertyName}' is required in the Teradata databases.");
            this.AddTranslation(
                DefaultLanguage,
                "MaximumLengthToSplitNewRowError",
                "The length of '{PropertyName}' must be at most {MaxLength} when 'SplitPointNewRows' used.");
            // FluentValidation does not supply {IdentityMaxLength} itself. If the raising rule
            // does not add it, the message formatter leaves the braces in the text unchanged.
            this.AddTranslation(
                DefaultLanguage,
                "MaximumLengthForPrimaryKeyOrIdentityError",
                "The length of '{PropertyName}' must be at most {IdentityMaxLength} when the column is a primary key or an identity.");
            this.AddTranslation(
                DefaultLanguage,
                "MaximumPrimaryKeyLengthError",
                "Max length of primary key column '{PropertyName}' must be maximum {MaxLength}.");
            this.AddTranslation(
                DefaultLanguage,
                "MaximumIndexPrimaryKeyLengthError",
                "Max of length index/primary key column '{PropertyName}' must be maximum {MaxLength}.");
            this.AddTranslation(
                DefaultLanguage,
                "MaximumIndexPrimaryKeyRowLengthError",
                "Total length of primary/foreign key columns {PropertyName} must be maximum {MaxLength}.");
            // The character-type keys share one template, and {PropertyValue} prints the type
            // named after 'when type'. For example, with 8000 and varchar the text ends 'must be
            // maximum 8000 when type varchar.'
            this.AddTranslation(
                DefaultLanguage,
                "MaximumLengthForVarCharError",
                "The length of '{PropertyName}' must be maximum {MaxLength} when type {PropertyValue}.");
            this.AddTranslation(
                DefaultLanguage,
                "MaximumLengthForCharError",
                "The length of '{PropertyName}' must be maximum {MaxLength} when type {PropertyValue}.");
            this.AddTranslation(
                DefaultLanguage,
                "MaximumLengthForVarBinaryError",
                "Size of '{PropertyName}' must be maximum {MaxLength} when type {PropertyValue}.");
            this.AddTranslation(
                DefaultLanguage,
                "MaximumLengthForNVarCharError",
                "The length of '{PropertyName}' must be maximum {MaxLength} when type {PropertyValue}.");
            this.AddTranslation(
                DefaultLanguage,
                "MaximumLengthForNCharError",
                "The length of '{PropertyName}' must be maximum {MaxLength} when type {PropertyValue}.");
            // The Time and DateTime keys use {MaxLength} for a precision limit rather than a
            // character count.
            this.AddTranslation(
                DefaultLanguage,
                "MaximumLengthForTimeError",
                "The Precision of '{PropertyName}' must be maximum {MaxLength} when type {PropertyValue}.");
            this.AddTranslation(
                DefaultLanguage,
                "MaximumLengthForDateTimeError",
                "The Precision of '{PropertyName}' must be maximum {MaxLength} when type {PropertyValue}.");
            // This key equals the Name returned by GuidValidator, which passes that Name to
            // Localized as its fallback key. If either side is renamed, the keys no longer match
            // and this default text is not found.
            this.AddTranslation(
                DefaultLanguage,
                "GuidValidator",
                "'{PropertyName}' is not a valid GUID.");
        }
    }
}
