/*
 * ODBC driver names that OdbcDatabase tells engines apart by (OdbcConnection.Driver
 * gives the driver's file name): the IBM Informix client driver.
 */
namespace MetaAdapter.Dbs.Odbc;

public static class Driver
{
    public const string Informix = "iclit09b.dll";
}
