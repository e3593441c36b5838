/*
 * Adds only its own node name to everything it inherits from BaseProcedure.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

/// <summary>
/// <c>CREATE PROCEDURE</c> statement.
/// </summary>
/// <remarks><a href="https://docs.oracle.com/database/121/LNPLS/create_procedure.htm#LNPLS01313">See Oracle Documentation</a></remarks>
public class CreateProcedure(TextRange textRange) : BaseProcedure(textRange)
{
    public override string NodeName => nameof(CreateProcedure);
}
