/*
 * Base for Teradata statements; it converts each one to an Omni statement and, when a source is
 * given, falls back to a native wrapper for unsupported types.
 */
using Parser.Base;
using Parser.Omni.Ast;
using Parser.Base.Binding;

namespace Parser.Teradata.Ast;

/// <summary>
///     Base class for all SQL statements.
/// </summary>
public abstract class Statement(TextRange textRange) : AstNode(textRange), Base.Interfaces.Ast.IStatement
{
    public Omni.Ast.Statement AsOmniStatement()
    {
        return AsOmniStatement(null);
    }

    public Omni.Ast.Statement? AsOmniStatement(string? source)
    {
        try
        {
            // A non-null source only enables the fallback below and is not read anywhere else, so
            // with null the NotImplementedException reaches the caller.
            return ConvertToOmniStatement();
        }
        catch (NotImplementedException a) when (source is not null)
        {
            return ConvertToNativeOmniStatement();
        }
    }

    private NativeStatement ConvertToNativeOmniStatement()
    {
        // The fallback keeps the statement's text range and its type name, and re-prints the
        // statement as its source text.
        return new NativeStatement(TextRange)
        {
            SourceDialect = "Teradata",
            SourceNode = GetType().Name,
            SourceText = new StringOutput().Script(this)
        };
    }


    public Parser.Base.Binding.Scope Scope { get; set; }
    private Omni.Ast.Statement ConvertToOmniStatement()
    {
        try
        {
            // Only the listed statement types have a conversion, and every other type throws
            // NotImplementedException, which AsOmniStatement may catch.
            return this switch
            {
                CreateTableStatement5 a => a.BuildCreateTable(),
                CreateViewStatement4 a => a.ToCreateView(),
                SubquerySelectStatement a => a.ToOmniSelect(),
                TeradataInsertStatement a => a.ToOmniInsert(),
                TeradataUpdateStatement a => a.ToOmniUpdate(),
                DeleteStatement3 a => a.ToOmniDelete(),
                DropStatementNode a => a.ToOmniStatement(),
                _ => throw new NotImplementedException($"Unable to convert {GetType().Name} to Omni Statement")
            };
        }
        catch (Exception z) when (z is not NotImplementedException)
        {
            // Any other failure is wrapped with the statement type name and keeps the original
            // exception as its inner exception, so it is never caught by the native fallback.
            throw new Exception($"Unable to convert {GetType().Name} : {z.Message}", z);
        }
    }
}
