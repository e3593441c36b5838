/*
 * Joins the messages of a validation result into text, one error per line, with no trailing line
 * break. A result with no errors gives an empty builder. AppendTo builds that text and appends it
 * to the caller's builder.
 */
using FluentValidation.Results;
using System.Text;

namespace Meta.Validators.Extensions
{
    public static class ValidationResultExtensions
    {
        public static void AppendTo(this ValidationResult item, StringBuilder stringBuilder)
        {
            stringBuilder.Append(item.ToStringBuilder());
        }

        public static StringBuilder ToStringBuilder(this ValidationResult item)
        {
            var builder = new StringBuilder();
            string separator = null;

            for (var i = 0; i < item.Errors.Count; i++)
            {
                if (i > 0)
                {
                    builder.AppendLine();
                }

                // The separator stays null, and appending null adds nothing.
                builder = builder.Append(separator).Append(item.Errors[i].ErrorMessage);
            }

            return builder;
        }
    }
}
