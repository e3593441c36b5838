/*
 * Marks the T-SQL statements that read or change table rows (SELECT, INSERT, UPDATE, DELETE).
 */
internal interface IDataModifier
{
}
