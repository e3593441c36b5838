/*
 * Exposes a read-only data type definition that has been worked out for an item.
 */
using Parser.Base;
using Parser.Base.Interfaces.Ast;
using Parser.Omni.Ast;

namespace Parser.Omni.Interfaces.Ast;

public interface IHasDeterminedType
{
    DataTypeDefinition DeterminedType { get; }
}
