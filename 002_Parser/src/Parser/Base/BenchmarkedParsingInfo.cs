namespace Parser.Base;

/// <summary>Benchmarking data collected while building a <see cref="BaseCompilationUnit" />.</summary>
public record BenchmarkedParsingInfo
{
    /// <summary>The built compilation unit.</summary>
    public required BaseCompilationUnit CompilationUnit {get; init;}

    /// <summary>Seconds spent lexing.</summary>
    public required double LexerSeconds {get; init;}

    /// <summary>Seconds spent parsing.</summary>
    public required double SemanticSeconds {get; init;}

    /// <summary>Seconds spent in binding analysis.</summary>
    public double BindingSeconds {get; init;}

    /// <summary>Total lines of code.</summary>
    public int TotalLinesOfCode {get; init;}

    /// <summary>Non-empty lines of code.</summary>
    public int NonEmptyLinesOfCode {get; init;}

    /// <summary>Combined lexer, parser and binding seconds.</summary>
    public double TotalSeconds => LexerSeconds + SemanticSeconds + BindingSeconds;

    /// <summary>Total LOC divided by total seconds.</summary>
    public double LocPerSecond => TotalLinesOfCode / TotalSeconds;

    /// <summary>Non-empty LOC divided by total seconds.</summary>
    public double NonEmptyLocPerSecond => NonEmptyLinesOfCode / TotalSeconds;
}
