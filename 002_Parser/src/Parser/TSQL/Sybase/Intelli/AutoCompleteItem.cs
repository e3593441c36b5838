/*
 * Holds one auto-completion entry: a type tag, a caption to show and a value to insert. The
 * two-argument constructor passes the same text as both caption and value, so both properties
 * return it.
 */
namespace Parser.TSQL.Sybase.Intelli
{
  public class AutoCompleteItem
  {
    public AutoCompleteItem(string caption, string value, AutoCompleteItemType itemType)
    {
      this.caption = caption;
      this.value = value;
      this.Type = itemType;
    }

    public AutoCompleteItem(string value, AutoCompleteItemType type)
      : this(value, value, type)
    { }

    public AutoCompleteItemType Type;
    private readonly string value;
    private readonly string caption;
    public string Value => this.value;
    public string Caption => this.caption;

    public override string ToString()
    {
      return $"{Type}{StringResolver.GetString(-322508315)}{Caption}{StringResolver.GetString(-322576118)}{Value}";
    }
  }
}
