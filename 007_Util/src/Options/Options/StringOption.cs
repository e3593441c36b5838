using Util.Options.Model;

namespace Util.Options.Options;


/// <summary>String Option.</summary>
public class StringOption(string name, string caption, string defaultValue = null, string description = null) : OptionValue<string>(name, caption, defaultValue, description)
{
  //#methodgroup overrides

  //#method ToValueString
  /// <summary>Converts the given item to a storable string value.</summary>
  /// <param name="item">The item to convert.</param>
  protected override string ToValueString(string item) => item;
  //#method end

  //#method FromValueString
  /// <summary>Converts a string value back to a value of type string.</summary>
  /// <param name="item">The string representation to convert.</param>
  protected override string FromValueString(string item) => item;
  //#method end

  //#methodgroupend

}
