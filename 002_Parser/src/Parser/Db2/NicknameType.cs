/*
 * Form of a nickname definition: its own data definition or a reference to a remote object.
 */
namespace Parser.Db2;

internal enum NicknameType
{
    Invalid,
    DataDefinition,
    ForRemoteObject
}
