/*
 * Extends every object with reflection over public properties (to a string dictionary, copying,
 * getting and setting by name, Description and Display attributes), JSON and XML round trips,
 * database value conversions whose Nullable variants map null and DBNull to null, and SQL Server
 * date and time literals. Property lookups use the runtime type, not the generic parameter.
 * ToReport builds on ToReportDict, which builds on ToDictionary, and Clone round-trips through
 * ToJson and FromJson. The ToSql methods switch on the runtime type, parse strings with
 * Helper.ParseDbDateTime, delegate to same-named overloads on the date and time types, and return
 * ToString for anything else.
 */
using System.Xml.Linq;
using Util.Attributes;
using Util.Interfaces;
using Util.Json;
using System.ComponentModel;
using Util.Extensions;
using System.ComponentModel.DataAnnotations;
using System.Data;
using System.Reflection;
using System.Xml;
using System.Xml.Serialization;
using System.Diagnostics.CodeAnalysis;
using System.Runtime.CompilerServices;
using System.Text;
using System.Text.Json;

namespace Util.Extensions;

/// <summary>
/// Provide extension methods for <see cref="object"/> types including reflection, serialization, and type conversion utilities.
/// </summary>
/// <remarks>
/// <para>
/// This extension class is the foundation for handling arbitrary objects throughout the application.
/// It provides:
/// </para>
/// <list type="bullet">
/// <item>
///    <description>
///    <b>Type Conversion:</b> Convert weakly-typed objects to strongly-typed values (ToBool, ToInt, ToDecimal, etc.)
///    </description>
/// </item>
/// <item>
///    <description>
///    <b>Serialization:</b> JSON and XML serialization with configurable options
///    </description>
/// </item>
/// <item>
///    <description>
///    <b>Reflection:</b> Inspect and manipulate object properties using property names
///    </description>
/// </item>
/// <item>
///    <description>
///    <b>SQL Conversion:</b> Format values safely for SQL statements
///    </description>
/// </item>
/// <item>
///    <description>
///    <b>Display Attributes:</b> Extract descriptions and display names from [Description] and [DisplayName] attributes
///    </description>
/// </item>
/// </list>
/// <para>
/// <b>Common Use Cases:</b>
/// </para>
/// <list type="bullet">
/// <item>
///    <description>Safely convert database values (which may be null or DBNull.Value) to C# types</description>
/// </item>
/// <item>
///    <description>Generate SQL-safe representations of values for dynamic SQL construction</description>
/// </item>
/// <item>
///    <description>Clone objects for immutability patterns</description>
/// </item>
/// <item>
///    <description>Serialize objects for logging, debugging, or API responses</description>
/// </item>
/// </list>
/// <para>
/// <b>Warning:</b> These are extension methods on System.Object, so they're available on all types.
/// Use appropriate type constraints where type safety is critical.
/// </para>
/// </remarks>
/// <example>
/// Type conversion example:
/// <code>
/// object dbValue = reader["Age"]; // Could be null or DBNull
/// int? age = dbValue.ToNullableInteger();
/// string safe = dbValue.ToNullableString();
/// bool flag = dbValue.ToBoolean(); // Uses Convert.ToBoolean() semantics
/// </code>
/// </example>
/// <example>
/// SQL conversion example:
/// <code>
/// object value = GetUserAge();
/// string sqlValue = value.ToSqlDateTime();
/// // Produces: "2024-01-15 10:30:45.123" (with SQL-safe formatting)
/// query.AppendLine($"INSERT INTO Users (CreatedAt) VALUES ('{sqlValue}')");
/// </code>
/// </example>
/// <example>
/// Serialization example:
/// <code>
/// var user = new User { Id = 1, Name = "John" };
/// string json = user.ToJson();
/// // Produces: {"Id":1,"Name":"John"}
///
/// string report = user.ToReport();
/// // Produces formatted multi-line key-value list for display
/// </code>
/// </example>
public static partial class ObjectExtensions {
   #region ToDictionary
   /// <summary>
   /// Converts all arbitrary entity properties into a name-value pair dictionary.
   /// </summary>
   /// <param name="source">Any confirmed entity.</param>
   /// <param name="bindingAttr">Search method, default public instance properties need to be returned.</param>
   /// <returns>Name-value pair dictionary, property name as key, property value as value.</returns>
   /// <remarks>
   /// All mapped property values will use the ToString method of the object for string conversion.
   /// </remarks>
   public static IDictionary<string, string?> ToDictionary(this object source, BindingFlags bindingAttr = BindingFlags.Public | BindingFlags.Instance) {
      // Works on the runtime type, so a value typed as object still yields the derived type's
      // properties. Each value is reduced to its ToString text, and a null value stays in the
      // dictionary as a null entry rather than being dropped. Flags that include static properties
      // read those as well, since GetValue ignores the instance for statics.
      return source.GetType()
         .GetProperties(bindingAttr)
         .Where(a => a.CanRead && a.GetIndexParameters().Length == 0)
         .ToDictionary(a => a.Name, a => a.GetValue(source, null)?.ToString());
   }
   #endregion

   #region Clone - Clones an object
   /// <summary>
   /// Clones an object.
   /// </summary>
   /// <typeparam name="T">The object to clone.</typeparam>
   /// <param name="source">Source object to clone.</param>
   /// <returns>The cloned object.</returns>
   [return: NotNullIfNotNull("source")]
   public static T? Clone<T>(this T? source) {
      // A null source returns default without serializing; NotNullIfNotNull tells the compiler
      // that a non-null source gives a non-null result.
      if (source is null)
         return default;
      // The copy is made by serializing with JsonHelper.OptionsDefault. It therefore holds only
      // what those options write and what deserializing into T can set; every other member takes
      // T's defaults.
      var serialized = source.ToJson();
      // ToJson serializes the value as object, so its runtime type decides what is written, but
      // FromJson always builds a T. Cloning through a base type therefore returns a base-type
      // instance.
      return serialized.FromJson<T>();
   }
   #endregion

   #region ToTask - Converts an object to a task
   /// <summary>
   /// Converts an object to a task.
   /// </summary>
   /// <typeparam name="T">The object to convert.</typeparam>
   /// <param name="item">Object instance.</param>
   /// <returns>Returns a task containing the item.</returns>
   [MethodImpl(MethodImplOptions.AggressiveInlining)]
   public static Task<T> ToTask<T>(this T item) {
      // Task.FromResult returns an already completed task, so awaiting it continues synchronously.
      return Task.FromResult(item);
   }
   #endregion

   #region ToValueTask - Converts an object to a value task
   /// <summary>
   /// Converts an object to a value task.
   /// </summary>
   /// <typeparam name="T">The object to convert.</typeparam>
   /// <param name="item">Object instance.</param>
   /// <returns>Returns a value task containing the item.</returns>
   [MethodImpl(MethodImplOptions.AggressiveInlining)]
   public static ValueTask<T> ToValueTask<T>(this T item) {
      // The ValueTask wraps the value itself, with no Task behind it.
      return ValueTask.FromResult(item);
   }
   #endregion

   #region CopyTo - Copies all readable properties from one object to another
   /// <summary>
   /// Copies all readable properties from one object to another object, property names are matched.
   /// </summary>
   /// <typeparam name="TSource">Object type to copy properties from.</typeparam>
   /// <typeparam name="TDestination">Object type to copy properties to.</typeparam>
   /// <param name="source">Object to copy properties from.</param>
   /// <param name="dest">Object to copy properties to.</param>
   public static void CopyTo<TSource, TDestination>(this TSource source, TDestination dest) {
      // Both lists come from the runtime types' public instance properties; TSource and
      // TDestination play no part in the lookup. A null source or dest throws at GetType.
      var sourceProps = source.GetType().GetProperties().Where(a => a.CanRead && a.GetIndexParameters().Length == 0).ToList();
      var destProps = dest.GetType().GetProperties().Where(a => a.CanWrite).ToList();
      foreach (var sourceProp in sourceProps) {
         // Names must match exactly, case included. No type check is made, so a matching name with
         // an incompatible type makes SetValue throw ArgumentException.
         if (destProps.Any(a => a.Name == sourceProp.Name)) {
            var destProp = destProps.First(a => a.Name == sourceProp.Name);
            if (destProp.CanWrite) {
               // The value is assigned as read, so a reference-type property ends up pointing at
               // the same object in source and dest. Exceptions from a getter or setter surface
               // wrapped in TargetInvocationException.
               destProp.SetValue(dest, sourceProp.GetValue(source, null), null);
            }
         }
      }
   }
   #endregion

   #region SetProperty - Sets a property value by property name
   /// <summary>
   /// Sets a property value by property name.
   /// </summary>
   /// <typeparam name="TDestination">Target object type.</typeparam>
   /// <typeparam name="T">Property type.</typeparam>
   /// <param name="item">Object instance to set.</param>
   /// <param name="propertyName">Property name.</param>
   /// <param name="propertyValue">Property value.</param>
   public static void SetProperty<TDestination, T>(this TDestination item, string propertyName, T propertyValue) {
      // Searches the public instance properties of the runtime type and takes the first writable
      // one whose name EqualsSimple accepts. With no match the call returns without any change or
      // error. The value must be assignable to the property type, otherwise SetValue throws
      // ArgumentException.
      var prop = item.GetType().GetProperties().FirstOrDefault(a => a.CanWrite && a.Name.EqualsSimple(propertyName));
      if (prop != null) {
         prop.SetValue(item, propertyValue);
      }
   }
   #endregion

   #region ToXml - Converts to XML
   /// <summary>
   /// Converts an object to XML.
   /// </summary>
   /// <param name="item">Object instance.</param>
   /// <param name="writer">Writer object.</param>
   public static void WriteElement(this ISerializableFragment item, XmlWriter writer) {
      // A null item writes nothing, unlike ToElement, which throws for null.
      if (item != null)
         item.ToElement().WriteTo(writer);
   }
   /// <summary>
   /// Converts an object to an XML element.
   /// </summary>
   /// <param name="item">Object instance.</param>
   /// <returns>Returns XML element.</returns>
   /// <exception cref="ArgumentNullException">Thrown when the object is null.</exception>
   public static XElement ToElement(this ISerializableFragment item) {
      if (item is null)
         throw new ArgumentNullException(nameof(item));
      // XmlSerializer is built for the runtime type, so a derived fragment is serialized with its
      // own members.
      var serializer = new XmlSerializer(item.GetType());
      var namespaces = new XmlSerializerNamespaces();
      // Mapping the empty prefix to the empty namespace stops XmlSerializer from adding its usual
      // xsi and xsd namespace declarations to the root element.
      namespaces.Add(string.Empty, string.Empty);
      var sb = new StringBuilder();
      // Omitting the declaration leaves only the element markup in sb for XElement.Parse to read.
      using var writer = XmlWriter.Create(sb, new() { OmitXmlDeclaration = true });
      serializer.Serialize(writer, item, namespaces);
      // Parsing the text back gives an XElement the caller can change or write out with
      // WriteElement.
      return XElement.Parse(sb.ToString());
   }
   /// <summary>
   /// Converts an XML element to an object of the specified type.
   /// </summary>
   /// <typeparam name="T">Object TEntity.</typeparam>
   /// <param name="xElement">XML element.</param>
   /// <returns>Returns the corresponding object.</returns>
   public static T ToObject<T>(this XElement xElement) {
      // The element's name and namespace must match what XmlSerializer expects for T; otherwise
      // Deserialize throws InvalidOperationException.
      var serializer = new XmlSerializer(typeof(T));
      var reader = xElement.CreateReader();
      return (T)serializer.Deserialize(reader)!;
   }
   /// <summary>
   /// Converts XML node to an object of the specified type.
   /// </summary>
   /// <typeparam name="T">Object TEntity.</typeparam>
   /// <param name="node">Node.</param>
   /// <returns>Returns the corresponding object.</returns>
   public static T ToObject<T>(this XmlNode node) where T : new() {
      // A null node, or one whose OuterXml has no content, gives a fresh new T rather than null,
      // which is why T needs a parameterless constructor.
      if (node == null || node.OuterXml.HasContent() == false)
         return new();
      // Re-parses the node's outer markup into an XElement so that the XElement overload does the
      // deserializing.
      return XElement.Parse(node.OuterXml).ToObject<T>();
   }
   #endregion

   #region ToReport - Generates a report
   /// <summary>
   /// Generates a multi-line formatted report from an object's properties.
   /// </summary>
   /// <param name="item">The object to generate a report for.</param>
   /// <param name="excludeKeys">Array of property names to exclude from the report.</param>
   /// <param name="excludeContainsKeys">Array of substring patterns - properties containing any of these substrings will be excluded.</param>
   /// <param name="removeEmptyValues">If true, excludes properties with null or empty values. Default is true.</param>
   /// <returns>A formatted string with newlines, containing all non-excluded property names and values. Returns null if the object is null.</returns>
   /// <remarks>
   /// <para>The report includes property names as keys and their string values, separated by newlines.</para>
   /// <para>Values are only included if they are not null. When <paramref name="removeEmptyValues"/> is true, 
   /// empty strings, "N/A", and ".NET" values are also excluded.</para>
   /// </remarks>
   /// <example>
   /// <code>
   /// var user = new User { Id = 1, Name = "John", Email = "john@example.com" };
   /// string report = user.ToReport();
   /// // Returns a report listing Id, Name and Email
   /// 
   /// string filtered = user.ToReport(excludeKeys: new[] { "Id" });
   /// // Returns a report listing Name and Email
   /// 
   /// string patternFiltered = user.ToReport(excludeContainsKeys: new[] { "Email" });
   /// // Returns a report listing Id and Name (Email excluded because property name contains "Email")
   /// </code>
   /// </example>
   public static string? ToReport(this object item, string[]? excludeKeys = null, string[]? excludeContainsKeys = null, bool removeEmptyValues = true) {
      // A null item gives null, not an empty report.
      if (item is null)
         return null;
      // ToReportDict does all the filtering; this method only lays out the surviving pairs.
      var dict = item.ToReportDict(excludeKeys, excludeContainsKeys, removeEmptyValues);
      // Each pair becomes two spaces, the quoted key, a colon and the unquoted value, and the
      // pairs are joined by a comma and newline and wrapped in newlines. For example, Id=1 and
      // Name=John give "\n  \"Id\": 1,\n  \"Name\": John\n". When nothing survives the filters,
      // the result is two newlines.
      return "\n" + string.Join(",\n", dict.Select(a => $"  \"{a.Key}\": {a.Value}").ToArray()) + "\n";
   }

   /// <summary>
   /// Generates a dictionary of filtered and non-null property values from an object.
   /// </summary>
   /// <param name="item">The object to convert to a filtered dictionary.</param>
   /// <param name="excludeKeys">Array of exact property names to exclude.</param>
   /// <param name="excludeContainsKeys">Array of substring patterns to exclude from property names.</param>
   /// <param name="removeEmptyValues">If true, removes empty string values, "N/A", and ".NET" values. Default is true.</param>
   /// <returns>An <see cref="IEnumerable{T}"/> of key-value pairs containing non-null property names and string values that pass all filters.</returns>
   /// <remarks>
   /// <para>This is a lower-level method used by <see cref="ToReport(object, string[], string[], bool)"/>.</para>
   /// <para>Unlike <see cref="ToDictionary(object, System.Reflection.BindingFlags)"/>, this filters out null values and applies exclusion rules.</para>
   /// </remarks>
   public static IEnumerable<KeyValuePair<string, string>> ToReportDict(this object item, string[]? excludeKeys = null, string[]? excludeContainsKeys = null, bool removeEmptyValues = true) {
      // A null item gives an empty sequence; only ToReport turns null into a null result.
      if (item is null)
         return [];
      // Exact names go into a HashSet with the default case-sensitive comparer for constant-time
      // lookups; a null excludeKeys skips that check entirely.
      var excludeHsk = excludeKeys == null ? null : new HashSet<string>(excludeKeys);
      // The dictionary is built now, so the property getters run at call time. The Where below
      // runs only when the result is enumerated, and it runs again on every enumeration.
      var dict = item.ToDictionary(BindingFlags.Instance | BindingFlags.Public);
      // 过滤后返回
      return dict.Where(a => {
         // With removeEmptyValues set, values that fail HasContent, or that EqualsSimple matches
         // to N/A or .NET, are dropped. With it cleared, no value is dropped for its content and
         // only the keys are tested.
         if (removeEmptyValues && (a.Value.HasContent() == false || a.Value.EqualsSimple("N/A") || a.Value.EqualsSimple(".NET")))
            return false;
         if (excludeHsk != null && excludeHsk.Contains(a.Key))
            return false;
         // Each pattern is passed to the key's ContainsSimple, and the property is dropped as soon
         // as any pattern matches; a null excludeContainsKeys skips this test.
         if (excludeContainsKeys != null && excludeContainsKeys.Any(a.Key.ContainsSimple))
            return false;
         return true;
      });
   }
   #endregion

   #region Json converters
   /// <summary>
   /// Serializes any object to a JSON string.
   /// </summary>
   /// <param name="obj">Object to serialize.</param>
   /// <param name="options">Serialization options, optional; if not provided, Util.Json.JsonHelper.OptionsDefault will be used.</param>
   /// <returns>Serialized JSON string.</returns>
   public static string? ToJson(this object obj, JsonSerializerOptions? options = null) {
      // A null options falls back to JsonHelper.OptionsDefault on every call, so Clone and the
      // From methods share that one configuration unless a caller passes its own. A null obj
      // serializes to the text null.
      options ??= JsonHelper.OptionsDefault;
      var res = JsonSerializer.Serialize(obj, options);
      return res;
   }
   /// <summary>
   /// Deserializes a JSON string to the specified type.
   /// </summary>
   /// <typeparam name="T">Object type.</typeparam>
   /// <param name="json">JSON string.</param>
   /// <param name="options">Serialization options, default value is null, Util.Json.JsonHelper.OptionsDefault will be used.</param>
   /// <returns>Deserialized object.</returns>
   public static T? FromJson<T>(this string? json, JsonSerializerOptions? options = null) {
      // When IsNullOrWhiteSpace holds, the method returns default for T without calling the
      // serializer; for a value type that default is its zero value, not null.
      if (json.IsNullOrWhiteSpace())
         return default;
      options ??= JsonHelper.OptionsDefault;
      // Malformed JSON or a shape that does not fit T throws JsonException here; FromJsonSafe is
      // the variant that swallows it.
      return JsonSerializer.Deserialize<T?>(json, options);
   }
   /// <summary>
   /// Deserializes a JSON string to the specified type, returns default value if deserialization fails.
   /// </summary>
   /// <typeparam name="T">Object type.</typeparam>
   /// <param name="json">JSON string.</param>
   /// <param name="options">Serialization options, default value is null, Util.Json.JsonHelper.OptionsDefault will be used.</param>
   /// <returns>Deserialized object.</returns>
   public static T? FromJsonSafe<T>(this string? json, JsonSerializerOptions? options = null) {
      if (json.IsNullOrWhiteSpace())
         return default;
      // The catch takes every exception type, so malformed input, a type mismatch and a JSON null
      // all come back as the same default.
      try {
         options ??= JsonHelper.OptionsDefault;
         return JsonSerializer.Deserialize<T?>(json, options);
      }
      catch {
         return default;
      }
   }
   #endregion

   #region 获取属性
   /// <summary>
   /// 获取属性
   /// </summary>
   /// <param name="item">object</param>
   /// <param name="propertyName">属性名</param>
   public static PropertyInfo? GetProperty(this object? item, string propertyName) => item?.GetType().GetProperty(propertyName);
   /// <summary>
   /// 获取属性值
   /// </summary>
   /// <param name="item">对象</param>
   /// <param name="propertyName">属性名称</param>
   public static object? GetPropertyValue(this object? item, string propertyName) {
      // GetProperty matches a public property by exact, case-sensitive name on the runtime type.
      // When no property matches, the result is null, the same as for a property that holds null.
      if (item is null)
         return null;
      // Getter exceptions surface wrapped in TargetInvocationException. The generic overload calls
      // this method and casts with as, so a value of another type also comes back as null.
      return item.GetProperty(propertyName)?.GetValue(item);
   }
   /// <summary>
   /// 获取属性值
   /// </summary>
   /// <typeparam name="T">对象类型</typeparam>
   /// <param name="item">对象</param>
   /// <param name="propertyName">属性名称</param>
   public static T? GetPropertyValue<T>(this object? item, string propertyName) where T : class
      => item?.GetPropertyValue(propertyName) as T;
   #endregion

   #region 获取属性特性 GetAttribute
   /// <summary>
   /// 获取 Description 特性描述
   /// </summary>
   /// <param name="item">对象</param>
   public static string? Description(this object? item) {
      // A null item gives null instead of the text fallback.
      if (item is null)
         return null;
      // Uses the DescriptionAttribute that GetAttribute finds. When there is none, or its
      // Description is null, the item's own ToString is returned, so a non-null item normally
      // yields text even without the attribute.
      return item.GetAttribute<DescriptionAttribute>()?.Description ?? item.ToString();
   }
   /// <summary>
   /// 获取长描述
   /// </summary>
   /// <param name="item">对象</param>
   public static string? LongDescription(this object? item) {
      if (item is null)
         return null;
      // Same fallback as Description, but reading DescriptionLongAttribute; DisplayDescription for
      // an instance falls back to this when its DisplayAttribute has no Description.
      return item.GetAttribute<DescriptionLongAttribute>()?.DescriptionLong ?? item.ToString();
   }
   #endregion

   #region 获取特性
   /// <summary>
   /// 获取属性特性
   /// </summary>
   /// <param name="item">实例</param>
   public static DisplayAttribute Display<T>(this T? item)
      => item?.GetAttribute<DisplayAttribute>() ?? new();
   /// <summary>
   /// 获取属性显示特性
   /// </summary>
   /// <param name="item">实例</param>
   /// <param name="propertyName">属性名</param>
   public static DisplayAttribute? Display(this object item, string propertyName) {
      // GetProperty tolerates a null item, so a missing item and a missing property both leave
      // prop null and reach the fallback below.
      var prop = item.GetProperty(propertyName);
      // When there is no property, or it has no DisplayAttribute, a new attribute named after
      // propertyName is returned, so the result is never null. DisplayName(item, propertyName)
      // then yields the property name itself, while DisplayDescription(item, propertyName) yields
      // null.
      return prop?.GetAttribute<DisplayAttribute>() ?? new DisplayAttribute() { Name = propertyName };
   }
   #endregion

   #region 获取显示名称
   /// <summary>
   /// 获取显示名称
   /// </summary>
   /// <param name="item">实例</param>
   /// <param name="propertyName">属性名</param>
   public static string? DisplayName(this object item, string propertyName) => item.Display(propertyName).Name;
   /// <summary>
   /// 获取实例显示名
   /// </summary>
   /// <param name="item">实例</param>
   public static string DisplayName<T>(this T? item)
      => item.Display().Name ?? item.Description() ?? item?.ToString() ?? "(null)";
   #endregion

   #region 获取描述
   /// <summary>
   /// 获取实例描述
   /// </summary>
   /// <param name="item">实例</param>
   public static string? DisplayDescription<T>(this T? item) => item.Display().Description ?? item.LongDescription();

   /// <summary>
   /// 获取属性描述
   /// </summary>
   /// <param name="item">实例</param>
   /// <param name="propertyName">属性名</param>
   public static string? DisplayDescription(this object item, string propertyName) => item.Display(propertyName).Description;
   #endregion

   #region 转为可空布尔型  ToBoolNullable(this object item)
   /// <summary>值是否可以转为字符串，由开发者确认</summary>
   public static bool? ToBoolNullable(this object? item) {
      // Null and DBNull give null, and a bool is returned as it is, without any text handling.
      if (item == null || item is DBNull)
         return null;
      else if (item is bool boolValue)
         return boolValue;
      // The text is cleaned of commas and percent signs with ReplaceSimple and trimmed before
      // parsing.
      var text = item.ToString()?.ReplaceSimple(",", string.Empty).ReplaceSimple("%", string.Empty).Trim();
      // Text that is empty after cleaning gives null rather than false.
      if (text.IsNullOrWhiteSpace())
         return null;
      if (text.TryParseBoolean(out var value))
         return value;
      // When TryParseBoolean rejects the cleaned text, Convert.ToBoolean runs on the original
      // item, not on the text. A numeric value is true when nonzero and false when zero, while a
      // string other than True or False throws FormatException. ToBoolean and ToNullableBoolean
      // below skip the cleaning: they try the trimmed text in the table, then Convert.ToBoolean.
      return Convert.ToBoolean(item);
   }
   /// <summary>
   /// 转为布尔型
   /// </summary>
   /// <param name="value">对象</param>
   public static bool ToBoolean(this object value)
      // Text goes through the yes/no table first, so "YES" and "NO" (information_schema's
      // answers) convert; anything else keeps Convert.ToBoolean's rules.
      => value is string text && text.Trim().TryParseBoolean(out var result) ? result : Convert.ToBoolean(value);
   /// <summary>
   /// 转为布尔型,值为null或DBNull时，返回null
   /// </summary>
   /// <param name="value">对象</param>
   public static bool? ToNullableBoolean(this object value)
      => value == null || value is DBNull ? null : value.ToBoolean();
   #endregion

   #region 转为字符串  ToNullableString(this object value)
   /// <summary>
   /// 转为字符串,值为null或DBNull.Value时，返回null
   /// </summary>
   /// <param name="value">对象</param>
   public static string? ToNullableString(this object value)
      => value == null || value is DBNull ? null : value.ToString();
   #endregion

   #region 转为int型
   /// <summary>
   /// 转为整型
   /// </summary>
   /// <param name="value">对象</param>
   public static int ToInteger(this object value)
      => Convert.ToInt32(value);
   /// <summary>
   /// 转为整型,值为null或DBNull时，返回null
   /// </summary>
   /// <param name="value">对象</param>
   public static int? ToNullableInteger(this object value)
      => value == null || value is DBNull ? null : Convert.ToInt32(value);
   #endregion

   #region 转为Int64
   /// <summary>
   /// 转为长整型
   /// </summary>
   /// <param name="value">对象</param>
   public static long ToLong([AllowNull] this object value)
      => Convert.ToInt64(value);
   /// <summary>
   /// 转为长整型,值为null或DBNull时，返回null
   /// </summary>
   /// <param name="value">对象</param>
   public static long? ToNullableLong(this object value)
      => value == null || value is DBNull ? null : Convert.ToInt64(value);
   #endregion

   #region 转为decimal型
   /// <summary>
   /// 转为decimal型
   /// </summary>
   /// <param name="value">对象</param>
   public static decimal ToDecimal(this object value)
      => Convert.ToDecimal(value);
   /// <summary>
   /// 转为decimal型,值为null或DBNull时，返回null
   /// </summary>
   /// <param name="value">对象</param>
   public static decimal?
      ToNullableDecimal(this object value)
      => value == null || value is DBNull ? null : Convert.ToDecimal(value);
   #endregion

   #region 转为日期  ToDateTime(this object value)
   /// <summary>
   /// 转为日期
   /// </summary>
   /// <param name="value">对象</param>
   public static DateTime ToDateTime(this object value)
      => Convert.ToDateTime(value);
   /// <summary>安全转换 (null、DBNull、格式错误均返回 null)</summary>
   public static DateTime? ToDateTimeSafe(this object value) {
      // Only null is checked up front. DBNull and unparsable strings make Convert.ToDateTime
      // throw, and the catch turns that into null; ToNullableDateTime returns null for DBNull but
      // lets a bad string throw FormatException.
      if (value == null)
         return null;
#pragma warning disable CA1031 // 不捕获常规异常类型
      // Strings are parsed with the current culture's rules, so the same text can succeed or fail
      // depending on the thread culture.
      try { return Convert.ToDateTime(value); }
      catch { return null; }
#pragma warning restore CA1031 // 不捕获常规异常类型
   }

   /// <summary>
   /// 转为日期,值为null或DBNull时，返回null
   /// </summary>
   /// <param name="value">对象</param>
   public static DateTime? ToNullableDateTime(this object value)
      => value == null || value is DBNull ? null : Convert.ToDateTime(value);
   #endregion

   #region 返回DataColumn列的Precision值
   /// <summary>
   /// 返回DataColumn列的Precision值,值为null或DBNull时，返回-1
   /// </summary>
   /// <param name="value">对象</param>
   public static int ToPrecision(this object value)
      => value == null || value is DBNull ? -1 : Convert.ToInt32(value);
   #endregion

   #region 返回DataColumn列的scale值
   /// <summary>
   /// 返回DataColumn列的scale值,值为null或DBNull时，返回-1
   /// </summary>
   /// <param name="value">对象</param>
   public static int ToScale(this object value)
        => value == null || value is DBNull ? -1 : Convert.ToInt32(value);
   #endregion

   #region 时分秒转 SQL Server 格式
   /// <summary>
   /// Converts a time-only object (DateTime, TimeSpan, DateTimeOffset, TimeOnly or a string which can be parsed into a DateTime) 
   /// to SQL Server time format (<c>HH:mm:ss[.fff]</c>).
   /// </summary>
   /// <param name="item">The value to convert. Accepts <see cref="DateTime"/>, <see cref="TimeSpan"/>, 
   /// <see cref="DateTimeOffset"/>, <see cref="TimeOnly"/> or a string that can be parsed into a datetime.</param>
   /// <param name="msPrecision">
   /// Desired millisecond precision (0-7).
   /// <list type="table">
   ///   <listheader>
   ///     <term>Value</term>
   ///     <description>Effect</description>
   ///   </listheader>
   ///   <item>
   ///     <term>0</term>
   ///     <description>Seconds only, milliseconds are removed</description>
   ///   </item>
   ///   <item>
   ///     <term>1-7</term>
   ///     <description>Max fractional seconds (0.1-0.0000001), excess removed, trailing zeros removed</description>
   ///   </item>
   /// </list>
   /// </param>
   /// <returns>A string representation of the time in SQL format: <c>"HH:mm:ss[.fff]"</c></returns>
   /// <remarks>
   /// This method is useful when you need a time string for SQL insert/update statements.
   /// </remarks>
   /// <example>
   /// <code>
   /// DateTime dt = DateTime.Now;            // "14:25:36.4567891" → "14:25:36.4567891"
   /// TimeSpan ts = TimeSpan.FromMilliseconds(1234567); // "20:34:54.567" → "20:34:54.567"
   /// string result = ((object)dt).ToSqlTime(msPrecision: 3); // "20:34:54.567"
   /// </code>
   /// </example>
   public static string ToSqlTime(this object item, int msPrecision = 7)
      => item switch {
         DateTime dt => dt.ToSqlTime(msPrecision),
         TimeSpan ts => ts.ToSqlTime(msPrecision),
         DateTimeOffset dto => dto.ToSqlTime(msPrecision),
         TimeOnly to => to.ToSqlTime(msPrecision),
         string s => Helper.ParseDbDateTime(s).ToSqlTime(msPrecision),
         _ => item.ToString()
      };
   #endregion

   #region 将数值转为 SQL Server date 格式字符串
   /// <summary>
   /// Converts an object (DateTime, DateTimeOffset, DateOnly or a string that can be parsed into a date) to a SQL-compatible date string.
   /// </summary>
   /// <param name="item">The value to convert. Accepts <see cref="DateTime"/>, <see cref="DateTimeOffset"/>, 
   /// <see cref="DateOnly"/> or a string that can be parsed into a date.</param>
   /// <returns>A string in the format <c>yyyy-MM-dd</c>, representing the SQL <c>date</c> value.</returns>
   /// <remarks>
   /// If an <see cref="object"/> is passed, its runtime type determines conversion.
   /// </remarks>
   /// <example>
   /// <code>
   /// object dt = DateTime.Now;
   /// string result = dt.ToSqlDate(); // "2025-09-28"
   /// </code>
   /// </example>
   public static string ToSqlDate(this object item)
      => item switch {
         DateTime dt => dt.ToSqlDate(),
         DateTimeOffset dto => dto.ToSqlDate(),
         DateOnly d => d.ToSqlDate(),
         TimeSpan ts => ts.ToSqlDate(),
         string s => Helper.ParseDbDateTime(s).ToSqlDate(),
         _ => item.ToString()
      };
   #endregion

   #region 将数值转为日期字符串 SQL Date and Time栏位格式
   /// <summary>
   /// Converts an object (DateTime, DateTimeOffset, DateOnly, TimeSpan or string) to a SQL-compatible 
   /// Datetime string with customizable precision and year range.
   /// </summary>
   /// <param name="item">The value to convert. Can be <see cref="DateTime"/>, <see cref="DateTimeOffset"/>, 
   /// <see cref="DateOnly"/>, <see cref="TimeSpan"/>, or a string parsable to these types.</param>
   /// <param name="msPrecision">
   /// Number of milliseconds to include in the fractional part of the second.  
   /// <list type="bullet">
   ///   <item><description>0 → no fractional part</description></item>
   ///   <item><description>1-7 → include milliseconds up to 7 digits</description></item>
   /// </list>
   /// Defaults to 7.
   /// </param>
   /// <param name="yearMin">Minimum allowable year.</param>
   /// <param name="yearMax">Maximum allowable year.</param>
   /// <returns>
   /// A string in the format <c>yyyy-MM-dd HH:mm:ss[.fffffff]</c> suitable for SQL Server <c>datetime2</c> columns.
   /// </returns>
   public static string ToSqlDateTime(this object item, int msPrecision = 7, int yearMin = 1, int yearMax = 9999)
      => item switch {
         DateTime dt => dt.ToSqlDateTime(msPrecision, yearMin, yearMax),
         DateTimeOffset dto => dto.ToSqlDateTime(msPrecision),
         DateOnly d => d.ToSqlDate(),
         TimeSpan ts => ts.ToSqlDateTime(msPrecision),
         string s => Helper.ParseDbDateTime(s).ToSqlDateTime(msPrecision, yearMin, yearMax),
         _ => item.ToString()
      };
   #endregion

   #region 将数值转为 SQL Server datetimeoffset 格式字符串
   /// <summary>
   /// Converts an object to a SQL Server compatible datetimeoffset string.
   /// </summary>
   /// <param name="item">The object to convert to a datetimeoffset string. 
   /// Accepts <see cref="DateTime"/>, <see cref="DateTimeOffset"/>, 
   /// <see cref="DateOnly"/>, <see cref="TimeSpan"/> or a string that can be parsed into a datetime.</param>
   /// <param name="msPrecision">
   /// Desired millisecond precision (0‑7).
   /// <list type="table">
   ///   <listheader>
   ///     <term>Value</term>
   ///     <description>Effect</description>
   ///   </listheader>
   ///   <item>
   ///     <term>0</term>
   ///     <description>Seconds only, milliseconds are removed</description>
   ///   </item>
   ///   <item>
   ///     <term>1‑7</term>
   ///     <description>Max fractional seconds (0.1‑0.0000001), excess removed, trailing zeros removed</description>
   ///   </item>
   /// </list>
   /// </param>
   /// <returns>
   /// A string in SQL Server's "yyyy‑MM‑dd HH:mm:ss.fffffff zzz" format.
   /// </returns>
   /// <remarks>
   /// <para>This method works for items of <see cref="DateTime"/>, <see cref="DateTimeOffset"/>, <see cref="DateOnly"/>, 
   /// or <see cref="TimeSpan"/> types.</para>
   /// <para>Note: When converting a date-only object to SQL Server format, 
   /// the behavior is the same as <see cref="DateOnlyExtensions.ToSqlDate(DateOnly)"/>.</para>
   /// </remarks>
   public static string ToSqlDateTimeTz(this object item, int msPrecision = 7)
      => item is DateTimeOffset dto ? dto.ToSqlDateTimeTz(msPrecision) : item.ToSqlDateTime(msPrecision, 1, 9999);
   #endregion

   #region 转为文本和字节  AsString / AsBytes
   /// <summary>
   /// The value as text (invariant culture); null for null and DBNull. See <see cref="Helper.AsString(object)"/>.
   /// </summary>
   public static string? AsString(this object? value) => Helper.AsString(value);

   /// <summary>
   /// The value as bytes (byte arrays as they are, a Guid's 16 bytes, UTF-8 text, a stream's
   /// content); null for null and DBNull. See <see cref="Helper.AsBytes(object)"/>.
   /// </summary>
   public static byte[]? AsBytes(this object? value) => Helper.AsBytes(value);
   #endregion

   #region 判断空值
   /// <summary>
   /// 判断对象是否为null或DBNull.Value
   /// </summary>
   /// <param name="item">对象</param>
   [MethodImpl(MethodImplOptions.AggressiveInlining)]
   public static bool IsDbNull([NotNullWhen(false)] this object? item)
      => item == null || item is DBNull ? true : false;

   /// <summary>
   /// True when a nullable value has no value or holds its type's default (0, the first enum member).
   /// </summary>
   public static bool IsNullOrDefault<T>(this T? item) where T : struct
      => !item.HasValue || EqualityComparer<T>.Default.Equals(item.Value, default);
   #endregion
}
