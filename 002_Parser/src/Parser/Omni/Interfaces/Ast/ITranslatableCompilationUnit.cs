/*
 * Sets the contract for a whole parsed unit. It reports the text ranges where syntax could not be
 * determined, and it converts itself into a common CompilationUnit. The error list is exposed as
 * read-only, so callers can inspect it but cannot change it through this interface.
 */
using System.Collections.Generic;
using Parser.Base;
using Parser.Base.Interfaces.Ast;
using Parser.Omni.Ast;

namespace Parser.Omni.Interfaces.Ast;

public interface ITranslatableCompilationUnit
{
    /// <summary>
    /// Syntax errors that indicate syntax could not be determined 
    /// for section of code.
    /// </summary>
    IReadOnlyCollection<TextRange> SyntaxErrors { get; }
    
    /// <summary>
    /// Translates an <see cref="ITranslatableCompilationUnit"/> to a Omni <see cref="CompilationUnit"/> instance.
    /// </summary>
    CompilationUnit AsOmniCompilationUnit();
}
