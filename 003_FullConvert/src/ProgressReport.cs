/*
 * Carries one progress update: a stage, a result and the elapsed time. The values are set at
 * construction, can be changed later through setter methods, and can be read back at once through
 * Deconstruct.
 */
using System;
using System.Runtime.CompilerServices;
using System.Text;
using ReplicationEngine;
using Util;

public sealed record ProgressReport
{
    private ProgressStage m_stage;
    private ResultTuple m_result;
    private TimeSpan m_elapsed;

    public ProgressReport(ProgressStage stage, ResultTuple result, TimeSpan elapsed)
    {
        m_stage = stage;
        m_result = result;
        m_elapsed = elapsed;
    }

    public ProgressStage GetStage()
    {
        return m_stage;
    }

    public void SetStage(ProgressStage value)
    {
        m_stage = value;
    }

    public ResultTuple GetResult()
    {
        return m_result;
    }

    public void SetResult(ResultTuple value)
    {
        m_result = value;
    }

    public TimeSpan GetElapsed()
    {
        return m_elapsed;
    }

    public void SetElapsed(TimeSpan value)
    {
        m_elapsed = value;
    }

    /// <summary>
    /// The three values are appended back to back with no labels or separators.
    /// </summary>
    private bool PrintMembers(StringBuilder builder)
    {
        RuntimeHelpers.EnsureSufficientExecutionStack();
        builder.Append(GetStage().ToString());
        builder.Append(GetResult());
        builder.Append(GetElapsed().ToString());
        return true;
    }

    /// <summary>
    /// Enables positional unpacking, such as var (stage, result, elapsed) = report. It reads
    /// through the getters, so it returns the current values.
    /// </summary>
    public void Deconstruct(out ProgressStage stage, out ResultTuple result, out TimeSpan elapsed)
    {
        stage = GetStage();
        result = GetResult();
        elapsed = GetElapsed();
    }
}
