/*
 * Added (issue 9): keys that the console's source and target overrides (-s, -t "key=value;...") are
 * read by. Program builds a new project from the database given under db.
 */
public static class Names
{
    public const string db = "db";
}
