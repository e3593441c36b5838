/*
 * Lists the attributes a column definition can carry, 26 members after Invalid at 0. Opposites
 * such as Visible and Invisible, or Compress and NoCompress, are separate values.
 */
namespace Parser.Omni
{
    public enum ColumnAttributeType
    {
        Invalid,
        AutoIncrement,
        Check,
        Collation,
        ColumnFormat,
        Comment,
        Default,
        EngineAttribute,
        Generated,
        Invisible,
        Null,
        PrimaryKey,
        Reference,
        SecondaryEngineAttribute,
        Srid,
        Storage,
        Stored,
        Unique,
        Virtual,
        Visible,
        Sequence,
        Identity,
        CharacterSet,
        CaseSensitive,
        CaseInsensitive,
        Compress,
        NoCompress
    }
}
