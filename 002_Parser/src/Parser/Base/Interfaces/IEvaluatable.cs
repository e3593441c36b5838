/*
 * A node whose value can be computed from the tree alone (literals and constant expressions).
 */
namespace Parser.Base.Interfaces;

public interface IEvaluatable
{
    object Evaluate();
}
