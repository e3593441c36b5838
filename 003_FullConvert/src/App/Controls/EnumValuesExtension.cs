/*
 * A XAML markup extension that turns an enum type into an array of EnumItem pairs, each holding
 * one value and its Description() text, for use as a list source. Nullable enum types are accepted
 * and unwrapped to the underlying enum, both when the type is checked in the constructor and when
 * its values are listed.
 */
using System.Windows.Markup;

using Util.Extensions;

namespace App.Controls;

public sealed class EnumValuesExtension : MarkupExtension
{
  private Type? _enumType;

  public EnumValuesExtension(Type enumType) =>
    SetEnumType(enumType ?? throw new ArgumentNullException(StringResources.GetString(-1029282207)));

  public Type? GetEnumType() => _enumType;

  private void SetEnumType(Type enumType)
  {
    if (_enumType == enumType)
    {
      return;
    }

    // Non-enum types are rejected at construction, which is why ProvideValue can treat _enumType
    // as set.
    if (!(Nullable.GetUnderlyingType(enumType) ?? enumType).IsEnum)
    {
      throw new ArgumentException(StringResources.GetString(-1029282150));
    }

    _enumType = enumType;
  }

  public override object ProvideValue(IServiceProvider serviceProvider)
  {
    var enumType = GetEnumType()!;
    var values = Enum.GetValues(Nullable.GetUnderlyingType(enumType) ?? enumType);
    var items = new List<EnumItem>();
    foreach (Enum value in values)
    {
      var item = new EnumItem { Value = value, Description = value.Description() };
      items.Add(item);
    }

    return items.ToArray();
  }

  public sealed class EnumItem
  {
    public string? Description { get; set; }

    public object? Value { get; set; }

    /// <summary>
    /// Lists and combo boxes show the description text.
    /// </summary>
    public override string? ToString() => Description;
  }
}
