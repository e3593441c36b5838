using System.Collections.Generic;

namespace Parser.Base.Binding
{
    /// <summary>
    /// Defines rules for mapping metadata across different database systems.
    /// </summary>
    public class MappingRules
    {
        /// <summary>
        /// Gets or sets the source database metadata.
        /// </summary>
        public Meta.Interfaces.IDatabase SourceDatabase { get; set; }

        /// <summary>
        /// Gets or sets the target database metadata.
        /// </summary>
        public Meta.Interfaces.IDatabase TargetDatabase { get; set; }

        /// <summary>
        /// Gets or sets the mapping rule for schema names.
        /// </summary>
        public string SchemaMapping { get; set; }

        /// <summary>
        /// Gets or sets the mapping rule for table names.
        /// </summary>
        public string TableMapping { get; set; }

        /// <summary>
        /// Gets or sets the mapping rule for column names.
        /// </summary>
        public string ColumnMapping { get; set; }

        /// <summary>
        /// Gets or sets the mapping rule for data types.
        /// </summary>
        public string TypeMapping { get; set; }

        /// <summary>
        /// Gets or sets custom column name mappings.
        /// </summary>
        public Dictionary<string, string> ColumnRules { get; set; }

        /// <summary>
        /// Gets or sets custom schema name mappings.
        /// </summary>
        public Dictionary<string, string> SchemaRules { get; set; }

        /// <summary>
        /// Gets or sets custom table name mappings.
        /// </summary>
        public Dictionary<string, string> TableRules { get; set; }
    }
}
