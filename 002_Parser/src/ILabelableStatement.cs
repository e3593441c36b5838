/*
 * A Db2 statement that can carry a leading label ("L1: BEGIN ..."): the parser reads the label
 * before it knows the statement, and hands it over through SetLabel.
 */
internal interface ILabelableStatement
{
    void SetLabel(IdentifierExpression label);
}
