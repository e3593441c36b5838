/*
 * A database that runs DDL and hands back the server's messages about the object it made, rather
 * than throwing: OracleDatabase runs the DDL and then reads the object's compile errors.
 */
namespace Meta.Interfaces;

/// <summary>One message of the server about an object it created or compiled.</summary>
public class CreationError
{
    public int Code { get; set; }
    public string Text { get; set; }
    public int Position { get; set; }
    public int Line { get; set; }
}

public interface IMessageCollectingDatabase
{
    /// <summary>Runs the DDL; false with the errors when it fails.</summary>
    bool CreateObject(QualifiedName name, string ddl, out CreationError[] errors);

    /// <summary>True when the object is valid; otherwise the server's errors for it.</summary>
    bool TestValidity(QualifiedName name, out CreationError[] errors);
}
