/*
 * A Db2 statement that can carry a leading WITH clause of common table expressions. The parser
 * reads the WITH clause before it knows the statement, then hands the clause to the statement
 * through this interface.
 */
internal interface ICteScope
{
    void SetWithClause(WithClauseNode2 withClause);
}
