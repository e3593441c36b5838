using System.Collections.Frozen;
namespace Meta;

/// <summary>Lists containing unsupported words based on http://developer.mimer.com/validator/sql-reserved-words.tml</summary>
public static class DatabaseUnsupportedWords
{
	/// <summary>List of MySql unsupported words.</summary>
	public static readonly System.Collections.Frozen.FrozenSet<string> MySql = new []
	{ "admin", "attribute", "both", "call", "cube", "current_user", "day_microsecond", "day_second", "day_minute", "day_hour",
		"day_second_microsecond"
	}.ToFrozenSet();
}
