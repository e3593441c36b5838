/*
 * Lists the column options a column change can state. The add forms (1 to 6) and drop forms (8 to
 * 13) are separate runs, with Collate, NotNull, Null and Sparse outside them; zero is Invalid.
 */
using Parser.Base;
using Parser.Base.Interfaces.Ast;

namespace Parser.TSQL.Base;

internal enum AlterColumnOptionType
{
    Invalid = 0,
    AddHidden = 1,
    AddMasked = 2,
    AddNotForReplication = 3,
    AddPersisted = 4,
    AddRowGuidCol = 5,
    AddSparse = 6,
    Collate = 7,
    DropHidden = 8,
    DropMasked = 9,
    DropNotForReplication = 10,
    DropPersisted = 11,
    DropRowGuidCol = 12,
    DropSparse = 13,
    NotNull = 14,
    Null = 15,
    Sparse = 16
}
