/*
 * Generic ODBC engine that declares schema support and reading views as tables. It keeps the
 * inherited type mapping, except that integral types lose any size. NetezzaEngine derives from it.
 */
using Meta.Extensions;

namespace Meta.Engines
{
    public class OdbcEngine : BaseAnsiEngine
    {
        public OdbcEngine()
        {
        }

        public override EngineType Type => EngineType.ODBC;

        public override bool SupportsSchemas => true;

        public override bool CanReadViewsAsTables => true;

        public override ColumnDataType SanitizedDataType(ColumnDataType dataType, DatabaseAttributes attributes = null)
        {
            var scdt = base.SanitizedDataType(dataType, attributes);

            if (scdt.ColumnType.IsNumberIntegral())
            {
                scdt.ClearSizes();
            }

            return scdt;
        }
    }
}
