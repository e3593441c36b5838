using Xunit;
using Xunit.Abstractions;
namespace Parser.Tests;
public class ScratchH002s(ITestOutputHelper o)
{
    [Fact]
    public void Probe()
    {
        foreach (var sql in System.IO.File.ReadAllLines("/tmp/h002s/w/probe.sql"))
        {
            var r = Parser.TSQL.Synapse.Api.ParseScript(sql, out var lex, out var unit);
            o.WriteLine((r.Failed ? "FAIL " : "ok   ") + sql + " => " + string.Join(",", System.Linq.Enumerable.Select(unit.Statements, s => s.GetType().Name)) + (r.Failed ? " | " + r.ErrorMessage.Replace("\n"," ") : ""));
        }
    }
}
