/*
 * QuickBooks column type that takes all behaviour from OdbcColumn; QuickBooksDatabase.Creator
 * registers it as the QuickBooks column factory.
 */
using Meta;
using Meta.Interfaces;
using Meta.Model;
using MetaAdapter.Dbs.Odbc;
using Util.Extensions;

namespace MetaAdapter.Dbs.QuickBooks
{
    public class QuickBooksColumn : OdbcColumn
    {
        public QuickBooksColumn(string colName, IEngine engine) : base(colName, engine)
        {
        }                
    }
}
