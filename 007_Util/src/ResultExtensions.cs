using Util;
using Util.Extensions;

namespace Util;


/// <summary>Provides extension methods for working with <see cref="T:Util.Result`1" /> values.</summary>
/// <example><code>
/// //usage
/// using Util;
/// 
/// if (result.HasContent())
///   return result.Value;
/// </code></example>
public static class ResultExtensions
{
  /// <summary>Validates a value to be NOT NULL and contains a value other than white-space.</summary>
  public static bool HasContent(this Result<string> item) => item && item.Value.HasContent();

  /// <summary>Validates a value to be not NULL.</summary>
  public static bool HasValue<T>(this Result<T> item) => item && item.Value is not null;
}
