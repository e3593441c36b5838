/*
 * Plain pair of name and string value, one per option, produced by Options.BuildData.
 */
namespace Util.Options.Model;

public record OptionData(string Name,
	string StringValue);
