/*
 * Enum option written as enum member strings through ToEnumMember and read back with ToEnum, which
 * is given default(T).
 */
namespace Util.Options.Options;

public class EnumOption<T> : OptionValue<T>
		where T : Enum {
	private T _value;

	/// <summary>An option over all members of T.</summary>
	public EnumOption(string name,
		string caption,
		T defaultValue,
		string? description = null,
		BadgeType? badgeType = null) : base(name,
		caption,
		defaultValue,
		description,
		badgeType) {
		_value = defaultValue;
		_items = Enum.GetValues(typeof(T)).Cast<T>().ToArray();
	}

	/// <summary>An option over all members of T, also read under its former names.</summary>
	public EnumOption(string name,
		string caption,
		T defaultValue,
		string? description,
		string[] oldNames) : base(name,
		caption,
		defaultValue,
		description,
		null,
		oldNames) {
		_value = defaultValue;
		_items = Enum.GetValues(typeof(T)).Cast<T>().ToArray();
	}

	protected override string ToValueString(T item) => (item ?? _value).ToEnumMember();

	protected override T FromValueString(string? item) =>
		item is not null ? item.ToEnum(default(T)) : _value!;

	/// <summary>
	/// Builds a StringSelectOption that uses Items as its choices and copies the name, caption,
	/// default, both flags and the current string. A null option converts to null.
	/// </summary>
	public static implicit operator StringSelectOption(
		EnumOption<T>? item) => item is null
		? null
		: new StringSelectOption(item.Name,
			item.Caption,
			item.Items.Select(a => a.ToEnumMember())
			   .ToArray(),
			item.DefaultValue?.ToEnumMember()) {Enabled = item.Enabled,
			Visible = item.Visible,
			Value = item.ValueString,
			ValueString = item.ValueString,};

	public T[] Items => _items;

	private readonly T[] _items;

	public KeyValuePair<string, string>[] KeyValuePairs =>
		Items.Select(
			a =>
				new KeyValuePair<string, string>(a.ToEnumMember(), a.DisplayName()))
		   .ToArray();
}
