using System;
using System.Linq;
using Parser.Base;
using Xunit;

namespace Parser.Tests;

/// <summary>
/// T-SQL to and from Omni through AstConverter, on Omni trees that the Teradata front end builds
/// (the T-SQL parsers are not built yet).
/// </summary>
public class TranslationTests
{
    private static string Dump(AstNode node) => string.Join(" ", node.GetAllChildrenRecursivelyOfType<AstNode>().Select(n => n switch
    {
        Parser.Omni.Ast.Identifier i => "id:" + i.Name,
        Parser.Omni.Ast.ConstantExpression c => "lit:" + c.ValueText,
        _ => n.GetType().Name,
    }));

    [Fact]
    public void A_select_with_a_join_and_an_insert_go_to_TSql_and_back_to_the_same_Omni_tree()
    {
        const string sql = "SELECT a.id, b.name FROM db1.t1 a INNER JOIN db1.t2 b ON a.id = b.id WHERE a.id > 1;\n"
                         + "INSERT INTO db1.t1 (id, name) VALUES (1, 'x');";
        var unit = Parser.Teradata.Api.ParseScript(sql);
        var converter = new AstConverter();

        var omni = unit.Statements.Cast<Parser.Teradata.Ast.Statement>().Select(s => s.AsOmniStatement()).ToArray();
        var tsql = omni.Select(converter.ConvertStatement).ToArray();
        var back = tsql.Select(t => converter.ConvertStatement2(Assert.Single(t))).ToArray();

        Assert.Equal(new[] { typeof(SelectStatement), typeof(InsertStatement) }, tsql.Select(t => t[0].GetType()).ToArray());
        Assert.Equal(new[] { typeof(Parser.Omni.Ast.Select), typeof(Parser.Omni.Ast.Insert) }, back.Select(b => b!.GetType()).ToArray());
        Assert.Contains("QualifiedJoin", Dump(back[0]!));
        Assert.Equal(omni.Select(o => Dump(o!)), back.Select(b => Dump(b!)));
    }

    [Fact]
    public void The_base_converter_refuses_a_create_table_which_only_the_dialect_converters_translate()
    {
        var unit = Parser.Teradata.Api.ParseScript("CREATE TABLE db1.t1 (id INTEGER NOT NULL, name VARCHAR(20));");
        var omni = ((Parser.Teradata.Ast.Statement)Assert.Single(unit.Statements)).AsOmniStatement();

        Assert.Throws<TranspilationNotImplementedException>(() => new AstConverter().ConvertStatement(omni));
    }
}
