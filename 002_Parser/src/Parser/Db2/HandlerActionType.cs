/*
 * Action a condition handler takes: continue, exit or undo.
 */
namespace Parser.Db2;

internal enum HandlerActionType
{
    Invalid,
    Continue,
    Exit,
    Undo
}
