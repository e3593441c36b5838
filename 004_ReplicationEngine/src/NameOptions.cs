/*
 * A record of naming options: application name, maximum length, casing mode, and whether null and
 * empty values are allowed. These are set through setter methods, plus an init-only IsRequired
 * flag that every object initializer must supply.
 */
using System.Runtime.CompilerServices;
using System.Text;
using Util;

/// <summary>
///     名前の生成に関するオプション（アプリケーション名、最大長、大文字小文字の扱い、null と空の許可）。
/// </summary>
public sealed record NameOptions
{
    /// <summary>
    /// Until set, the length is 0 and the flags are false. Record equality compares these private
    /// fields as well as IsRequired.
    /// </summary>
    private AppName appName;
    private int maxLength;
    private Meta.CasingMode casingMode;
    private bool allowNull;
    private bool allowEmpty;

    public AppName GetAppName() => appName;

    public void SetAppName(AppName value) => appName = value;

    public int GetMaxLength() => maxLength;

    public void SetMaxLength(int value) => maxLength = value;

    public Meta.CasingMode GetCasingMode() => casingMode;

    public void SetCasingMode(Meta.CasingMode value) => casingMode = value;

    public bool GetAllowNull() => allowNull;

    public void SetAllowNull(bool value) => allowNull = value;

    public bool GetAllowEmpty() => allowEmpty;

    public void SetAllowEmpty(bool value) => allowEmpty = value;

    public required bool IsRequired { get; init; }

    /// <summary>
    /// Makes ToString print every option, IsRequired included, each preceded by a resource-string
    /// label, after the same stack-depth check used by the foreign key record.
    /// </summary>
    private bool PrintMembers(StringBuilder builder)
    {
        RuntimeHelpers.EnsureSufficientExecutionStack();
        builder.Append(ResourceStrings.GetString(-1948781705));
        builder.Append(GetAppName().ToString());
        builder.Append(ResourceStrings.GetString(-1948833694));
        builder.Append(GetMaxLength().ToString());
        builder.Append(ResourceStrings.GetString(-1948833779));
        builder.Append(GetCasingMode().ToString());
        builder.Append(ResourceStrings.GetString(-1948833729));
        builder.Append(GetAllowNull().ToString());
        builder.Append(ResourceStrings.GetString(-1948833753));
        builder.Append(GetAllowEmpty().ToString());
        builder.Append(ResourceStrings.GetString(-1948833329));
        builder.Append(IsRequired.ToString());
        return true;
    }
}
