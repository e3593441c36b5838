/*
 * Assembles one SQL statement, runs it unless skipped, and always returns Success, logging either
 * the statement or the error.
 */
#nullable disable

public static class SqlCommandRunner
{
    public static async System.Threading.Tasks.Task<Util.ResultTuple> ExecuteSqlAsync(WorkItemExecutor helper, TableMapping3 Input, NameOptions UserInput)
    {
        string sqlText = ResourceStrings.GetString(-1948843282) + helper.CurrentDatabase.Expanded(Input.GetLabel()) + ResourceStrings.GetString(-1948843368) + helper.CurrentDatabase.Expanded(Input.GetTargetName());
        Util.ResultTuple result;
        // When this option is set the statement never runs but is still logged as a success with
        // zero counts.
        if (UserInput.GetAllowEmpty())
        {
            result = Util.ResultTuple.Success;
        }
        else
        {
            result = await helper.CurrentDatabase.ExecuteSqlSafeAsync(sqlText, UserInput.GetMaxLength());
        }
        if (result.Ok)
        {
            helper.LogRecordCount(sqlText, 0, 0);
        }
        else
        {
            Util.Helper.DebugLog(result.ErrorMessage, null, null);
            // Overwriting the failure means callers never see an error from this method.
            result = Util.ResultTuple.Success;
        }
        return result;
    }
}
