/*
 * Holds one column of a table relation: its name, its ColumnDataType, its precision and a list of
 * boxed values that may include nulls.
 */
using Meta.Model;
using System.Collections.Generic;

namespace Meta.Seeder
{
    /// <summary>
    /// Represents a single column within a <see cref="SeederTableRelation"/>.
    /// <para>Contains the column name, its data type, precision, and a list
    /// of values.</para>
    /// </summary>
    public class SeederTableRelationColumn
    {
        private string name;
        private ColumnDataType dataType;
        private int precision;
        /// <summary>
        /// Entries are object?, so nulls and values of any type can be stored side by side.
        /// </summary>
        private List<object?> values;
        /// <summary>
        /// Precision is copied from dataType.Precision once, here; assigning DataType later leaves
        /// Precision unchanged until Precision itself is set.
        /// </summary>
        public SeederTableRelationColumn(string name, ColumnDataType dataType)
        {
            this.name = name;
            this.dataType = dataType;
            this.precision = dataType.Precision;
            // Starts with an empty list, so Values is not null after construction unless a caller
            // assigns null.
            this.values = [];
        }
        /// <summary>
        /// Gets or sets the column name.
        /// </summary>
        public string Name
        {
            get => name;
            set => name = value;
        }

        /// <summary>
        /// Gets or sets the <see cref="ColumnDataType"/> for this column.
        /// </summary>
        public ColumnDataType DataType
        {
            get => dataType;
            set => dataType = value;
        }

        /// <summary>
        /// Gets or sets the numeric precision (e.g. number of digits).
        /// </summary>
        public int Precision
        {
            get => precision;
            set => precision = value;
        }

        /// <summary>
        /// Gets or sets the list of values for this column.
        /// </summary>
        public List<object?> Values
        {
            get => values;
            set => values = value;
        }
    }
}
