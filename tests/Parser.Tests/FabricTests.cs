using System;
using System.IO;
using System.Linq;
using Parser.Base;
using Parser.TSQL.Base;
using Xunit;

namespace Parser.Tests;

public class FabricTests
{
    [Fact]
    public void Probe()
    {
        var sql = File.ReadAllText("/tmp/h002f3/probe.sql");
        var r = Parser.TSQL.FabricWarehouse.Api.ParseScript(sql, out _, out var unit);
        var sb = new System.Text.StringBuilder();
        sb.AppendLine("failed=" + r.Failed + " " + r.ErrorMessage + " errs=" + unit!.SyntaxErrors.Count + " stmts=" + unit.Statements.Count);
        foreach (var s in unit!.Statements)
        {
            sb.AppendLine("STMT " + s.GetType().Name);
            foreach (var n in s.GetAllChildrenRecursivelyOfType<AstNode>())
                sb.AppendLine("  " + n.GetType().Name + (n is SimpleName sn ? " " + sn.Name : ""));
        }
        foreach (var ddl in File.ReadAllLines("/tmp/h002f3/part.sql"))
        {
            try {
            var d = Parser.TSQL.FabricWarehouse.Analyzer.Partitions.AnalyzePartitions(ddl);
            sb.AppendLine("PART " + d.GetType().Name + " def=" + d.Definition);
            sb.AppendLine("VALID '" + Parser.TSQL.FabricWarehouse.Analyzer.Partitions.ValidateTableOptions(ddl) + "'");
            } catch (Exception e) { sb.AppendLine("EXC " + e.GetType().Name + " " + e.Message); }
        }
        var tr = Parser.TSQL.FabricWarehouse.Analyzer.Partitions.GetPartitionTextRange("WITH (PARTITION (id RANGE RIGHT FOR VALUES (1, 2)))");
        sb.AppendLine("RANGE " + tr.ToString());
        foreach (var bad in new[] { "SELECT", "CREATE TABLE t (", "SELECT a FROM" })
        {
            try { Parser.TSQL.FabricWarehouse.Api.ParseScript(bad); sb.AppendLine("BAD ok?? " + bad); }
            catch (Exception e) { sb.AppendLine("BAD " + e.GetType().Name + " " + e.Message); }
        }
        File.WriteAllText("/tmp/h002f3/probe.out", sb.ToString());
    }
}
