/*
 * Integer setting whose stored text is produced by ToNullableString and parsed back by
 * ToIntegerSafe, with optional Min and Max bounds kept beside the value. The bounds start from the
 * constructor arguments and, like the value in the base class, announce changes through
 * OnPropertyChanged.
 */
using Util.Extensions;
using Util.Options.Model;

namespace Util.Options.Options;


/// <summary>Integer Option.</summary>
public class IntOption(string name, string caption, int defaultValue = 0, int? min = null, int? max = null, string description = null, BadgeType? badgeType = default) : OptionValue<int>(name, caption, defaultValue, description, badgeType)
{
  private int? minValue = min;

  private int? maxValue = max;

  //#methodgroup overrides

  //#method ToValueString
  /// <summary>Converts the given item to a storable string value.</summary>
  /// <param name="item">The item to convert.</param>
  protected override string ToValueString(int item) => item.ToNullableString();
  //#method end

  //#method FromValueString
  /// <summary>Converts a string value back to a value of type int.</summary>
  /// <param name="item">The string representation to convert.</param>
  protected override int FromValueString(string item) => item.ToIntegerSafe();
  //#method end

  //#methodgroupend

  public int? Min
  {
    get
    {
      return this.minValue;
    }
    set
    {
      // Comparing first means assigning the same bound, including null to null, raises no change
      // notification; only a real change, such as null to 10, notifies listeners.
      if (EqualityComparer<int?>.Default.Equals(this.minValue, value))
        return;
      this.minValue = value;
      this.OnPropertyChanged(nameof (Min));
    }
  }

  public int? Max
  {
    get
    {
      return this.maxValue;
    }
    set
    {
      if (EqualityComparer<int?>.Default.Equals(this.maxValue, value))
        return;
      this.maxValue = value;
      this.OnPropertyChanged(nameof (Max));
    }
  }
}
