/*
 * String setting stored as-is, with a list of choices in Items that notifies listeners when
 * replaced.
 */
using Util.Options.Model;

namespace Util.Options.Options;


/// <summary>String selection Option.</summary>
public class StringSelectOption : OptionValue<string>
{
  private string[] items;

  /// <summary>A selection among the given items.</summary>
  public StringSelectOption(string name, string caption, string[] items, string defaultValue = null, string description = null, BadgeType? badgeType = null)
    : base(name, caption, defaultValue, description, badgeType)
    => this.items = items ?? [];

  protected override string ToValueString(string item) => item;

  protected override string FromValueString(string item) => item;

  public string[] Items
  {
    get
    {
      return this.items;
    }
    private set
    {
      // object.Equals on arrays compares references, so assigning a new array with identical
      // contents still raises the notification.
      if (object.Equals((object) this.items, (object) value))
        return;
      this.items = value;
      this.OnPropertyChanged(nameof (Items));
    }
  }
}
