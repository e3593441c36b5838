/*
 * Carries the parameters of one test run, empty by default, and whether it returns a cursor.
 */
namespace Parser.Base
{
    public class TestRunContext
    {
        public TestParameter[] Parameters { get; set; } = Array.Empty<TestParameter>();
        public bool ReturnsCursor { get; set; }
    }
}
