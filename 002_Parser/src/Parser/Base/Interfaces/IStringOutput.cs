/*
 * Marks a printer that turns a tree back into SQL text.
 */
namespace Parser.Base.Interfaces;

public interface IStringOutput
{
}
