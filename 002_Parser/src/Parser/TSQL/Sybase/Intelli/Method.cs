/*
 * Base record for function and procedure metadata, with five settable text fields. The subclasses
 * only mark which kind an entry is.
 */
namespace Parser.TSQL.Sybase.Intelli
{
  public class Method
  {
    private string name;
    private string syntax;
    private string category;
    private string description;
    private string deterministic;

    public Method()
    {
      this.name = string.Empty;
      this.syntax = string.Empty;
      this.category = string.Empty;
      this.description = string.Empty;
      // Unlike the other fields, Deterministic starts with a resolved default instead of an empty
      // string. An entry whose Deterministic is never set still carries that default.
      this.deterministic = StringResolver.GetString(-322576349);
    }

    public static readonly string blowKey = StringResolver.GetString(-322576297);

    public string Name { get => this.name; set => this.name = value; }

    public string Syntax { get => this.syntax; set => this.syntax = value; }

    public string Category { get => this.category; set => this.category = value; }

    public string Description { get => this.description; set => this.description = value; }

    public string Deterministic { get => this.deterministic; set => this.deterministic = value; }
  }
}
