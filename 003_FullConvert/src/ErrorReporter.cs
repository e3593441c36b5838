/*
 * What the planner and the runner hand a finished run to (ReplicationHandler derives from it): the
 * run's number, operation, outcome, the project's state and its duration.
 */
using System.Threading.Tasks;

public abstract class ErrorReporter
{
    public abstract Task HandleDelayAsync(DelayRequest e);
}
