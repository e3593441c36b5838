/*
 * Keys that the console's source and target overrides (-s, -t "key=value;...") are
 * read by. Program builds a new project from the database given under db, the key that
 * ProjectOverrideSettings.BasicallyValid also asks both sides for.
 */
public static class Names
{
    public static readonly string db = ResourceStrings.GetString(-1948804364);
}
