/*
 * Attaches a long description text to any program element. Equality and hashing go only by that
 * text, and an instance with null text equals Default, so IsDefaultAttribute reports true for it.
 */
using System;
using System.Diagnostics.CodeAnalysis;

namespace Util.Attributes
{
    [AttributeUsage(AttributeTargets.All)]
    public class DescriptionLongAttribute : Attribute
    {
        public DescriptionLongAttribute()
        {
        }

        public DescriptionLongAttribute(string descriptionLong) : this()
        {
            this.DescriptionLongValue = descriptionLong;
        }

        /// <summary>
        /// Default carries null text and serves as the reference for IsDefaultAttribute.
        /// </summary>
        public static readonly DescriptionLongAttribute Default = new DescriptionLongAttribute();

        public virtual string DescriptionLong
        {
            get
            {
                return this.DescriptionLongValue;
            }
        }

        protected string DescriptionLongValue
        {
            get
            {
                return this.descriptionLong;
            }
            set
            {
                this.descriptionLong = value;
            }
        }

        public override bool Equals([NotNullWhen(true)] object item)
        {
            // Subclasses also match, and the comparison uses the virtual DescriptionLong, so
            // overrides of it take part.
            return item is DescriptionLongAttribute && ((DescriptionLongAttribute)item).DescriptionLong == this.DescriptionLong;
        }

        public override int GetHashCode()
        {
            // Null text hashes to 0, which matches Equals treating all null-text instances as
            // equal.
            return (this.DescriptionLong == null) ? 0 : this.DescriptionLong.GetHashCode();
        }

        public override bool IsDefaultAttribute()
        {
            return this.Equals(DescriptionLongAttribute.Default);
        }

        private string descriptionLong;
    }
}
