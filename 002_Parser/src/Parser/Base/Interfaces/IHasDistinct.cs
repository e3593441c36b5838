/*
 * A function call that may be DISTINCT.
 */
namespace Parser.Base.Interfaces;

public interface IHasDistinct
{
    bool Distinct { get; }
}
