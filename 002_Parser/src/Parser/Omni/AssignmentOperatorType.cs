/*
 * Lists plain and compound assignment operators, from Assignment (1) to OrAssignment (9); Invalid
 * is 0.
 */
namespace Parser.Omni
{
    public enum AssignmentOperatorType
    {
        Invalid,
        Assignment,
        AdditionAssignment,
        SubtractionAssignment,
        MultiplicationAssignment,
        DivisionAssignment,
        ModuloAssignment,
        AndAssignment,
        XorAssignment,
        OrAssignment
    }
}
