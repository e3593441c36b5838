/*
 * Requires a property value whose ToString text parses as a GUID. A null value fails, because
 * Guid.TryParse returns false for null. The default message comes from the GuidValidator key.
 */
using FluentValidation;
using FluentValidation.Validators;
using Meta.Validators.Defaults;
using System;

namespace Meta.Validators.Shared
{
    public class GuidValidator<T, TProperty> : PropertyValidator<T, TProperty>
    {
        public GuidValidator() { }

        public override string Name => nameof(GuidValidator<T, TProperty>);

        public override bool IsValid(ValidationContext<T> context, TProperty value)
        {
            return Guid.TryParse(value?.ToString(), out Guid _);
        }

        protected override string GetDefaultMessageTemplate(string errorCode) => Localized(errorCode, Name);
    }
}
