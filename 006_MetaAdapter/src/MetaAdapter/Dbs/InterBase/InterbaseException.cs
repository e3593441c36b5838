/*
 * Holds a named database exception's number, message and description, but its DDL uses only the
 * name and message. Single quotes in the message are doubled, so It's becomes 'It''s', and a null
 * message gives an empty literal.
 */
namespace MetaAdapter.Dbs.InterBase;

public class InterbaseException
{
    public InterbaseException(string name, int number, string message, string description)
    {
        Name = name;
        Number = number;
        Message = message;
        Description = description;
    }

    /// <summary>
    ///     Exception's name as defined in Firebird database
    /// </summary>
    public string Name { get; }

    public int Number { get; private set; }

    /// <summary>
    ///     Exception's message text.
    /// </summary>
    public string Message { get; }

    /// <summary>
    ///     Exception's description.
    /// </summary>
    public string Description { get; private set; }

    /// <summary>
    ///     DDL for creating the exception in the database.
    /// </summary>
    public string CreateDdl => $"CREATE EXCEPTION {Name} '{Message?.Replace("'", "''")}';";
}
