/*
 * Wraps an ODBC-backed reader so that one native error is rethrown with the number of the row
 * being read, and time-of-day values come back as dates.
 */
using System;
using System.Data.Odbc;
using System.Data.Common;
using System.Data;
using System.Linq;
using MetaAdapter.Base.Readers;

internal sealed class OdbcPipelineReader(IDataReader dataReaderReference) : PipelineReader(dataReaderReference)
{
    /// <summary>
    /// Counts Read calls from -1, so the first read is index 0 and the message adds one to report
    /// rows from 1.
    /// </summary>
    private int _index = -1;

    public override bool Read()
    {
        try
        {
            _index++;
            return OriginalReader.Read();
        }
        catch (OdbcException odbcException)
        {
            // Only native error 3066 is translated; every other ODBC failure is rethrown
            // unchanged.
            if (odbcException.Errors.Cast<OdbcError>().Any(x => x.NativeError == 3066))
            {
                throw new InvalidOperationException($"{_index + 1}-GARBAGE{Environment.NewLine}{odbcException.Message}");
            }
            throw;
        }
    }

    public override object this[int i]
    {
        get
        {
            var input = base[i];
            // A TimeSpan is offset from 1 January 2000, so 13:30 becomes 2000-01-01 13:30; other
            // values pass through unchanged.
            return input is TimeSpan timeSpan ? new DateTime(year: 2000, month: 1, day: 1).Add(timeSpan) : input;
        }
    }
}
