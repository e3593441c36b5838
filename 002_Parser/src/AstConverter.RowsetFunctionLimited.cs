/*
 * Converts the limited rowset functions OPENROWSET, OPENQUERY and OPENDATASOURCE between the Omni
 * RowsetFunctionLimited node and the TSQL RowsetFunctionNode. The function kind is mapped first,
 * and it then decides which single payload is carried: the OPENROWSET part in DataType, OPENQUERY
 * in Argument and OPENDATASOURCE in Mode.
 */
using Parser.Omni;
using Parser.Omni.Ast;

internal partial class AstConverter
{
    internal OpenRowset? ConvertOpenRowsetFromBase(CompoundNode? a)
    {
        // A null input gives null, as in the two converters below.
        if (a is null)
            return null;

        var ret = new OpenRowset(a.TextRange)
        {
        };

        return ret;
    }

    internal RowsetFunctionNode? ConvertRowsetFunctionLimitedToBase(Parser.Omni.Ast.RowsetFunctionLimited? a)
    {
        if (a is null)
            return null;

        var ret = new RowsetFunctionNode(a.TextRange);

        // Invalid is mapped here, but it then reaches the default case of the switch below and
        // throws.
        ret.SetRowsetFunctionType(a.Type switch
        {
            RowsetFunctionLimitedType.Invalid         => Parser.TSQL.Base.RowsetFunctionLimitedType.Invalid,
            RowsetFunctionLimitedType.OpenRowset      => Parser.TSQL.Base.RowsetFunctionLimitedType.OpenRowset,
            RowsetFunctionLimitedType.OpenQuery       => Parser.TSQL.Base.RowsetFunctionLimitedType.OpenQuery,
            RowsetFunctionLimitedType.OpenDataSource  => Parser.TSQL.Base.RowsetFunctionLimitedType.OpenDataSource,
            _ => throw new ArgumentOutOfRangeException(nameof(a.Type), a.Type, null),
        });

        // The switch reads the mapped type back, so exactly one payload property is filled and the
        // others stay unset.
        switch (ret.GetRowsetFunctionType())
        {
            case Parser.TSQL.Base.RowsetFunctionLimitedType.OpenRowset:     ret.DataType = ToBaseOpenRowset(a.OpenRowset); break;
            case Parser.TSQL.Base.RowsetFunctionLimitedType.OpenQuery:      ret.Argument = ToBaseOpenQuery(a.OpenQuery); break;
            case Parser.TSQL.Base.RowsetFunctionLimitedType.OpenDataSource: ret.Mode = ToInternalOpenDataSource(a.OpenDataSource); break;
            default: throw new ArgumentOutOfRangeException();
        }

        return ret;
    }

    internal RowsetFunctionLimited? ConvertRowsetFunctionLimitedFromBase(RowsetFunctionNode? a)
    {
        if (a is null)
            return null;

        // Each kind builds its node with the matching type, and any type outside the three kinds,
        // including Invalid, throws.
        RowsetFunctionLimited ret = (a.GetRowsetFunctionType()) switch
        {
            Parser.TSQL.Base.RowsetFunctionLimitedType.OpenRowset     => new RowsetFunctionLimited(a.TextRange)
            {
                OpenRowset = ToOmniOpenRowset(a.DataType),
                Type = RowsetFunctionLimitedType.OpenRowset,
            },
            Parser.TSQL.Base.RowsetFunctionLimitedType.OpenQuery      => new RowsetFunctionLimited(a.TextRange)
            {
                OpenQuery = ToOmniOpenQuery(a.Argument),
                Type = RowsetFunctionLimitedType.OpenQuery,
            },
            Parser.TSQL.Base.RowsetFunctionLimitedType.OpenDataSource => new RowsetFunctionLimited(a.TextRange)
            {
                OpenDataSource = ToOmniOpenDataSource(a.Mode),
                Type = RowsetFunctionLimitedType.OpenDataSource,
            },
            _ => throw new ArgumentOutOfRangeException(nameof(a.GetRowsetFunctionType), a.GetRowsetFunctionType(), null),
        };

        return ret;
    }
}
