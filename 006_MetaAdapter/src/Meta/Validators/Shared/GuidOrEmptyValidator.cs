/*
 * Accepts a property value that is blank or parses as a GUID. The value is turned into text with
 * ToString, and a result that the IsNullOrWhiteSpace extension judges blank passes without
 * parsing.
 */
using FluentValidation;
using FluentValidation.Validators;
using Meta.Validators.Defaults;
using Util.Extensions;
using System;

namespace Meta.Validators.Shared
{
    public class GuidOrEmptyValidator<T, TProperty> : PropertyValidator<T, TProperty>
    {
        public GuidOrEmptyValidator() { }

        public override string Name => nameof(GuidOrEmptyValidator<T, TProperty>);

        public override bool IsValid(ValidationContext<T> context, TProperty value)
        {
            string strVal = value?.ToString();
            // For example, whitespace-only text passes, 32 hex digits without hyphens pass, and
            // 'abc' fails.
            return strVal.IsNullOrWhiteSpace() || Guid.TryParse(strVal, out Guid _);
        }

        protected override string GetDefaultMessageTemplate(string errorCode) => Localized(errorCode, Name);
    }
}
