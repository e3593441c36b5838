/*
 * Says how a changed column type states its size: none, max, precision, precision with scale, or
 * an XML schema collection.
 */
using Parser.Base;
using Parser.Base.Interfaces.Ast;

namespace Parser.TSQL.Base;

internal enum AlterColumnPrecisionType
{
    Invalid = 0,
    Max = 1,
    None = 2,
    Precision = 3,
    PrecisionScale = 4,
    XmlSchemaCollection = 5
}
