    /*
     * Builds CREATE TABLE scripts for SQL Server tables. When the parent database supports
     * distribution, it adds a WITH clause holding the distribution policy and a clustered index
     * option. GetSql creates column DDL through the columns themselves, then adds the clause from
     * CreateDistribution. That clause combines the policy text from GetDistributionType with the
     * index text from CreateDistributionIndexPart and IndexColumnSql.
     */
    using Meta;
    using Meta.Extensions;
    using Meta.Interfaces;
    using Meta.Model;
    using Util.Extensions;
    using System;
    using System.Collections.Generic;
    using System.Linq;
    using Index = Meta.Model.Index;

namespace MetaAdapter.Dbs.SqlServer
{
    public class SqlTable : Table
    {
        public SqlTable(QualifiedName name, SqlDatabase db) : base(name, db)
        {
        }
    
        public override TableColumn AddColumn(string colName)
        {
            return AddColumn(new SqlColumn(colName, ParentDatabase.Engine));
        }
    
        /// <summary>
        /// True only for major version 9 or later when some text-typed column's name exactly
        /// matches one of the chosen key column names; the match is case sensitive.
        /// </summary>
        public bool AnyKeyColumnSupportsCollation(List<string> chosenPkColumns) => ParentDatabase.MajorVersion >= 9 &&
                                                                                   Columns.Any(c =>
                                                                                       chosenPkColumns.Find(s =>
                                                                                           s == c.Name) != null &&
                                                                                       c.DataType.ColumnType.IsText());
    
        public override string GetSql(IDatabase db, bool transformDefaults)
        {
            string lb = Environment.NewLine;
            string result = $"CREATE TABLE {db.Expanded(Name)} ({lb}";

            // Changes the columns in place before the DDL is built: any column with a user type
            // name is retyped as UserDefinedType, and this persists after the call.
            Columns.Where(a => a.DataType.UserTypeName.HasContent())
                .ForEach(a => a.DataType.ColumnType = ColumnType.UserDefinedType);

            IEnumerable<string> columnList = Columns.Select(a => a.Ddl(db, transformDefaults));
            
            // Column definitions are joined with a comma and a newline, giving one column per
            // line.
            string table = string.Join($", {lb}", columnList);
    
            result += $"{table})";
    
            string distribution = CreateDistribution(lb);
    
            // Either way the statement ends with the engine's delimiter; the WITH clause goes on
            // its own line before it.
            if (!distribution.IsNullOrEmpty())
                result += $"{lb}{distribution}{db.Engine.StatementDelimiter}";
            else
                result += $"{lb}{db.Engine.StatementDelimiter}";
    
            return result;
        }
    
        private string CreateDistribution(string lb)
        {
            // Returns null, meaning no WITH clause, when distribution is unsupported or no usable
            // policy is set.
            if (!ParentDatabase.SupportsDistribution) return null;
    
            string distributionType = GetDistributionType();
    
            if (distributionType.IsNullOrEmpty())
                return null;
    
            string indexPart = CreateDistributionIndexPart(lb);
    
            // Uses CLUSTERED COLUMNSTORE INDEX when the table has no clustered or clustered
            // columnstore index.
            string table = !indexPart.IsNullOrEmpty() ? indexPart : "CLUSTERED COLUMNSTORE INDEX";
            
            return $"WITH ({lb}{distributionType},{lb}{table}{lb})";
        }
    
        private string GetDistributionType()
        {
            // Policy matching ignores case. HASH without any hash columns falls to null, so the
            // table gets no WITH clause at all. For example, policy "hash" with columns a and b
            // gives DISTRIBUTION = HASH ([a], [b]), with names expanded by the database.
            return DistributionPolicy?.ToUpperInvariant() switch
            {
                "HASH" when HashDistributionColumns is { Length: > 0 } => $"DISTRIBUTION = HASH ({string.Join(", ", HashDistributionColumns.Select(ParentDatabase.Expanded))})",
                "ROUNDROBIN" => "DISTRIBUTION = ROUND_ROBIN",
                "REPLICATE" => "DISTRIBUTION = REPLICATE",
                _ => null
            };
        }
    
        private string CreateDistributionIndexPart(string lb)
        {
            // Only the first clustered or clustered columnstore index is used; any others are
            // ignored.
            Index index = Indexes.FirstOrDefault(a => a.SubType is IndexSubType.Clustered or IndexSubType.ClusteredColumnStore);
            if (index == null)
                return null;
    
            if (index.SubType == IndexSubType.ClusteredColumnStore)
                return $"CLUSTERED COLUMNSTORE INDEX ORDER ({string.Join(", ", index.Columns.Select(c => ParentDatabase.Expanded(c.Name)))})";
    
            // For example, columns a descending and b ascending give CLUSTERED INDEX, then a
            // parenthesised block with the lines "[a] DESC," and "[b] ASC".
            string columns = string.Join($",{lb}", index.Columns.Select(IndexColumnSql));
            return $"CLUSTERED INDEX{lb}({lb}{columns}{lb})";
        }
    
        private string IndexColumnSql(IndexColumn column)
        {
            string colName = ParentDatabase.Expanded(column.Name);
            // Any direction other than Descending is written as ASC.
            string direction = column.SortDirection == Index.IndexDirection.Descending ? "DESC" : "ASC";
            return $"   {colName} {direction}";
        }
    }
    
    }
