/*
 * The two theme values that AppSettingsStore.SetOptionSessionNone and SetOptionSessionAll write into
 * the theme option, written from those callers: the option's two choices (AppOptions._theme), in the
 * option's own order, the first being its default. OnboardingViewModel compares the theme with the
 * same two ids.
 */
public static class GlobalConst
{
    public static readonly string SourceIndicatorWhenNone = StringResources.GetString(-1029263748);

    public static readonly string SourceIndicatorWhenAll = StringResources.GetString(-1029263759);
}
