/*
 * Holds one project run's id, operation, outcome, duration and JSON details, which are
 * deserialized on demand into a ProjectRunReport.
 */
using Util.Extensions;

public sealed record ProjectRunRecord {
    public int RunId { get; init; }

    public ReplicationEngine.ReplicationOperation Operation { get; init; }

    public ReplicationEngine.ProjectRunOutcome Outcome { get; init; }

    public string DetailsJson { get; init; }

    public System.TimeSpan Duration { get; init; }

    public ProjectRunReport GetDetails() {
        string json = DetailsJson;
        // Missing details give null rather than parsing.
        if (json == null) {
            return null;
        }
        return json.FromJson<ProjectRunReport>(null);
    }
}
