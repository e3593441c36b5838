/*
 * Holds read-only metadata for one built-in function: name, category, description, syntax, a
 * determinism value kept as text, and a completed flag. The constructor fixes every value.
 */
namespace Parser.TSQL.Sybase.Intelli
{
  public class FunctionInfo
  {
    private readonly string name;
    private readonly string category;
    private readonly string description;
    private readonly string syntax;
    /// <summary>
    /// The constructor always overwrites this initializer, so Deterministic returns whatever
    /// argument was passed in, even null.
    /// </summary>
    private readonly string deterministic = StringResolver.GetString(-322509922);
    private readonly bool completed;

    public FunctionInfo(string name, string category, string description, string syntax, string deterministic, bool completed)
    {
      this.name = name;
      this.category = category;
      this.description = description;
      this.syntax = syntax;
      this.deterministic = deterministic;
      this.completed = completed;
    }

    public string Name => this.name;

    public string Syntax => this.syntax;

    public string Category => this.category;

    public string Description => this.description;

    public bool Completed => this.completed;

    public string Deterministic => this.deterministic;
  }
}
