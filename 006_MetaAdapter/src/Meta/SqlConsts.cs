/*
 * The SQL words that Trigger, Parameter and ParsingDatabase build and match
 * statements with. Each constant is its own name as SQL writes it: underscores between words become
 * spaces, and a trailing underscore a trailing space.
 */
namespace Meta
{
    public static class StandardSqlConsts
    {
        public const string ALTER_ = "ALTER ";
        public const string DROP_FUNCTION = "DROP FUNCTION";
        public const string DROP_PROCEDURE = "DROP PROCEDURE";
        public const string DROP_VIEW = "DROP VIEW";
        public const string IN = "IN";
        public const string OUT = "OUT";
        public const string IN_OUT = "IN OUT";
        public const string TRIGGER = "TRIGGER";
    }
}

namespace Meta.Model
{
    public static class SqlConsts
    {
        public const string CREATE = "CREATE";
        public const string INSERT = "INSERT";
        public const string UPDATE = "UPDATE";
        public const string DELETE = "DELETE";
        public const string BEFORE = "BEFORE";
        public const string AFTER = "AFTER";
        public const string INSTEAD_OF = "INSTEAD OF";
        public const string BEFORE_EACH_ROW = "BEFORE EACH ROW";
        public const string AFTER_EACH_ROW = "AFTER EACH ROW";
        public const string BEFORE_STATEMENT = "BEFORE STATEMENT";
        public const string AFTER_STATEMENT = "AFTER STATEMENT";
        public const string BEFORE_EVENT = "BEFORE EVENT";
        public const string AFTER_EVENT = "AFTER EVENT";
    }
}
