/*
 * Reads a property's DisplayAttribute name, falling back to the property name itself.
 */
using System.ComponentModel.DataAnnotations;

namespace Util.Extensions;

/// <summary>
/// Type类属性拓展
/// </summary>
public static class TypeExtensions {
    /// <summary>
    /// 获取属性的显示名称，
    /// <para>注：如果使用的DI，可参考 <see cref="IStringLocalizer"/></para>
    /// </summary>
    /// <param name="item">当前类型</param>
    /// <param name="propertyName">属性名</param>
    public static string DisplayName(this Type item, string propertyName)
    {
        var _propertyInfo = item.GetProperty(propertyName);
        // A missing property, a missing attribute or a null Name all return propertyName
        // unchanged.
        return _propertyInfo?.GetAttribute<DisplayAttribute>()?.Name??propertyName;
    }
}
