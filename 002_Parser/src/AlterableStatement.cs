/*
 * Marks the CREATE statement nodes that accept OR ALTER. The parsers hand the flag to SetOrAlter;
 * none of the marked nodes keeps it and nothing reads it back, so the default body stores nothing.
 */
internal interface AlterableStatement
{
    void SetOrAlter(bool orAlter)
    {
    }
}
