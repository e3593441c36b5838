/*
 * Builds a DataTypeMapper from the transformation options and loads rules only when the options
 * carry non-empty mapping text; otherwise the mapper holds no rules and MapType returns null for
 * every type.
 */
using Parser.Base.Models;
using Parser.TSQL.Base;

namespace Parser.TSQL.Base.Models
{
    /// <summary>
    /// Extension methods for TransformationOptions
    /// </summary>
    public static class TransformationOptionsExtensions
    {
        /// <summary>
        /// Create a TypeMapper from transformation options
        /// </summary>
        /// <param name="options">transformation options</param>
        /// <returns>datatype mapper</returns>
        public static DataTypeMapper GetTypeMapper(this TransformationOptions options)
        {
            var dataTypeMapping = new DataTypeMapper();
            if (!string.IsNullOrEmpty(options.MappingRules?.TypeMapping))
            {
                dataTypeMapping.Parse(options.MappingRules.TypeMapping);
            }

            return dataTypeMapping;
        }
    }
}
