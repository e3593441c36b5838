/*
 * Describes one test parameter: its target name, direction (Input unless changed), column type
 * with precision and scale, an operator type, and referenced columns, table and allowed values.
 */
using System.Data;
using Meta;

namespace Parser.Base
{
    public class TestParameter
    {
        public string Name { get; init; }
        public string? TargetName { get; set; }
        public ParameterDirection? Direction { get; set; } = ParameterDirection.Input;
        public ColumnType? Type { get; set; }
        public int? Precision { get; set; }
        public int? Scale { get; set; }
        public ParameterOperatorType? OperatorType { get; set; }
        public FullyQualifiedName? StartColumn { get; set; }
        public FullyQualifiedName? EndColumn { get; set; }
        public FullyQualifiedName? RefColumnName { get; set; }
        public FullyQualifiedName? RefTableName { get; set; }
        public IReadOnlyList<string> AllowedValues { get; set; }

        /// <summary>
        /// IsRange holds only for Between and IsComparison only for LessThanEqual or
        /// GreaterThanEqual; a null OperatorType makes both false.
        /// </summary>
        public bool IsRange => OperatorType == ParameterOperatorType.Between;

        public bool IsComparison => OperatorType is ParameterOperatorType.LessThanEqual
            or ParameterOperatorType.GreaterThanEqual;
    }
}
