/*
 * Marks the statements that carry a mark flag (CompoundStatement8 holds GetMarked/SetMarked); no
 * caller reads the flag through this interface.
 */
internal interface IMarkable
{
}
