/*
 * The error a bulk loader raises when a load stops short (BaseVerticaBulkCopy: a cancelled copy).
 */
namespace Meta.Loader;

public class BulkLoaderException : Exception
{
    public BulkLoaderException(string message) : base(message)
    {
    }

    public BulkLoaderException(string message, Exception innerException) : base(message, innerException)
    {
    }
}
