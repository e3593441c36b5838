/*
 * A yes / no option that may also be left unset (Invalid).
 */
namespace Parser.Omni;

public enum TriState
{
    Invalid,
    Yes,
    No,
}
